' Reads panel-level settings from an XML panel node into the _panel fields, then writes the
' panel's outer HTML into outStr. GetPanelProperties fills those fields first, taking each value
' from a node attribute, a control property or DefaultValue, and several settings are read only
' when another one enables them. CreatePanel, CreatePanelPositionStyle and CreateShowHideCell then
' read those fields, so GetPanelProperties has to run before them. CreatePanel wraps the output of
' CreateGroupHeaders in either a positioned DIV with an optional show/hide tab, or a full-size
' table when AutoFillFrame is "true". GetGroupProperty and GetItemProperty use the same
' attribute-or-default lookup for group and item nodes.
Imports System.ComponentModel
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Drawing.Design

Partial Public Class UltimatePanel
    Inherits WebControl
    Implements IPostBackEventHandler

    ''' <summary>
    ''' Fills every _panel field used when rendering. The plain GetPanelProperty reads come only
    ''' from the node attribute or DefaultValue. The GetStringPanelProperty and
    ''' GetBooleanPanelProperty reads also get the matching control property. Fields inside a
    ''' skipped If block keep whatever value they already held.
    ''' </summary>
    Private Sub GetPanelProperties(ByVal panelNode As XmlNode)
        'Get panel properties
        _panelShowHideItemCaption = GetPanelProperty("ShowHideItemCaption", panelNode)
        _panelShowHideItemImage = GetPanelProperty("ShowHideItemImage", panelNode)
        _panelShowHideItemImageOver = GetPanelProperty("ShowHideItemImageOver", panelNode)
        _panelShowHideItemCssClass = GetPanelProperty("ShowHideItemCssClass", panelNode)
        _panelShowHideItemOverCssClass = GetPanelProperty("ShowHideItemOverCssClass", panelNode)
        _panelShowHideItemVerticalAlign = GetPanelProperty("ShowHideItemVerticalAlign", panelNode)
        _panelPanelCssClass = GetPanelProperty("PanelCssClass", panelNode)
        _panelGroupHeaderCssClass = GetPanelProperty("GroupHeaderCssClass", panelNode)
        _panelGroupHeaderOpenCssClass = GetPanelProperty("GroupHeaderOpenCssClass", panelNode)
        _panelGroupHeaderSelectCssClass = GetPanelProperty("GroupHeaderSelectCssClass", panelNode)
        _panelDisabledGroupHeaderCssClass = GetPanelProperty("DisabledGroupHeaderCssClass", panelNode)
        _panelGroupHeaderWidth = GetPanelProperty("GroupHeaderWidth", panelNode)
        _panelGroupHeaderHeight = GetPanelProperty("GroupHeaderHeight", panelNode)
        _panelGroupHeaderLeftIcon = GetPanelProperty("GroupHeaderLeftIcon", panelNode)
        _panelGroupHeaderLeftIconOpen = GetPanelProperty("GroupHeaderLeftIconOpen", panelNode)
        _panelGroupHeaderLeftIconWidth = GetPanelProperty("GroupHeaderLeftIconWidth", panelNode)
        _panelGroupHeaderRightIcon = GetPanelProperty("GroupHeaderRightIcon", panelNode)
        _panelGroupHeaderRightIconOpen = GetPanelProperty("GroupHeaderRightIconOpen", panelNode)
        _panelGroupHeaderRightIconWidth = GetPanelProperty("GroupHeaderRightIconWidth", panelNode)
        _panelDefaultGroupCssClass = GetPanelProperty("DefaultGroupCssClass", panelNode)
        _panelDefaultDisabledItemCssClass = GetPanelProperty("DefaultDisabledItemCssClass", panelNode)
        _panelDefaultItemCssClass = GetPanelProperty("DefaultItemCssClass", panelNode)
        _panelDefaultItemOverCssClass = GetPanelProperty("DefaultItemOverCssClass", panelNode)
        _panelDefaultItemSelectCssClass = GetPanelProperty("DefaultItemSelectCssClass", panelNode)
        _panelDefaultItemApplyCaptionOnly = GetPanelProperty("DefaultItemApplyCaptionOnly", panelNode)
        _panelDefaultItemNowrap = GetPanelProperty("DefaultItemNowrap", panelNode)
        _panelDefaultItemAlign = GetPanelProperty("DefaultItemAlign", panelNode)
        _panelDefaultItemOver = GetPanelProperty("DefaultItemOver", panelNode)
        _panelDefaultItemWidth = GetPanelProperty("DefaultItemWidth", panelNode)
        _panelDefaultItemHeight = GetPanelProperty("DefaultItemHeight", panelNode)
        _panelDefaultLeftIcon = GetPanelProperty("DefaultLeftIcon", panelNode)
        _panelDefaultLeftIconClosed = GetPanelProperty("DefaultLeftIconClosed", panelNode)
        _panelDefaultLeftIconOpen = GetPanelProperty("DefaultLeftIconOpen", panelNode)
        _panelDefaultLeftIconOver = GetPanelProperty("DefaultLeftIconOver", panelNode)
        _panelDefaultLeftIconSelect = GetPanelProperty("DefaultLeftIconSelect", panelNode)
        _panelDefaultLeftIconWidth = GetPanelProperty("DefaultLeftIconWidth", panelNode)
        _panelDefaultRightIcon = GetPanelProperty("DefaultRightIcon", panelNode)
        _panelDefaultRightIconClosed = GetPanelProperty("DefaultRightIconClosed", panelNode)
        _panelDefaultRightIconOpen = GetPanelProperty("DefaultRightIconOpen", panelNode)
        _panelDefaultRightIconOver = GetPanelProperty("DefaultRightIconOver", panelNode)
        _panelDefaultRightIconSelect = GetPanelProperty("DefaultRightIconSelect", panelNode)
        _panelDefaultRightIconWidth = GetPanelProperty("DefaultRightIconWidth", panelNode)
        _panelDefaultAboveIcon = GetPanelProperty("DefaultAboveIcon", panelNode)
        _panelDefaultAboveIconOver = GetPanelProperty("DefaultAboveIconOver", panelNode)
        _panelDefaultAboveIconSelect = GetPanelProperty("DefaultAboveIconSelect", panelNode)
        _panelDefaultAboveIconHeight = GetPanelProperty("DefaultAboveIconHeight", panelNode)
        _panelDefaultBelowIcon = GetPanelProperty("DefaultBelowIcon", panelNode)
        _panelDefaultBelowIconOver = GetPanelProperty("DefaultBelowIconOver", panelNode)
        _panelDefaultBelowIconSelect = GetPanelProperty("DefaultBelowIconSelect", panelNode)
        _panelDefaultBelowIconHeight = GetPanelProperty("DefaultBelowIconHeight", panelNode)

        ' Script and image paths get the same normalisation: a leading tilde is resolved against
        ' the application path and a trailing slash is ensured. For example, "~/scripts" in an
        ' application at "/app" becomes "/app/scripts/". An empty value stays empty.
        _panelScriptPath = GetStringPanelProperty("ScriptPath", ScriptPath, panelNode)
        If _panelScriptPath <> "" Then
            If _panelScriptPath.StartsWith("~") Then
                ' TrimEnd stops a doubled slash for a root application. ApplicationPath "/" trims
                ' to "", so "~/scripts" becomes "/scripts" and then "/scripts/".
                _panelScriptPath = _panelScriptPath.Replace("~", Page.Request.ApplicationPath.TrimEnd("/"c))
            End If
            If Not _panelScriptPath.EndsWith("/") Then
                _panelScriptPath = _panelScriptPath & "/"
            End If
        End If
        _panelImagePath = GetStringPanelProperty("ImagePath", ImagePath, panelNode)
        If _panelImagePath <> "" Then
            If _panelImagePath.StartsWith("~") Then
                _panelImagePath = _panelImagePath.Replace("~", Page.Request.ApplicationPath.TrimEnd("/"c))
            End If
            If Not _panelImagePath.EndsWith("/") Then
                _panelImagePath = _panelImagePath & "/"
            End If
        End If

        ' The CSS file names a single file, so the tilde is resolved but no trailing slash is
        ' added.
        _panelCssFile = GetStringPanelProperty("CssFile", CssFile, panelNode)
        If _panelCssFile <> "" Then
            If _panelCssFile.StartsWith("~") Then
                _panelCssFile = _panelCssFile.Replace("~", Page.Request.ApplicationPath.TrimEnd("/"c))
            End If
        End If

        _panelEmbedCssFile = GetBooleanPanelProperty("EmbedCssFile", EmbedCssFile, panelNode)

        ' The base URL gets a trailing slash but no tilde resolution, so "~" is left in it as
        ' written.
        _panelBaseURL = GetStringPanelProperty("BaseURL", BaseURL, panelNode)
        If _panelBaseURL <> "" Then
            If Not _panelBaseURL.EndsWith("/") Then
                _panelBaseURL = _panelBaseURL & "/"
            End If
        End If

        ' The current user is chosen in priority order. The CurrentUser control property comes
        ' first, then the CurrentUser attribute or its default. After that comes the session
        ' variable named by the CurrentUserSessionVar control property, and last the session
        ' variable named by the node's attribute.
        If CurrentUser = "" Then
            _panelCurrentUser = GetPanelProperty("CurrentUser", panelNode)
            If _panelCurrentUser = "" Then
                If CurrentUserSessionVar = "" Then
                    _panelCurrentUserSessionVar = GetPanelProperty("CurrentUserSessionVar", panelNode)
                    If _panelCurrentUserSessionVar <> "" Then
                        _panelCurrentUser = Page.Session(_panelCurrentUserSessionVar)
                    End If
                Else
                    ' When the control property names the session variable, the node's
                    ' CurrentUserSessionVar attribute is never read, and
                    ' _panelCurrentUserSessionVar is left unchanged.
                    _panelCurrentUser = Page.Session(CurrentUserSessionVar)
                End If
            End If
        Else
            _panelCurrentUser = CurrentUser
        End If

        ' The path-highlighting and selected-item settings are read only when no target frame is
        ' set. With a target frame they keep their earlier values.
        _panelTargetFrame = GetStringPanelProperty("TargetFrame", TargetFrame, panelNode)
        If _panelTargetFrame = "" Then
            _panelHighlightPath = GetBooleanPanelProperty("HighlightPath", HighlightPath, panelNode)
            _panelPathFindingMethod = GetStringPanelProperty("PathFindingMethod", PathFindingMethod, panelNode)
            _panelSelectedItemID = GetStringPanelProperty("SelectedItemID", SelectedItemID, panelNode)
            _panelDisableSelectedItem = GetBooleanPanelProperty("DisableSelectedItem", DisableSelectedItem, panelNode)
        End If
        _panelAutoScrollHorizontal = GetBooleanPanelProperty("AutoScrollHorizontal", AutoScrollHorizontal, panelNode)
        _panelAutoScrollVertical = GetBooleanPanelProperty("AutoScrollVertical", AutoScrollVertical, panelNode)
        ' The timing values only matter for auto-scroll. They are read when at least one direction
        ' is exactly "true".
        If _panelAutoScrollHorizontal = "true" Or _panelAutoScrollVertical = "true" Then
            _panelAutoScrollTimeout = GetStringPanelProperty("AutoScrollTimeout", AutoScrollTimeout, panelNode)
            _panelSmoothTimeout = GetStringPanelProperty("SmoothTimeout", SmoothTimeout, panelNode)
            _panelSmoothIncrement = GetStringPanelProperty("SmoothIncrement", SmoothIncrement, panelNode)
        End If
        ' GroupDrag and ClientPersistence are read only when BrowserIE5p is true. Otherwise their
        ' fields stay as they were.
        If BrowserIE5p Then
            _panelGroupDrag = GetBooleanPanelProperty("GroupDrag", GroupDrag, panelNode)
            _panelClientPersistence = GetBooleanPanelProperty("ClientPersistence", ClientPersistence, panelNode)
        End If
        _panelAutoFillFrame = GetBooleanPanelProperty("AutoFillFrame", AutoFillFrame, panelNode)
        ' MultiGroupOpen and the whole show/hide block are read only when _panelAutoFillFrame is
        ' the empty string. An auto-filling panel gets no show/hide tab settings here.
        If _panelAutoFillFrame = "" Then
            _panelMultiGroupOpen = GetBooleanPanelProperty("MultiGroupOpen", MultiGroupOpen, panelNode)
            _panelShowHide = GetBooleanPanelProperty("ShowHide", ShowHide, panelNode)
            If _panelShowHide = "true" Then
                _panelShowHideOnClick = GetBooleanPanelProperty("ShowHideOnClick", ShowHideOnClick, panelNode)
                _panelShowHidePosition = GetStringPanelProperty("ShowHidePosition", ShowHidePosition, panelNode)
                ' Only an exact, case-sensitive "Left" maps to "l". Any other value, including
                ' empty, maps to "r". CreatePanel compares against these one-letter codes.
                If _panelShowHidePosition = "Left" Then
                    _panelShowHidePosition = "l"
                Else
                    _panelShowHidePosition = "r"
                End If
                _panelShowTimeout = GetStringPanelProperty("ShowTimeout", ShowTimeout, panelNode)
                _panelHideTimeout = GetStringPanelProperty("HideTimeout", HideTimeout, panelNode)
                _panelPanelSlip = GetBooleanPanelProperty("PanelSlip", PanelSlip, panelNode)
                If _panelPanelSlip = "true" Then
                    _panelPanelSlipTimeout = GetStringPanelProperty("PanelSlipTimeout", PanelSlipTimeout, panelNode)
                    _panelPanelSlipIncrement = GetStringPanelProperty("PanelSlipIncrement", PanelSlipIncrement, panelNode)
                Else
                    ' The slip values are cleared when sliding is off, so no stale timeout or
                    ' increment reaches the output.
                    _panelPanelSlipTimeout = ""
                    _panelPanelSlipIncrement = ""
                End If
            Else
                ' A panel without show/hide gets all four show/hide timing values cleared.
                _panelShowTimeout = ""
                _panelHideTimeout = ""
                _panelPanelSlipTimeout = ""
                _panelPanelSlipIncrement = ""
            End If
        End If
        If BrowserIE5p Then
            _panelPanelOverlay = GetBooleanPanelProperty("PanelOverlay", PanelOverlay, panelNode)
        End If
        ' On this particular page ID, AutoFillFrame is cleared after the show/hide block has
        ' already used it. From here on, GroupHeight is read and CreatePanel uses the
        ' positioned-DIV layout.
        If Page.ID = "BelleviaPanelBuilder" Then
            _panelAutoFillFrame = ""
        End If
        _panelGroupSlip = GetBooleanPanelProperty("GroupSlip", GroupSlip, panelNode)
        If _panelGroupSlip = "true" Then
            _panelGroupSlipTimeout = GetStringPanelProperty("GroupSlipTimeout", GroupSlipTimeout, panelNode)
            _panelGroupSlipIncrement = GetStringPanelProperty("GroupSlipIncrement", GroupSlipIncrement, panelNode)
        End If

        _panelPanelWidth = GetStringPanelProperty("PanelWidth", PanelWidth, panelNode)

        ' A group height is read for non-filling panels, or for IE4 browsers even when filling.
        If _panelAutoFillFrame = "" Or BrowserIE4 Then
            _panelGroupHeight = GetStringPanelProperty("GroupHeight", GroupHeight, panelNode)
        End If
        _panelGroupSpacing = GetStringPanelProperty("GroupSpacing", GroupSpacing, panelNode)
        _panelSubgroupInitiallyOpen = GetStringPanelProperty("SubgroupInitiallyOpen", SubgroupInitiallyOpen, panelNode)
        _panelSubgroupIndentLeft = GetStringPanelProperty("SubgroupIndentLeft", SubgroupIndentLeft, panelNode)
        _panelSubgroupExpandOnItemClick = GetStringPanelProperty("SubgroupExpandOnItemClick", SubgroupExpandOnItemClick, panelNode)
    End Sub
    ''' <summary>
    ''' The default is looked up under the field-style name. GetPanelProperty("GroupHeight", node)
    ''' checks the GroupHeight attribute, then DefaultValue("_panelGroupHeight").
    ''' </summary>
    Private Function GetPanelProperty(ByVal name As String, ByVal panelNode As XmlNode) As String
        Return GetAttribute(name, panelNode, "_panel" & name)
    End Function
    Private Function GetGroupProperty(ByVal name As String, ByVal groupNode As XmlNode) As String
        Return GetAttribute(name, groupNode, "_group" & name)
    End Function
    Private Function GetItemProperty(ByVal name As String, ByVal itemNode As XmlNode) As String
        Return GetAttribute(name, itemNode, "_item" & name)
    End Function
    ''' <summary>
    ''' An attribute that is present wins even when its text is empty. DefaultValue is consulted
    ''' only when the attribute is absent.
    ''' </summary>
    Private Function GetAttribute(ByVal name As String, ByVal node As XmlNode, ByVal defaultName As String) As String
        Dim nodeToGet As XmlNode = node.Attributes.GetNamedItem(name)
        If Not nodeToGet Is Nothing Then
            Return nodeToGet.InnerText
        Else
            Return DefaultValue(defaultName)
        End If
    End Function
    ''' <summary>
    ''' Returns True when a panel-wide group height is set, or when any group sets its own. An empty
    ''' panel with no panel-wide height returns False.
    ''' </summary>
    Private Function GroupHeightUsed(ByRef panelNode As XmlNode) As Boolean
        Dim heightUsed As Boolean
        If _panelGroupHeight <> "" Then
            heightUsed = True
        Else
            Dim groupHeight As String
            Dim i, imax As Integer, groupNode As XmlNode
            Dim groupNodes As XmlNodeList = panelNode.ChildNodes
            imax = groupNodes.Count
            ' Each group's settings are read from the group node's first child, not from the group
            ' node itself. The loop stops at the first non-empty GroupHeight.
            For i = 0 To imax - 1
                groupNode = groupNodes(i)
                groupHeight = GetGroupProperty("GroupHeight", groupNode.FirstChild)
                If groupHeight <> "" Then
                    heightUsed = True
                    Exit For
                End If
            Next
        End If
        Return heightUsed
    End Function
    ''' <summary>
    ''' Builds the inline style for the outer DIV. Example: POSITION "absolute", no Left property,
    ''' Style LEFT "10px", Top "5px" and PanelWidth "200px" give
    ''' "position:absolute;left:10px;top:5px;width:200px;".
    ''' </summary>
    Private Function CreatePanelPositionStyle() As String
        Dim outStyle As String
        ' If any step throws, the partial string built so far is returned.
        Try
            ' The match is case-insensitive. Any other position, or none, becomes relative so the
            ' children can be positioned against the panel.
            If Style("POSITION") <> "" AndAlso Style("POSITION").ToUpper = "ABSOLUTE" Then
                outStyle = "position:absolute;"
            Else
                outStyle = "position:relative;"
            End If
            ' A show/hide panel starts at left:-1000, which overrides any Left or LEFT style.
            ' On the BelleviaPanelBuilder page it keeps its given position.
            If _panelShowHide = "true" And Page.ID <> "BelleviaPanelBuilder" Then
                outStyle = outStyle & " left:-1000;"
            ElseIf Left <> "" Then
                outStyle = outStyle & "left:" & Left & ";"
            ElseIf Style("LEFT") <> "" Then
                outStyle = outStyle & "left:" & Style("LEFT") & ";"
            Else
                outStyle = outStyle & "left:0;"
            End If
            If Top <> "" Then
                outStyle = outStyle & "top:" & Top & ";"
            ElseIf Style("TOP") <> "" Then
                outStyle = outStyle & "top:" & Style("TOP") & ";"
            Else
                outStyle = outStyle & "top:0;"
            End If
            ' For width, PanelWidth comes first, then the WIDTH style, then the Width property. An
            ' empty Width Unit prints as "", so no width is written at all.
            If _panelPanelWidth <> "" Then
                outStyle = outStyle & "width:" & _panelPanelWidth & ";"
            ElseIf Style("WIDTH") <> "" Then
                outStyle = outStyle & "width:" & Style("WIDTH") & ";"
            ElseIf Width.ToString <> "" Then
                outStyle = outStyle & "width:" & Width.ToString & ";"
            End If
        Catch ex As Exception
        End Try
        Return outStyle
    End Function
    ''' <summary>
    ''' Appends one table cell holding the show/hide tab, as an image or as caption text, to outStr.
    ''' The output writer passed in is not written to.
    ''' </summary>
    Private Sub CreateShowHideCell(ByVal output As HtmlTextWriter, ByVal panelId As String)
        Dim showHideEvents As String

        ' Ids derived from panelId are "SH" for the tab table, "SHI" for its image and "D" for the
        ' content DIV. The client-side calls below refer to the elements by these ids.
        Dim showHideItemImageID As String = panelId & "SHI"
        Dim showHideItemOverImagePath, showHideItemImagePath As String

        If _panelShowHideItemImage <> "" Then
            showHideItemImagePath = AddBasePathToItemPath(_panelShowHideItemImage, _panelImagePath)
        End If
        If _panelShowHideItemImageOver <> "" Then
            showHideItemOverImagePath = AddBasePathToItemPath(_panelShowHideItemImageOver, _panelImagePath)
        End If

        ' On the BelleviaPanelBuilder page the tab only swaps style and image on hover. It
        ' gets no click or show/hide calls.
        If Page.ID = "BelleviaPanelBuilder" Then
            If _panelShowHideItemImage <> "" Then
                showHideEvents = " onmouseover=""" & "RYc5pYff('" & panelId & "SH','" & _panelShowHideItemOverCssClass & "','" & showHideItemImageID & "','" & showHideItemOverImagePath & "');"" onmouseout=""" & "RYc5pYff('" & panelId & "SH','" & _panelShowHideItemCssClass & "','" & showHideItemImageID & "','" & showHideItemImagePath & "');"""
            Else
                showHideEvents = " onmouseover=""" & "RYc5pYff('" & panelId & "SH','" & _panelShowHideItemOverCssClass & "');"" onmouseout=""" & "RYc5pYff('" & panelId & "SH','" & _panelShowHideItemCssClass & "');"""
            End If
        ElseIf _panelShowHideOnClick = "true" Then
            If _panelShowHideItemImage <> "" Then
                showHideEvents = " onclick=""" & "OajMxac7('" & panelId & "');"" onmouseover=""" & "RYc5pYff('" & panelId & "SH','" & _panelShowHideItemOverCssClass & "','" & showHideItemImageID & "','" & showHideItemOverImagePath & "');"" onmouseout=""" & "RYc5pYff('" & panelId & "SH','" & _panelShowHideItemCssClass & "','" & showHideItemImageID & "','" & showHideItemImagePath & "');"""
            Else
                showHideEvents = " onclick=""" & "OajMxac7('" & panelId & "');"" onmouseover=""" & "RYc5pYff('" & panelId & "SH','" & _panelShowHideItemOverCssClass & "');"" onmouseout=""" & "RYc5pYff('" & panelId & "SH','" & _panelShowHideItemCssClass & "');"""
            End If
        Else
            If _panelShowHideItemImage <> "" Then
                showHideEvents = " onmouseover=""" & "RYc5pYff('" & panelId & "SH','" & _panelShowHideItemOverCssClass & "','" & showHideItemImageID & "','" & showHideItemOverImagePath & "');" & "Qcloy2e8('" & panelId & "');""" & " onmouseout=""" & "RYc5pYff('" & panelId & "SH','" & _panelShowHideItemCssClass & "','" & showHideItemImageID & "','" & showHideItemImagePath & "');" & "KwfItwy6('" & panelId & "');"""
            Else
                showHideEvents = " onmouseover=""" & "RYc5pYff('" & panelId & "SH','" & _panelShowHideItemOverCssClass & "');" & "Qcloy2e8('" & panelId & "');""" & " onmouseout=""" & "RYc5pYff('" & panelId & "SH','" & _panelShowHideItemCssClass & "');" & "KwfItwy6('" & panelId & "');"""
            End If
        End If

        ' The vertical alignment is lowercased for the HTML attribute. It must be non-empty here,
        ' because ToLower on Nothing would throw.
        outStr.Append("<TD valign=" & _panelShowHideItemVerticalAlign.ToLower & ">")
        outStr.Append("<TABLE id=" & panelId & "SH class=" & _panelShowHideItemCssClass & " border=0 cellpadding=0 cellspacing=0" & showHideEvents & "><TR><TD>")
        If _panelShowHideItemImage <> "" Then
            outStr.Append("<IMG id=" & showHideItemImageID & " src='" & showHideItemImagePath & "'>")
        Else
            outStr.Append(_panelShowHideItemCaption)
        End If
        outStr.Append("</TD>" & Environment.NewLine)
        outStr.Append("</TR></TABLE></TD>")
    End Sub
    ''' <summary>
    ''' Writes the panel shell around CreateGroupHeaders. Both branches open a content DIV with id
    ''' panelId &amp; "D", and CreateGroupHeaders writes the groups inside it.
    ''' </summary>
    Private Sub CreatePanel(ByVal output As HtmlTextWriter, ByRef panelNode As XmlNode, ByVal panelId As String)
        Dim panelStyle As String
        Dim contentEvents As String
        ' Non-filling panels get a positioned DIV, then a one-row table: an optional tab cell, the
        ' content cell and another optional tab cell.
        If _panelAutoFillFrame <> "true" Then
            panelStyle = CreatePanelPositionStyle()
            outStr.Append("<DIV id=" & panelId & " class=" & _panelPanelCssClass & " style='" & panelStyle & "'>" & Environment.NewLine)
            outStr.Append("<TABLE align=center valign=top border=0 cellpadding=0 cellspacing=0 height=100% width=100%><TR valign=top>" & Environment.NewLine)
            ' With position "r" the tab cell is written before the content cell. With "l" it is
            ' written after the content cell.
            If _panelShowHide = "true" And _panelShowHidePosition = "r" Then
                CreateShowHideCell(output, panelId)
            End If
            ' In hover mode the content cell itself also calls Qcloy2e8 and KwfItwy6, so moving
            ' from the tab into the panel is treated like staying over the tab. This is skipped
            ' when ShowHideOnClick is non-empty.
            If _panelShowHide = "true" And _panelShowHideOnClick = "" And Page.ID <> "BelleviaPanelBuilder" Then
                contentEvents = " onmouseover=""" & "Qcloy2e8('" & panelId & "');" & """ onmouseout=""" & "KwfItwy6('" & panelId & "');"""
            End If
            outStr.Append("<TD" & contentEvents & "><DIV id=" & panelId & "D>")
        Else
            ' A filling panel is a single relatively positioned 100% table with no outer DIV and
            ' no tab cell. The closing tags below match this structure.
            outStr.Append("<TABLE id=" & panelId & " class=" & _panelPanelCssClass & " style='position:relative;left:0px;top:0px;' align=center valign=top border=0 cellpadding=0 cellspacing=0 height=100% width=100%><TR valign=top><TD width=100%><DIV id=" & panelId & "D>" & Environment.NewLine)
        End If
        CreateGroupHeaders(output, panelNode, panelId)
        outStr.Append("</DIV></TD>" & Environment.NewLine)
        ' The closing markup must mirror the opening branch. Only the DIV layout has the trailing
        ' tab cell and the outer closing DIV.
        If _panelAutoFillFrame <> "true" Then
            If _panelShowHide = "true" And _panelShowHidePosition = "l" Then
                CreateShowHideCell(output, panelId)
            End If
            outStr.Append("</TR></TABLE>" & Environment.NewLine)

            outStr.Append("</DIV>" & Environment.NewLine)
        Else
            outStr.Append("</TR></TABLE>" & Environment.NewLine)
        End If
    End Sub

End Class
