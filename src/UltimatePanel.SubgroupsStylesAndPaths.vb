' Builds the markup for subgroup header items, per-group filter and transition styles, marquee
' attributes, the stylesheet and script-loader head sections, and the state used to highlight the
' current page. Output goes into the shared outStr builder, and client registration calls go into
' _insertItemStr, so the order in which callers invoke these methods is the order of the emitted
' text. FindCurrentPageItemId sets _curPageItemId by comparing normalized item URLs with
' _curPagePath. FindNavigationPathToHighlight searches for that ID, so it only yields a path after
' the first has run; it fills _navPathAL. CreateSubgroupHeaderItem then reads both, through
' CheckItemOnPath, to pick classes and force subgroups open.
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.IO
Imports System.Management
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Design
Imports System.Web.UI.WebControls
Imports System.Xml

Partial Public Class UltimatePanel
    Inherits WebControl
    Implements IPostBackEventHandler

#Region " Variable Declarations "
#End Region

#Region " Create Subgroup Header Item "
    ''' <summary>
    ''' Writes one subgroup header as a one-row table and registers it with the client script.
    ''' subgroupOpen is only ever set to True here and never reset, so the caller's starting value
    ''' survives when no rule opens the subgroup.
    ''' </summary>
    Private Sub CreateSubgroupHeaderItem(ByVal output As HtmlTextWriter, ByVal groupNode As XmlNode, ByVal itemNode As XmlNode, ByVal itemId As String, ByRef subgroupOpen As Boolean)
        Dim itemCssClass As String
        Dim itemOverCssClass As String
        Dim toolTip As String
        Dim onMouseOver As String
        Dim onMouseOut As String
        Dim onClick As String
        Dim iconOnClick As String
        Dim imageId As String
        Dim imageOverPath As String
        Dim imagePath As String
        Dim hotKey As String
        Dim itemType As String

        itemType = GetItemProperty("Type", itemNode)

        ' Server-control items are handed off entirely, and subgroupOpen is left untouched for
        ' them.
        If itemType = "ServerControl" Then
            CreateServerControl(output, itemNode)
        Else
            Dim enabledSubgroupInitiallyOpen As String
            enabledSubgroupInitiallyOpen = GetItemProperty("SubgroupInitiallyOpen", itemNode)
            ' "Default" defers to the panel-wide setting. Any value other than "False", including
            ' an empty one, opens the subgroup initially.
            If (enabledSubgroupInitiallyOpen = "Default") Then
                enabledSubgroupInitiallyOpen = _panelSubgroupInitiallyOpen
            End If

            If (enabledSubgroupInitiallyOpen <> "False") Then
                'initially open
                subgroupOpen = True
            End If

            Dim enabledMode As String
            Dim highlightItem As Boolean = False
            enabledMode = GetItemProperty("Enabled", itemNode)
            ' Only enabled items get highlight handling, a hover class and event handlers.
            ' Disabled items fall back to the group's DisabledItemCssClass, then to the panel
            ' default, and keep no hover class.
            If (enabledMode <> "False") Then
                If (_panelHighlightPath = "true") Then
                    Dim currentItemId As String
                    currentItemId = GetItemProperty("ID", itemNode)
                    ' The current page's own item is both highlighted and opened. An ancestor
                    ' recorded in _navPathAL is opened but keeps its normal class.
                    If (currentItemId = _curPageItemId) Then
                        highlightItem = True
                        'initially open
                        subgroupOpen = True
                    ElseIf CheckItemOnPath(currentItemId) Then
                        'initially open
                        subgroupOpen = True
                    End If
                End If

                ' Each class is resolved item first, then group, then panel, with an empty string
                ' meaning unset at each level. For example, with no item value and a group value
                ' of "selHdr", the result is "selHdr".
                If (highlightItem = True) Then
                    itemCssClass = GetItemProperty("ItemSelectCssClass", itemNode)
                    If (itemCssClass = "") Then
                        itemCssClass = GetGroupProperty("DefaultItemSelectCssClass", groupNode)
                    End If
                    If (itemCssClass = "") Then
                        itemCssClass = _panelDefaultItemSelectCssClass
                    End If
                Else
                    itemCssClass = GetItemProperty("ItemCssClass", itemNode)
                    If (itemCssClass = "") Then
                        itemCssClass = GetGroupProperty("DefaultItemCssClass", groupNode)
                    End If
                    If (itemCssClass = "") Then
                        itemCssClass = _panelDefaultItemCssClass
                    End If
                End If

                itemOverCssClass = GetItemProperty("ItemOverCssClass", itemNode)
                If (itemOverCssClass = "") Then
                    itemOverCssClass = GetGroupProperty("DefaultItemOverCssClass", groupNode)
                End If
                If (itemOverCssClass = "") Then
                    itemOverCssClass = _panelDefaultItemOverCssClass
                End If
            Else
                itemCssClass = GetGroupProperty("DisabledItemCssClass", groupNode)
                If (itemCssClass = "") Then
                    itemCssClass = _panelDefaultDisabledItemCssClass
                End If
            End If

            itemType = GetItemProperty("Type", itemNode)
            ' Only Image items carry an image ID and paths. Every other type passes empty values
            ' to the client call and to the cells.
            If (itemType = "Image") Then
                GetItemImageProperties(itemNode, itemId, highlightItem, imageId, imagePath, imageOverPath)
            Else
                imageId = ""
            End If

            ' Width and height use the same item, group, panel fallback as the CSS classes.
            Dim itemWidth As String
            itemWidth = GetItemProperty("ItemWidth", itemNode)
            If (itemWidth = "") Then
                itemWidth = GetGroupProperty("DefaultItemWidth", groupNode)
            End If
            If (itemWidth = "") Then
                itemWidth = _panelDefaultItemWidth
            End If

            Dim itemHeight As String
            itemHeight = GetItemProperty("ItemHeight", itemNode)
            If (itemHeight = "") Then
                itemHeight = GetGroupProperty("DefaultItemHeight", groupNode)
            End If
            If (itemHeight = "") Then
                itemHeight = _panelDefaultItemHeight
            End If

            'LeftIcon
            Dim leftIconOpenPath As String
            Dim leftIconClosedPath As String
            Dim leftIconWidth As String
            Dim leftIconId As String
            ' Both side icons come from the same helper, distinguished only by the "LeftIcon" or
            ' "RightIcon" keyword and the itemId, with separate open and closed paths for each.
            GetSubgroupHeaderIconProperties(groupNode, itemNode, itemId, "LeftIcon", leftIconId, leftIconClosedPath, leftIconOpenPath, leftIconWidth)

            'RightIcon
            Dim rightIconOpenPath As String
            Dim rightIconClosedPath As String
            Dim rightIconWidth As String
            Dim rightIconId As String
            GetSubgroupHeaderIconProperties(groupNode, itemNode, itemId, "RightIcon", rightIconId, rightIconClosedPath, rightIconOpenPath, rightIconWidth)

            If (enabledMode <> "False") Then
                Dim itemStatus As String = GetItemProperty("ItemStatus", itemNode)
                Dim onmouseoverVal As String
                Dim onmouseoutVal As String
                ' With no status text these variables stay Nothing, which VB concatenates as an
                ' empty string. The handlers then carry only the hover calls.
                If (itemStatus <> "") Then
                    If (BrowserNS) Then
                        onmouseoverVal = "window.status='" + itemStatus + "';return true;"
                        onmouseoutVal = "window.status='';return true;"
                    Else
                        onmouseoverVal = "window.status='" + itemStatus + "';"
                        onmouseoutVal = "window.status='';"
                    End If
                End If

                hotKey = GetItemProperty("HotKey", itemNode)
                ' Registers the header with the client-side function h7cfp8v5 through a long
                ' positional argument list. The item ID with "S" appended sits among the
                ' arguments, and the open and closed icon paths are still distinct here because
                ' they are only collapsed further down.
                _insertItemStr.Append("h7cfp8v5('" + _curGroupHeaderId + "','" + itemId + "','" + itemCssClass + "','" + itemOverCssClass + "','" + leftIconId + "','','','" + rightIconId + "','','','" + itemId + "S','" + leftIconOpenPath + "','" + leftIconClosedPath + "','" + rightIconOpenPath + "','" + rightIconClosedPath + "','" + hotKey + "','" + imageId + "','" + imagePath + "','" + imageOverPath + "','','','','','','');")
                ' A highlighted item gets no click handler when the panel disables its selected
                ' item. Otherwise the expand toggle and any configured click are combined.
                If (highlightItem = True And _panelDisableSelectedItem = "true") Then
                    onClick = ""
                Else
                    Dim subgroupExpandClick As String
                    subgroupExpandClick = GetItemProperty("SubgroupExpandOnItemClick", itemNode)
                    If (subgroupExpandClick = "Default") Then
                        subgroupExpandClick = _panelSubgroupExpandOnItemClick
                    End If

                    ' The expand-on-click setting follows the same rule: "Default" defers to the
                    ' panel, and anything other than "False" adds the CoXZkop3 toggle for this
                    ' item.
                    If (subgroupExpandClick <> "False") Then
                        onClick = " onclick=""CoXZkop3('" + itemId + "');"""
                    End If

                    Dim onClickEvent As String
                    onClickEvent = GetItemOnClick(itemNode, itemId)
                    ' Merging relies on both strings having the form ` onclick="..."`, whose
                    ' prefix is 10 characters long. For example, ` onclick="CoXZkop3('x');"` and `
                    ' onclick="go();"` become ` onclick="CoXZkop3('x');go();"`.
                    If (onClickEvent <> "") Then
                        If (onClick <> "") Then
                            'get rid of the onclick=" at start
                            onClickEvent = onClickEvent.Substring(10)
                            'get rid of closing quote and add onclick event
                            onClick = onClick.Substring(0, onClick.Length - 1) + onClickEvent + Chr(34)
                        Else
                            onClick = onClickEvent
                        End If
                    End If
                End If
                onMouseOver = " onmouseover=""u36r2G4X('" + itemId + "');" + onmouseoverVal + """"
                onMouseOut = " onmouseout=""a5vxi5n2('" + itemId + "');" + onmouseoutVal + """"
                ' The id is written unquoted, so it is placed ahead of the hover handlers and any
                ' click handler in one attribute string.
                onClick = " id=" + itemId + onMouseOver + onMouseOut + onClick
                ' The left icon gets its own toggle handler only when the header has a left icon.
                If (leftIconId <> "") Then
                    iconOnClick = " onclick=""CoXZkop3('" + itemId + "');"""
                End If
            End If
            ' Every header gets a class attribute. For a disabled item onClick was never assigned,
            ' so the string holds only the class.
            onClick = " class=" + itemCssClass + onClick

            Dim itemNowrap As String
            Dim itemAlign_TABLE As String
            Dim itemAlign_TR As String
            Dim itemOver_TABLE As String
            GetItemAlignAndOver(groupNode, itemNode, itemNowrap, itemAlign_TABLE, itemAlign_TR, itemOver_TABLE)
            ' In caption-only mode the table stays bare and the attribute string goes to the
            ' cells. Otherwise the whole table takes the class, ID and handlers, and both handler
            ' strings are cleared so the cells don't repeat them.
            If (GetItemApplyCaptionOnly(groupNode, itemNode)) Then
                outStr.Append("<TABLE " + itemAlign_TABLE + itemOver_TABLE + "border=0 cellpadding=0 cellspacing=0>" + Environment.NewLine)
            Else
                outStr.Append("<TABLE " + itemAlign_TABLE + itemOver_TABLE + "border=0 cellpadding=0 cellspacing=0" + onClick + ">" + Environment.NewLine)
                onClick = ""
                iconOnClick = ""
            End If

            toolTip = GetItemProperty("ItemToolTip", itemNode)
            If (toolTip <> "") Then
                ' The tooltip value is placed unescaped inside single quotes.
                toolTip = " title='" + toolTip + "'"
            End If
            outStr.Append("<TR " + itemAlign_TR + toolTip + ">" + Environment.NewLine)

            ' When open, both icon variables take the open path. When closed, both take the closed
            ' path. CreateItemCells thus gets the icon for the initial state whichever argument it
            ' reads.
            If (subgroupOpen) Then
                leftIconClosedPath = leftIconOpenPath
                rightIconClosedPath = rightIconOpenPath
            Else
                leftIconOpenPath = leftIconClosedPath
                rightIconOpenPath = rightIconClosedPath
            End If

            CreateItemCells(itemNode, itemId, itemType, itemWidth, itemHeight, itemNowrap, imageId, imagePath, imageOverPath, leftIconId, leftIconClosedPath, leftIconOpenPath, leftIconWidth, rightIconId, rightIconClosedPath, rightIconOpenPath, rightIconWidth, "", iconOnClick, onClick)

            outStr.Append("</TR>" + Environment.NewLine)
            outStr.Append("</TABLE>" + Environment.NewLine)
        End If
    End Sub

    ''' <summary>
    ''' Wraps the per-group filter assignments in a document.all check, so only browsers exposing
    ''' document.all run them. Nothing is written when no group yields a filter or transition.
    ''' </summary>
    Private Sub CreateFilterAndTransitionScript(ByRef panelNode As XmlNode)
        Dim styleStr As StringBuilder = CreateFilterAndTransitionStyles(panelNode)

        If (styleStr.Length > 0) Then
            outStr.Append("if (document.all) {" + Environment.NewLine)
            outStr.Append(styleStr.ToString + Environment.NewLine)

            outStr.Append("}" + Environment.NewLine)
        End If
    End Sub

    ''' <summary>
    ''' Walks the panel's top-level children and builds a style.filter assignment for each visible,
    ''' enabled, allowed group that has children. Settings are read from the group's first child.
    ''' The numeric part of the ID comes from the child's position, skipped children included, so
    ''' the third child of control "P1" is always "P1H3G".
    ''' </summary>
    Private Function CreateFilterAndTransitionStyles(ByRef groupNode As XmlNode) As StringBuilder
        Dim enabledMode, visible As String
        Dim groupNum, groupNodeCnt As Integer
        Dim groupId As String
        Dim contentsNode As XmlNode
        Dim contentsNodeList As XmlNodeList
        Dim filter, filterStr As String
        Dim transition, transitionStr As String
        Dim dropShadowColor, dropShadowOffsetX, dropShadowOffsetY As String
        Dim gradientType, gradientStartColor, gradientEndColor As String
        Dim shadowDirection, shadowColor, shadowStrength As String
        Dim opacity, rotation As String
        Dim fadeOverlap As String
        Dim gradientWipeGradientSize, gradientWipeWipeStyle, gradientWipeMotion As String
        Dim irisIrisStyle, irisMotion As String
        Dim pixelateMaxSquare As String
        Dim randomDissolveDuration As String
        Dim wheelSpokes As String

        Dim styleStr As StringBuilder = New StringBuilder

        'get number of groups
        'get each group
        contentsNodeList = groupNode.ChildNodes
        groupNodeCnt = contentsNodeList.Count

        For groupNum = 0 To groupNodeCnt - 1
            'get the first group
            contentsNode = contentsNodeList(groupNum)

            visible = GetItemProperty("Visible", contentsNode)
            enabledMode = GetItemProperty("Enabled", contentsNode)
            If Not (visible = "False") And Not (enabledMode = "False") And ItemAllowed(contentsNode) Then
                If (contentsNode.HasChildNodes) Then
                    'Create filter script for this section

                    'Use the group body's id for section (G identifies it as a group/subgroup)
                    groupId = Me.ID + "H" + CStr(groupNum + 1) + "G"

                    Dim itemNode As XmlNode
                    itemNode = contentsNode.FirstChild

                    'get group section filter script?
                    filter = GetGroupProperty("Filter", itemNode)
                    filterStr = ""
                    ' Names that match no case, like "None", leave the filter string empty.
                    Select Case filter
                        Case "None"
                            'no filter
                        Case "Transparent"
                            opacity = GetGroupProperty("Filter_Transparent_Opacity", itemNode)
                            filterStr = "progid:DXImageTransform.Microsoft.Alpha(Style=0,Opacity=" + opacity + ") "
                        Case "Rotation"
                            rotation = GetGroupProperty("Filter_Rotation_Rotation", itemNode)
                            filterStr = "progid:DXImageTransform.Microsoft.BasicImage(Rotation=" + rotation + ") "
                        Case "DropShadow"
                            dropShadowColor = GetGroupProperty("Filter_DropShadow_Color", itemNode)
                            dropShadowOffsetX = GetGroupProperty("Filter_DropShadow_OffsetX", itemNode)
                            dropShadowOffsetY = GetGroupProperty("Filter_DropShadow_OffsetY", itemNode)
                            filterStr = "progid:DXImageTransform.Microsoft.DropShadow(Color=" + dropShadowColor + ",OffX=" + dropShadowOffsetX + ",OffY=" + dropShadowOffsetY + ",Positive=true) "
                        Case "Gradient"
                            gradientType = GetGroupProperty("Filter_Gradient_GradientType", itemNode)
                            gradientStartColor = GetGroupProperty("Filter_Gradient_StartColor", itemNode)
                            gradientEndColor = GetGroupProperty("Filter_Gradient_EndColor", itemNode)
                            filterStr = "progid:DXImageTransform.Microsoft.Gradient(GradientType=" + gradientType + ",StartColorStr=" + gradientStartColor + ",EndColorStr=" + gradientEndColor + ") "
                        Case "Shadow"
                            shadowDirection = GetGroupProperty("Filter_Shadow_Direction", itemNode)
                            shadowColor = GetGroupProperty("Filter_Shadow_Color", itemNode)
                            shadowStrength = GetGroupProperty("Filter_Shadow_Strength", itemNode)
                            filterStr = "progid:DXImageTransform.Microsoft.Shadow(Direction=" + shadowDirection + ",Color=" + shadowColor + ",Strength=" + shadowStrength + ") "
                    End Select

                    'get group section transition script?
                    transition = GetGroupProperty("Transition", itemNode)
                    transitionStr = ""
                    Select Case transition
                        Case "None"
                            'no transition
                        Case "Fade"
                            fadeOverlap = GetGroupProperty("Transition_Fade_Overlap", itemNode)
                            transitionStr = "progid:DXImageTransform.Microsoft.Fade(Overlap=" + fadeOverlap + ") "
                        Case "GradientWipe"
                            gradientWipeGradientSize = GetGroupProperty("Transition_GradientWipe_GradientSize", itemNode)
                            gradientWipeWipeStyle = GetGroupProperty("Transition_GradientWipe_WipeStyle", itemNode)
                            gradientWipeMotion = GetGroupProperty("Transition_GradientWipe_Motion", itemNode)
                            transitionStr = "progid:DXImageTransform.Microsoft.GradientWipe(GradientSize=" + gradientWipeGradientSize + ",WipeStyle=" + gradientWipeWipeStyle + ",Motion=" + gradientWipeMotion + ") "
                        Case "Iris"
                            irisIrisStyle = GetGroupProperty("Transition_Iris_IrisStyle", itemNode)
                            irisMotion = GetGroupProperty("Transition_Iris_Motion", itemNode)
                            transitionStr = "progid:DXImageTransform.Microsoft.Iris(IrisStyle=" + irisIrisStyle + ",Motion=" + irisMotion + ") "
                        Case "Pixelate"
                            pixelateMaxSquare = GetGroupProperty("Transition_Pixelate_MaxSquare", itemNode)
                            transitionStr = "progid:DXImageTransform.Microsoft.Pixelate(MaxSquare=" + pixelateMaxSquare + ") "
                        Case "RandomDissolve"
                            randomDissolveDuration = GetGroupProperty("Transition_RandomDissolve_Duration", itemNode)
                            transitionStr = "progid:DXImageTransform.Microsoft.RandomDissolve(Duration=" + randomDissolveDuration + ") "
                        Case "Wheel"
                            wheelSpokes = GetGroupProperty("Transition_Wheel_Spokes", itemNode)
                            transitionStr = "progid:DXImageTransform.Microsoft.Wheel(Spokes=" + wheelSpokes + ") "
                    End Select

                    ' The filter and transition are joined into a single style.filter value, each
                    ' ending in a space. For example, an alpha filter plus a fade gives
                    ' "progid:...Alpha(...) progid:...Fade(...) ".
                    If Not (filterStr = "") Or Not (transitionStr = "") Then
                        styleStr.Append("document.all." + groupId + ".style.filter=""" + filterStr + transitionStr + """;" + Environment.NewLine)
                    End If
                End If
            End If
        Next

        Return styleStr
    End Function

    ''' <summary>
    ''' Builds the marquee attribute string from the group's settings. The first eight attributes
    ''' are always written, even when empty, such as " LOOP=". WIDTH, HEIGHT and CLASS are added
    ''' only when set, and no value is quoted.
    ''' </summary>
    Private Function CreateMarqueeStyle(ByRef groupNode As XmlNode) As String
        Dim Behavior As String
        Dim dir As String
        Dim Direction As String
        Dim [loop] As String
        Dim ScrollAmount As String
        Dim ScrollDelay As String
        Dim HSpace As String
        Dim VSpace As String
        Dim Width As String
        Dim Height As String
        Dim cssClass As String
        Dim style As String

        Behavior = GetGroupProperty("Marquee_Behavior", groupNode)
        dir = GetGroupProperty("Marquee_Dir", groupNode)
        Direction = GetGroupProperty("Marquee_Direction", groupNode)
        [loop] = GetGroupProperty("Marquee_Loop", groupNode)
        ScrollAmount = GetGroupProperty("Marquee_ScrollAmount", groupNode)
        ScrollDelay = GetGroupProperty("Marquee_ScrollDelay", groupNode)
        HSpace = GetGroupProperty("Marquee_Hspace", groupNode)
        VSpace = GetGroupProperty("Marquee_Vspace", groupNode)
        Width = GetGroupProperty("Marquee_Width", groupNode)
        Height = GetGroupProperty("Marquee_Height", groupNode)
        cssClass = GetGroupProperty("Marquee_CssClass", groupNode)

        style = " BEHAVIOR=" + Behavior + " DIR=" + dir + " DIRECTION=" + Direction + " LOOP=" + [loop] + " SCROLLAMOUNT=" + ScrollAmount + " SCROLLDELAY=" + ScrollDelay + " HSPACE=" + HSpace + " VSPACE=" + VSpace
        If Not (Width = "") Then
            style = style + " WIDTH=" + Width
        End If

        If Not (Height = "") Then
            style = style + " HEIGHT=" + Height
        End If

        If Not (cssClass = "") Then
            style = style + " CLASS=" + cssClass
        End If

        Return style
    End Function


#End Region

#Region " Create Head Sections "
    ''' <summary>
    ''' Emits a script that sets the browser window title.
    ''' </summary>
    Private Sub CreatePageTitle()
        ' The script that sets the browser title is written only when the host page's ID is
        ' exactly "BelleviaPanelBuilder".
        If Me.Page.ID = "BelleviaPanelBuilder" Then
            outStr.Append("<SCRIPT LANGUAGE=javascript>" + Environment.NewLine)
            outStr.Append("<!--" + Environment.NewLine)
            outStr.Append("document.title = ""Bellevia Panel Builder"";" + Environment.NewLine)
            outStr.Append("//-->" + Environment.NewLine)
            outStr.Append("</SCRIPT>" + Environment.NewLine)
        End If
    End Sub

    ''' <summary>
    ''' Inline CssText takes priority over any file. Without it, _panelEmbedCssFile being "true"
    ''' inlines the file's contents, and any other value makes the browser load the file itself.
    ''' </summary>
    Private Sub CreatePanelStyle()
        If _panelCssText = "" Then
            If _panelEmbedCssFile = "true" Then
                CreatePanelStyleFromEmbeddedFile()
            Else
                CreatePanelStyleFromExternalFile()
            End If
        Else
            'component includes CssText property - text css should be added
            CreatePanelStyleFromText(_panelCssText)
        End If
    End Sub

    ''' <summary>
    ''' Writes nothing when no CSS file is set. Browsers with document.all use createStyleSheet;
    ''' others get a link tag appended to the head's innerHTML.
    ''' </summary>
    Private Sub CreatePanelStyleFromExternalFile()
        If Not _panelCssFile = "" Then
            outStr.Append("<SCRIPT LANGUAGE=javascript>" + Environment.NewLine)
            outStr.Append("<!--" + Environment.NewLine)
            outStr.Append("if (document.all) {" + Environment.NewLine)
            outStr.Append(" document.createStyleSheet(""" + _panelCssFile + """);}" + Environment.NewLine)

            outStr.Append("else if (document.getElementById) {" + Environment.NewLine)
            outStr.Append(" document.getElementsByTagName(""head"")[0].innerHTML += '<link rel=""stylesheet"" type=""text/css"" href=""" + _panelCssFile + """>';}" + Environment.NewLine)
            outStr.Append("//-->" + Environment.NewLine)
            outStr.Append("</SCRIPT>" + Environment.NewLine)
        End If
    End Sub

    Private Sub CreatePanelStyleFromText(ByVal cssText As String)
        If Not cssText = "" Then
            outStr.Append("<style type=""text/css"">" + Environment.NewLine)
            outStr.Append(cssText + Environment.NewLine)
            outStr.Append("</style>" + Environment.NewLine)
        End If
    End Sub

    Private Sub CreatePanelStyleFromEmbeddedFile()
        If Not _panelCssFile = "" Then
            GetPanelCssTextFromFile(_panelCssFile)
        End If
    End Sub

    ''' <summary>
    ''' Maps the virtual path to a file on the server, reads it whole and inlines it as a style
    ''' block. A missing file writes nothing. Any exception, including a path that can't be mapped,
    ''' is swallowed, so the page renders without the styles.
    ''' </summary>
    Private Sub GetPanelCssTextFromFile(ByVal cssFile As String)
        Try
            Dim cssText As String

            cssFile = Me.Page.MapPath(cssFile)
            If (File.Exists(cssFile)) Then
                'Read css file
                Dim s As StreamReader = New StreamReader(cssFile)

                cssText = s.ReadToEnd()
                s.Close()

                CreatePanelStyleFromText(cssText)
            End If
        Catch
            ' Catch Exception when server can't map the path to the file
        End Try
    End Sub

    ''' <summary>
    ''' Writes a banner comment, an inline block defining ScriptPath with an optional keydown hook,
    ''' and then the external loader script.
    ''' </summary>
    Private Sub AddScriptLoader(ByRef panelNode As XmlNode)
        outStr.Append("<!--" + Environment.NewLine)
        outStr.Append(" Bellevia UltimatePanel™ for ASP.NET" + Environment.NewLine)
        outStr.Append(" © 2004 Bellevia LLC. All rights reserved." + Environment.NewLine)
        outStr.Append("-->" + Environment.NewLine)
        outStr.Append("<SCRIPT LANGUAGE=javascript>" + Environment.NewLine)
        outStr.Append("<!--" + Environment.NewLine)
        ' ScriptPath is used as a prefix with the file name appended directly, so it must end with
        ' a separator. For example, "scripts/" gives "scripts/BelleviaPanelScriptLoader.js". It is
        ' declared in an earlier script block, so it already exists when the loader runs.
        outStr.Append("var ScriptPath = """ + _panelScriptPath + """;" + Environment.NewLine)
        'check for hotkeys
        If panelNode.OuterXml.ToLower.IndexOf("hotkey") > -1 Then
            ' The hook is installed whenever "hotkey" appears anywhere in the panel XML, ignoring
            ' case, whether as an element, an attribute name or a value.
            outStr.Append("function n9ik892Q(YFj7wFMm) {v47s344Y(YFj7wFMm);}" + Environment.NewLine)
            outStr.Append("document.onkeydown = n9ik892Q;" + Environment.NewLine)
        End If
        outStr.Append("//-->" + Environment.NewLine)
        outStr.Append("</SCRIPT>" + Environment.NewLine)

        ' The loader comes after the inline block because it is fetched from ScriptPath.
        outStr.Append("<SCRIPT LANGUAGE=javascript SRC=""" + _panelScriptPath + "BelleviaPanelScriptLoader.js"">" + Environment.NewLine)
        outStr.Append("<!--" + Environment.NewLine)
        outStr.Append("//-->" + Environment.NewLine)
        outStr.Append("</SCRIPT>" + Environment.NewLine)
    End Sub
#End Region

#Region " Utility Functions "
    ''' <summary>
    ''' Does nothing once _curPageItemId is set. Otherwise it searches depth-first in document order
    ''' and stops at the first matching item. Hidden, disabled or disallowed items are skipped
    ''' together with their whole subtree.
    ''' </summary>
    Private Sub FindCurrentPageItemId(ByRef panelNode As XmlNode)
        If _curPageItemId = "" Then
            Dim itemNum, itemCnt As Integer
            Dim visible As String
            Dim subgroupNodeList As XmlNodeList
            Dim itemNode As XmlNode
            Dim itemEnabled, itemUrl As String

            'get number of contents in panel
            subgroupNodeList = panelNode.ChildNodes
            itemCnt = subgroupNodeList.Count

            For itemNum = 0 To itemCnt - 1
                'get the itemNode 
                itemNode = subgroupNodeList(itemNum)

                'check Visibility and enabled property before processing item
                visible = GetItemProperty("Visible", itemNode)
                itemEnabled = GetItemProperty("Enabled", itemNode)

                'If visible (not false) and Enabled (not false) and User Allowed then process item
                If Not (visible = "False") And Not (itemEnabled = "False") And ItemAllowed(itemNode) Then
                    itemUrl = GetItemProperty("URL", itemNode)
                    ' The item URL is combined with the panel base URL and normalized the same way
                    ' as the current page path before the two are compared.
                    itemUrl = AddBasePathToItemPath(itemUrl, _panelBaseURL)

                    Dim curPath As String
                    curPath = GetItemPath(itemUrl)

                    If curPath = _curPagePath Then
                        _curPageItemId = GetItemProperty("ID", itemNode)
                        Exit For
                    End If
                    'If groupNode has itemNodes for each item
                    If (itemNode.HasChildNodes) Then
                        ' Recursion is passed the item's first child, a wrapper whose children are
                        ' the sub-items. The guard at the top ends the search as soon as a nested
                        ' match sets the ID.
                        FindCurrentPageItemId(itemNode.FirstChild)
                        If _curPageItemId <> "" Then Exit For
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Normalizes a URL for comparison: spaces become %20, the part before the first "?" is mapped
    ''' to a physical path, and the result is lowercased. If mapping throws, the raw part is used.
    ''' The query string is kept unless the method is MATCH_PATH_ONLY. An empty URL returns Nothing.
    ''' </summary>
    Private Function GetItemPath(ByVal itemURL As String) As String
        Dim loc As Integer
        Dim itemPath, queryString, filePath As String

        If Not itemURL = "" Then
            itemURL = itemURL.Replace(" ", "%20")

            'if path has querystring vars - get only the file path to map
            loc = itemURL.IndexOf("?")

            'Get file path from url
            If (loc > -1) Then
                filePath = itemURL.Substring(0, loc)
                ' For "list.aspx?id=2", filePath is "list.aspx" and queryString is "?id=2", with
                ' the "?" kept.
                queryString = itemURL.Substring(loc, itemURL.Length - loc)
            Else
                filePath = itemURL
                queryString = ""
            End If

            Try
                itemPath = Page.MapPath(filePath)
            Catch
                itemPath = filePath
            End Try

            'Add querystring to path
            If (_panelPathFindingMethod = MATCH_PATH_ONLY) Then
                itemPath = itemPath.ToLower
            Else
                itemPath = (itemPath + queryString).ToLower
            End If

            GetItemPath = itemPath
        End If
    End Function

    ''' <summary>
    ''' Fills _navPathAL afresh with the IDs of the current page item's ancestors, nearest first. Each step
    ''' climbs two levels because of the wrapper node, and the walk ends at a node with no parent.
    ''' Ancestors without an ID are skipped. If no Item has the current ID, nothing is added.
    ''' </summary>
    Private Sub FindNavigationPathToHighlight(ByRef panelXml As XmlDocument)
        Dim groupNode As XmlNode
        Dim groupId As String

        _navPathAL.Clear()
        groupNode = panelXml.SelectSingleNode("//Item[@ID=""" + _curPageItemId + """]")
        If Not (groupNode Is Nothing) Then
            Do Until groupNode Is Nothing Or groupNode.ParentNode Is Nothing
                groupNode = groupNode.ParentNode
                If (groupNode Is Nothing) Or (groupNode.ParentNode Is Nothing) Then
                    Exit Do
                End If
                groupNode = groupNode.ParentNode

                groupId = GetItemProperty("ID", groupNode)
                If Not (groupId = "") Then
                    _navPathAL.Add(groupId)
                End If
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Linear scan of _navPathAL using plain string equality. An empty list returns False.
    ''' </summary>
    Private Function CheckItemOnPath(ByVal itemId As String) As Boolean
        Dim curId As String
        Dim itemFound As Boolean

        itemFound = False
        Dim curItem As IEnumerator = _navPathAL.GetEnumerator()
        While curItem.MoveNext()
            curId = CStr(curItem.Current)
            If (curId = itemId) Then
                itemFound = True
                Exit While
            End If
        End While

        Return itemFound
    End Function

    ''' <summary>
    ''' Returns True when no current user is set or the item has no AllowedUsers value. Otherwise
    ''' the value is split on commas and compared trimmed and ignoring case. For example, "admin,
    ''' editor" allows the user "Editor ".
    ''' </summary>
    Private Function ItemAllowed(ByRef itemNode As XmlNode) As Boolean
        Dim allowedUsers As String
        Dim i, UpperBound As Integer
        Dim allowed As Boolean

        allowed = True
        If Not _panelCurrentUser = "" Then
            allowedUsers = GetItemProperty("AllowedUsers", itemNode)
            If Not (allowedUsers = "") Then
                allowed = False
                ' Split the string into separate users
                Dim users() As String
                users = allowedUsers.Split(","c)

                ' An empty entry from a trailing comma matches no user, because a user name is
                ' always set at this point.
                UpperBound = users.GetUpperBound(0)
                For i = 0 To UpperBound
                    If (users(i).Trim().ToLower = _panelCurrentUser.Trim.ToLower) Then
                        allowed = True
                        Exit For
                    End If
                Next
            End If
        End If

        Return allowed
    End Function
#End Region

End Class
