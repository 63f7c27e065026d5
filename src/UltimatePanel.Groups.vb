' Builds the markup and client-script setup for a panel's groups and their items from an XML
' description. CreateGroupHeaders walks each group node, resolves its classes, images, icons, open
' state and sizing, then queues a script call in _insertGroupStr and appends header and body DIVs
' to the shared outStr buffer. Group bodies are filled by CreateItems, which recurses through
' nested subgroups and hands leaf items to CreateGroupItem. The Get...Properties helpers resolve
' image and icon paths through item, group and panel fallbacks and return them via ByRef
' parameters. CreateItemTarget appends a hidden anchor for items that carry a URL and target.
Imports System
Imports System.Runtime.InteropServices
Imports System.Web, System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Web.Mail

#Region "UltimatePanel"

Partial Public Class UltimatePanel
    Inherits System.Web.UI.WebControls.WebControl
    Implements System.Web.UI.IPostBackEventHandler

#Region "Create Groups and Items"

    ''' <summary>
    ''' Renders every visible, allowed child of panelNode as a group: a header DIV, a body DIV and
    ''' optionally a spacer DIV, all appended to outStr rather than written to output. Ids come from
    ''' the child's position among all children, hidden ones included, so with panelId "P1" the
    ''' third child is "P1H3", its body "P1H3G" and its items "P1H3I1", "P1H3I2" and so on, even
    ''' when earlier children are skipped.
    ''' </summary>
    Private Sub CreateGroupHeaders(ByVal output As System.Web.UI.HtmlTextWriter, ByRef panelNode As XmlNode, ByVal panelId As String)
        Dim groupNodes As XmlNodeList

        groupNodes = panelNode.ChildNodes
        Dim groupNodeCount As Integer = groupNodes.Count
        Dim i As Integer
        Dim groupNode As XmlNode
        Dim groupHeaderId As String
        Dim curItemPath As Boolean = False

        ' Each iteration handles one group; groupNodeCount is read once, before the loop starts.
        For i = 0 To groupNodeCount - 1
            groupNode = groupNodes(i)
            groupHeaderId = panelId & "H" & CType(i + 1, String)

            ' Stored in the shared field before the visibility check, so it holds the id of the
            ' most recently examined child even when that child is skipped.
            _curGroupHeaderId = groupHeaderId

            Dim visible As String = GetItemProperty("Visible", groupNode)
            ' A group is skipped only when Visible is exactly "False" or ItemAllowed rejects it;
            ' any other Visible value, or none, renders it.
            If visible <> "False" And ItemAllowed(groupNode) Then

                Dim groupId As String = groupHeaderId & "G"
                Dim cursorStyle As String = ""
                Dim cursorMouseDown As String = ""
                Dim itemOnClick As String = ""
                Dim onClickEvent As String = ""
                Dim itemState As String = ""

                Dim displayType As String
                Dim groupHeight As String
                Dim groupHeightStyle As String = ""
                Dim groupWidth As String
                Dim adjustHeight As String
                Dim hideScrollBars As String
                Dim groupHeaderCssClass As String
                Dim groupHeaderOverCssClass As String
                Dim itemEnabled As String

                itemEnabled = GetItemProperty("Enabled", groupNode)
                If itemEnabled <> "False" Then
                    groupHeaderOverCssClass = ""

                    ' Group-level settings such as Display, heights and content are read from the
                    ' group's first child node, not from the group node itself.
                    displayType = GetGroupProperty("Display", groupNode.FirstChild)

                    ' curItemPath is reset only inside this block, so when path highlighting is
                    ' off it stays False and every group uses the normal classes.
                    If _panelHighlightPath = "true" Then
                        Dim item As String
                        item = GetItemProperty("ID", groupNode)

                        curItemPath = False
                        ' A group is on the current path when its ID equals the current page item
                        ' or CheckItemOnPath reports it as an ancestor of that item.
                        If item = _curPageItemId Then
                            curItemPath = True
                        ElseIf CheckItemOnPath(item) Then
                            curItemPath = True
                        End If
                    End If

                    ' Selected groups use one class for both states and open unless Display is
                    ' AlwaysClosed; other groups use separate normal and open classes and open
                    ' only for AlwaysOpen or InitiallyOpen. Item properties take precedence over
                    ' the panel defaults in both cases.
                    If curItemPath = True Then
                        groupHeaderCssClass = GetItemProperty("ItemSelectCssClass", groupNode)
                        If groupHeaderCssClass = "" Then
                            groupHeaderCssClass = _panelGroupHeaderSelectCssClass
                        End If
                        groupHeaderOverCssClass = groupHeaderCssClass
                        If displayType <> "AlwaysClosed" Then
                            itemState = "true"
                        End If
                    Else
                        groupHeaderCssClass = GetItemProperty("ItemCssClass", groupNode)
                        If groupHeaderCssClass = "" Then
                            groupHeaderCssClass = _panelGroupHeaderCssClass
                        End If
                        groupHeaderOverCssClass = GetItemProperty("ItemOpenCssClass", groupNode)
                        If groupHeaderOverCssClass = "" Then
                            groupHeaderOverCssClass = _panelGroupHeaderOpenCssClass
                        End If
                        If displayType = "AlwaysOpen" Or displayType = "InitiallyOpen" Then
                            itemState = "true"
                        End If
                    End If

                    ' Drag mode replaces the click handler with a mousedown handler that receives
                    ' the control's ID rather than panelId, so drag and click toggling are never
                    ' emitted together.
                    If _panelGroupDrag = "true" Then
                        cursorStyle = "cursor:move;"
                        cursorMouseDown = " onmousedown=""X9hkv9k6('" & Me.ID & "','" & groupHeaderId & "');"""
                    Else
                        itemOnClick = " onclick=""rxCjP936('" & panelId & "','" & groupHeaderId & "');"""

                        ' Any item-specific click script is merged into the same onclick
                        ' attribute: the first ten characters of the returned string are dropped,
                        ' the closing quote of itemOnClick is cut off, and the remainder is
                        ' spliced in before a new closing quote, giving one attribute that calls
                        ' rxCjP936 first.
                        onClickEvent = GetItemOnClick(groupNode, groupHeaderId)
                        If onClickEvent <> "" Then
                            onClickEvent = onClickEvent.Substring(10)
                            itemOnClick = itemOnClick.Substring(0, itemOnClick.Length - 1) & onClickEvent & """"
                        End If
                    End If

                    ' no need to set the onclick for events that are already happening
                    If displayType = "AlwaysOpen" Or displayType = "AlwaysClosed" Then
                        itemOnClick = ""
                    End If
                Else
                    ' Disabled groups get the disabled class for both states, no click or
                    ' mousedown handler, and an empty itemState, so they render closed.
                    groupHeaderCssClass = _panelDisabledGroupHeaderCssClass
                    groupHeaderOverCssClass = _panelDisabledGroupHeaderCssClass
                End If

                ' group image
                Dim groupImageId As String
                Dim groupImagePath As String
                Dim groupImageOverPath As String
                Dim itemType As String = GetItemProperty("Type", groupNode)
                ' A header image is looked up only for groups whose Type is "Image"; otherwise all
                ' three image values are empty strings and passed on as such.
                If itemType = "Image" Then
                    GetGroupHeaderImageProperties(groupNode, groupHeaderId, groupImageId, groupImagePath, groupImageOverPath)
                Else
                    groupImageId = ""
                    groupImagePath = ""
                    groupImageOverPath = ""
                End If

                ' group left icon
                Dim groupLeftIconId As String
                Dim groupLeftIconPath As String
                Dim groupLeftIconOverPath As String
                Dim groupLeftIconWidth As String
                ' Left and right icons are resolved on every visible group, whether or not the
                ' Type is Image, falling back to the panel's header icon defaults.
                GetGroupHeaderIconProperties(groupNode, groupHeaderId, "LeftIcon", groupLeftIconId, groupLeftIconPath, groupLeftIconOverPath, groupLeftIconWidth)

                ' group right icon
                Dim groupRightIconId As String
                Dim groupRightIconPath As String
                Dim groupRightIconOverPath As String
                Dim groupRightIconWidth As String
                GetGroupHeaderIconProperties(groupNode, groupHeaderId, "RightIcon", groupRightIconId, groupRightIconPath, groupRightIconOverPath, groupRightIconWidth)

                Dim groupCssClass As String = GetGroupProperty("GroupCssClass", groupNode.FirstChild)
                If groupCssClass = "" Then
                    groupCssClass = _panelDefaultGroupCssClass
                End If

                ' Height, width, scrollbar and adjust-height values are computed only when the
                ' panel does not auto-fill its frame; otherwise no height or width style is
                ' emitted.
                If _panelAutoFillFrame = "" Then
                    ' With a single open group and slip enabled, every group gets the panel
                    ' height, and HideScrollBars and AdjustHeightOnItemClick are not read;
                    ' otherwise each group may override the height and set those two flags.
                    If _panelMultiGroupOpen = "" And _panelGroupSlip = "true" Then
                        ' assign a fixed height to all groups
                        groupHeight = _panelGroupHeight
                    Else
                        groupHeight = GetGroupProperty("GroupHeight", groupNode.FirstChild)
                        If groupHeight = "" Then
                            groupHeight = _panelGroupHeight
                        End If

                        hideScrollBars = GetGroupProperty("HideScrollBars", groupNode.FirstChild)
                        ' Only the exact value "True" enables either flag; it is normalised to
                        ' lowercase "true" for the script call, and any other value becomes empty.
                        If hideScrollBars = "True" Then
                            hideScrollBars = "true"
                        Else
                            hideScrollBars = ""
                        End If

                        adjustHeight = GetGroupProperty("AdjustHeightOnItemClick", groupNode.FirstChild)
                        If adjustHeight = "True" Then
                            adjustHeight = "true"
                        Else
                            adjustHeight = ""
                        End If
                    End If
                    If groupHeight <> "" Then
                        groupHeightStyle = "height:" & groupHeight & ";"
                    End If

                    ' A width matching the panel width is added only for browsers other than the
                    ' one flagged by BrowserNS.
                    If Not (BrowserNS) Then
                        groupWidth = "width:" & _panelPanelWidth & ";"
                    End If
                End If

                Dim hotKey As String = GetItemProperty("HotKey", groupNode)

                ' Queues one script call per rendered group with its 19 resolved values as quoted
                ' string arguments, in the order the script expects; empty strings stand for unset
                ' options and itemState "true" marks the group as open.
                _insertGroupStr.Append("n74P882p('" & panelId & "','" & groupHeaderId & "','" & groupId & "','" & groupHeaderCssClass & "','" & groupHeaderOverCssClass & "','" & groupImageId & "','" & groupImagePath & "','" & groupImageOverPath & "','" & groupLeftIconId & "','" & groupLeftIconPath & "','" & groupLeftIconOverPath & "','" & groupRightIconId & "','" & groupRightIconPath & "','" & groupRightIconOverPath & "','" & itemState & "','" & groupHeight & "','" & adjustHeight & "','" & hideScrollBars & "','" & hotKey & "');")
                ' The target anchor for the group header is appended before the header DIV.
                CreateItemTarget(groupNode, groupHeaderId)

                ' group header
                Dim groupStyle As String
                ' In single-open mode the header starts with the normal class and the body hidden;
                ' in multi-open mode the header starts with the open class and the body shown,
                ' whatever itemState says.
                If _panelMultiGroupOpen = "" Then
                    outStr.Append("<DIV id=" & groupHeaderId & " class=" & groupHeaderCssClass & " style='position:relative;" & cursorStyle & "'" & cursorMouseDown & itemOnClick & ">" & Environment.NewLine)
                    CreateGroupHeaderItem(output, panelNode, groupNode, groupHeaderId, groupHeaderCssClass, groupImageId, groupImageOverPath, groupImagePath, groupLeftIconId, groupLeftIconOverPath, groupLeftIconPath, groupLeftIconWidth, groupRightIconId, groupRightIconOverPath, groupRightIconPath, groupRightIconWidth)
                    groupStyle = " style='display:none;"
                Else
                    outStr.Append("<DIV id=" & groupHeaderId & " class=" & groupHeaderOverCssClass & " style='position:relative;" & cursorStyle & "'" & cursorMouseDown & itemOnClick & ">" & Environment.NewLine)
                    CreateGroupHeaderItem(output, panelNode, groupNode, groupHeaderId, groupHeaderOverCssClass, groupImageId, groupImagePath, groupImageOverPath, groupLeftIconId, groupLeftIconPath, groupLeftIconOverPath, groupLeftIconWidth, groupRightIconId, groupRightIconPath, groupRightIconOverPath, groupRightIconWidth)
                    groupStyle = " style='display:block;"
                End If
                outStr.Append("</DIV>" & Environment.NewLine)

                ' Scrollbars are allowed by default through overflow:auto; with HideScrollBars the
                ' overflow rule is dropped, and on the BrowserNS browser position:relative is
                ' dropped too.
                Dim overflow As String
                If hideScrollBars = "true" Then
                    If Not (BrowserNS) Then
                        overflow = "position:relative;"
                    Else
                        overflow = ""
                    End If
                Else
                    overflow = "position:relative;overflow:auto;"
                End If

                ' group body
                outStr.Append("<DIV id=" & groupId & " class=" & groupCssClass & groupStyle & overflow & groupHeightStyle & groupWidth & "'>" & Environment.NewLine)
                ' A group with no child nodes still gets an empty body DIV, so header and body
                ' always come in pairs.
                If (groupNode.HasChildNodes) Then

                    Dim marqueeTag As String = GetGroupProperty("Marquee", groupNode.FirstChild)
                    ' The marquee wrapper is emitted only when the group asks for it and the
                    ' browser is IE4 or IE5 and later; its mouseover and mouseout handlers pass
                    ' the two configured scroll amounts to VGQSDhIy by marquee id.
                    If marqueeTag = "True" And (BrowserIE4 Or BrowserIE5p) Then
                        Dim marqueeScrollAmount As String
                        Dim marqueeScrollAmountOver As String

                        marqueeScrollAmount = GetGroupProperty("Marquee_ScrollAmount", groupNode.FirstChild)
                        marqueeScrollAmountOver = GetGroupProperty("Marquee_ScrollAmountOver", groupNode.FirstChild)

                        outStr.Append("<MARQUEE id=Marquee_" & groupId & " onmouseover=""VGQSDhIy('Marquee_" & groupId & "', " & marqueeScrollAmountOver & ")"" onmouseout=""VGQSDhIy('Marquee_" & groupId & "', " & marqueeScrollAmount & ")""")
                        outStr.Append(CreateMarqueeStyle(groupNode.FirstChild))
                        outStr.Append(">")
                    End If

                    ' Raw HtmlContent, when present, replaces the generated items entirely and is
                    ' appended as is.
                    Dim htmlContent As String = GetGroupProperty("HtmlContent", groupNode.FirstChild)
                    If htmlContent <> "" Then
                        outStr.Append(htmlContent)
                    Else
                        ' Item ids are built from the header id, so items of group "P1H2" become
                        ' "P1H2I1", "P1H2I2" and so on.
                        CreateItems(output, groupNode.FirstChild, groupHeaderId)
                    End If
                    ' Closes the marquee under the same condition that opened it, keeping the tags
                    ' balanced.
                    If marqueeTag = "True" And (BrowserIE4 Or BrowserIE5p) Then
                        outStr.Append("</MARQUEE>")
                    End If
                End If

                outStr.Append("</DIV>" & Environment.NewLine)

                ' A spacer DIV follows each group unless spacing is "0" or the child is the last
                ' one among all children, counted regardless of visibility.
                If _panelGroupSpacing <> "0" And i <> groupNodeCount - 1 Then
                    outStr.Append("<DIV style='position:relative;left:0px;top:0px;overflow:hidden;height:" & _panelGroupSpacing & "'></DIV>" & Environment.NewLine)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resolves an item's image pair: a selected item uses ImageSelect for both states, otherwise
    ''' Image and ImageOver. The id "&lt;itemId&gt;_Image" is set only when at least one path
    ''' exists, and each non-empty path is prefixed with the panel image path.
    ''' </summary>
    Private Sub GetItemImageProperties(ByVal itemNode As XmlNode, ByVal itemId As String, ByVal itemSelected As Boolean, ByRef imageId As String, ByRef imagePath As String, ByRef imageOverPath As String)
        imageId = ""
        imagePath = ""
        imageOverPath = ""
        If (itemSelected) Then
            imagePath = GetItemProperty("ImageSelect", itemNode)
            imageOverPath = imagePath
        Else
            imagePath = GetItemProperty("Image", itemNode)
            imageOverPath = GetItemProperty("ImageOver", itemNode)
        End If

        If imagePath = "" And imageOverPath = "" Then
            imageId = ""
        Else
            imageId = itemId & "_Image"
            If (imagePath <> "") Then
                imagePath = AddBasePathToItemPath(imagePath, _panelImagePath)
            End If
            If (imageOverPath <> "") Then
                imageOverPath = AddBasePathToItemPath(imageOverPath, _panelImagePath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Like the item image lookup, but for group headers with an Image and ImageOpen pair and no
    ''' selected case; there is no panel-level fallback, so both missing yields an empty id.
    ''' </summary>
    Private Sub GetGroupHeaderImageProperties(ByVal itemNode As XmlNode, ByVal itemId As String, ByRef imageId As String, ByRef imagePath As String, ByRef imageOpenPath As String)
        imageId = ""
        imagePath = ""
        imageOpenPath = ""
        imagePath = GetItemProperty("Image", itemNode)
        imageOpenPath = GetItemProperty("ImageOpen", itemNode)
        If imagePath = "" And imageOpenPath = "" Then
            imageId = ""
        Else
            imageId = itemId & "_Image"
            If (imagePath <> "") Then
                imagePath = AddBasePathToItemPath(imagePath, _panelImagePath)
            End If
            If (imageOpenPath <> "") Then
                imageOpenPath = AddBasePathToItemPath(imageOpenPath, _panelImagePath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves a header icon for itemType "LeftIcon" or "RightIcon"; any other value is treated as
    ''' right. Each path falls back from the item property to the panel header default, and the
    ''' width is looked up only when an icon exists, so it stays empty otherwise.
    ''' </summary>
    Private Sub GetGroupHeaderIconProperties(ByVal itemNode As XmlNode, ByVal itemId As String, ByVal itemType As String, ByRef iconId As String, ByRef iconPath As String, ByRef iconOpenPath As String, ByRef iconWidth As String)
        iconId = ""
        iconPath = ""
        iconOpenPath = ""
        iconWidth = ""

        iconPath = GetItemProperty(itemType, itemNode)
        If iconPath = "" Then
            If (itemType = "LeftIcon") Then
                iconPath = _panelGroupHeaderLeftIcon
            Else
                iconPath = _panelGroupHeaderRightIcon
            End If
        End If
        ' The open path is looked up as itemType plus "Open", for example "LeftIconOpen", and is
        ' independent of the closed path, so either may be empty while the other is set.
        iconOpenPath = GetItemProperty(itemType & "Open", itemNode)
        If iconOpenPath = "" Then
            If (itemType = "LeftIcon") Then
                iconOpenPath = _panelGroupHeaderLeftIconOpen
            Else
                iconOpenPath = _panelGroupHeaderRightIconOpen
            End If
        End If

        If iconPath = "" And iconOpenPath = "" Then
            iconId = ""
        Else
            If (itemType = "LeftIcon") Then
                ' Icon ids append "L" or "R" to the header id, for example "P1H2L".
                iconId = itemId & "L"
            Else
                iconId = itemId & "R"
            End If

            If (iconPath <> "") Then
                iconPath = AddBasePathToItemPath(iconPath, _panelImagePath)
            End If
            If (iconOpenPath <> "") Then
                iconOpenPath = AddBasePathToItemPath(iconOpenPath, _panelImagePath)
            End If

            iconWidth = GetItemProperty(itemType & "Width", itemNode)
            If iconWidth = "" Then
                If (itemType = "LeftIcon") Then
                    iconWidth = _panelGroupHeaderLeftIconWidth
                Else
                    iconWidth = _panelGroupHeaderRightIconWidth
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves subgroup header icons through three levels: for LeftIcon the closed path comes from
    ''' the item's "LeftIconClosed", then the group's "DefaultLeftIconClosed", then
    ''' _panelDefaultLeftIconClosed. The open path and the width follow the same chain, and the
    ''' width is resolved only when a path exists.
    ''' </summary>
    Private Sub GetSubgroupHeaderIconProperties(ByVal groupNode As XmlNode, ByVal itemNode As XmlNode, ByVal itemId As String, ByVal itemType As String, ByRef iconId As String, ByRef iconClosedPath As String, ByRef iconOpenPath As String, ByRef iconWidth As String)
        iconId = ""
        iconClosedPath = ""
        iconOpenPath = ""
        iconWidth = ""

        iconClosedPath = GetItemProperty(itemType & "Closed", itemNode)
        If iconClosedPath = "" Then
            iconClosedPath = GetGroupProperty("Default" & itemType & "Closed", groupNode)
            If (iconClosedPath = "") Then
                If itemType = "LeftIcon" Then
                    iconClosedPath = _panelDefaultLeftIconClosed
                Else
                    iconClosedPath = _panelDefaultRightIconClosed
                End If
            End If
        End If
        iconOpenPath = GetItemProperty(itemType & "Open", itemNode)
        If iconOpenPath = "" Then
            iconOpenPath = GetGroupProperty("Default" & itemType & "Open", groupNode)
            If (iconOpenPath = "") Then
                If itemType = "LeftIcon" Then
                    iconOpenPath = _panelDefaultLeftIconOpen
                Else
                    iconOpenPath = _panelDefaultRightIconOpen
                End If
            End If
        End If

        ' No id is assigned when both paths are empty, which is how the caller can tell no icon
        ' should be drawn.
        If iconClosedPath = "" And iconOpenPath = "" Then
            iconId = ""
        Else
            If (itemType = "LeftIcon") Then
                iconId = itemId & "L"
            Else
                iconId = itemId & "R"
            End If

            If (iconClosedPath <> "") Then
                iconClosedPath = AddBasePathToItemPath(iconClosedPath, _panelImagePath)
            End If
            If (iconOpenPath <> "") Then
                iconOpenPath = AddBasePathToItemPath(iconOpenPath, _panelImagePath)
            End If

            iconWidth = GetItemProperty(itemType & "Width", itemNode)
            If iconWidth = "" Then
                iconWidth = GetGroupProperty("Default" & itemType & "Width", groupNode)
                If iconWidth = "" Then
                    If (itemType = "LeftIcon") Then
                        iconWidth = _panelDefaultLeftIconWidth
                    Else
                        iconWidth = _panelDefaultRightIconWidth
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves item icons for four positions: LeftIcon, RightIcon, AboveIcon and BelowIcon. Each
    ''' value falls back from the item to the group's "Default" property to the panel default. A
    ''' selected item uses its Select icon for both states. An itemType outside the four leaves the
    ''' panel fallback unapplied and iconId empty even when a path was found.
    ''' </summary>
    Private Sub GetItemIconProperties(ByVal groupNode As XmlNode, ByVal itemNode As XmlNode, ByVal itemId As String, ByVal itemType As String, ByVal itemSelected As Boolean, ByRef iconId As String, ByRef iconPath As String, ByRef iconOverPath As String, ByVal sizeType As String, ByRef iconSize As String)
        iconId = ""
        iconPath = ""
        iconOverPath = ""
        iconSize = ""
        If (itemSelected) Then
            iconPath = GetItemProperty(itemType & "Select", itemNode)
            If iconPath = "" Then
                iconPath = GetGroupProperty("Default" & itemType & "Select", groupNode)
                If (iconPath = "") Then
                    If itemType = "LeftIcon" Then
                        iconPath = _panelDefaultLeftIconSelect
                    ElseIf (itemType = "RightIcon") Then
                        iconPath = _panelDefaultRightIconSelect
                    ElseIf (itemType = "AboveIcon") Then
                        iconPath = _panelDefaultAboveIconSelect
                    ElseIf (itemType = "BelowIcon") Then
                        iconPath = _panelDefaultBelowIconSelect
                    End If
                End If
            End If
            ' Selected items show no hover change, so the over path equals the select path.
            iconOverPath = iconPath
        Else
            iconPath = GetItemProperty(itemType, itemNode)
            If iconPath = "" Then
                iconPath = GetGroupProperty("Default" & itemType, groupNode)
                If (iconPath = "") Then
                    If itemType = "LeftIcon" Then
                        iconPath = _panelDefaultLeftIcon
                    ElseIf (itemType = "RightIcon") Then
                        iconPath = _panelDefaultRightIcon
                    ElseIf (itemType = "AboveIcon") Then
                        iconPath = _panelDefaultAboveIcon
                    ElseIf (itemType = "BelowIcon") Then
                        iconPath = _panelDefaultBelowIcon
                    End If
                End If
            End If
            iconOverPath = GetItemProperty(itemType & "Over", itemNode)
            If (iconOverPath = "") Then
                iconOverPath = GetGroupProperty("Default" & itemType & "Over", groupNode)
                If (iconOverPath = "") Then
                    If itemType = "LeftIcon" Then
                        iconOverPath = _panelDefaultLeftIconOver
                    ElseIf (itemType = "RightIcon") Then
                        iconOverPath = _panelDefaultRightIconOver
                    ElseIf (itemType = "AboveIcon") Then
                        iconOverPath = _panelDefaultAboveIconOver
                    ElseIf (itemType = "BelowIcon") Then
                        iconOverPath = _panelDefaultBelowIconOver
                    End If
                End If
            End If
        End If

        ' Ids append "L", "R", "A" or "B" to the item id; the id is set only when a path exists.
        If (iconPath = "") And (iconOverPath = "") Then
            iconId = ""
        Else
            If (itemType = "LeftIcon") Then
                iconId = itemId & "L"
            ElseIf (itemType = "RightIcon") Then
                iconId = itemId & "R"
            ElseIf (itemType = "AboveIcon") Then
                iconId = itemId & "A"
            ElseIf (itemType = "BelowIcon") Then
                iconId = itemId & "B"
            End If

            If (iconPath <> "") Then
                iconPath = AddBasePathToItemPath(iconPath, _panelImagePath)
            End If
            If (iconOverPath <> "") Then
                iconOverPath = AddBasePathToItemPath(iconOverPath, _panelImagePath)
            End If

            ' sizeType is appended to the property names, so ("AboveIcon", "Height") reads
            ' "AboveIconHeight" and then "DefaultAboveIconHeight". The panel fallback, however, is
            ' fixed per position: width for left and right, height for above and below.
            iconSize = GetItemProperty(itemType & sizeType, itemNode)
            If iconSize = "" Then
                iconSize = GetGroupProperty("Default" & itemType & sizeType, groupNode)
                If (iconSize = "") Then
                    If itemType = "LeftIcon" Then
                        iconSize = _panelDefaultLeftIconWidth
                    ElseIf (itemType = "RightIcon") Then
                        iconSize = _panelDefaultRightIconWidth
                    ElseIf (itemType = "AboveIcon") Then
                        iconSize = _panelDefaultAboveIconHeight
                    ElseIf (itemType = "BelowIcon") Then
                        iconSize = _panelDefaultBelowIconHeight
                    End If
                End If
            End If
        End If
    End Sub

    'Create the item then loop over the items in the group
    Private Sub CreateItems(ByVal output As System.Web.UI.HtmlTextWriter, ByRef groupNode As XmlNode, ByVal groupId As String)
        Dim itemNodes As XmlNodeList

        itemNodes = groupNode.ChildNodes
        Dim itemNodeCount As Integer = itemNodes.Count
        Dim i As Integer
        Dim itemNode As XmlNode
        Dim itemId As String

        For i = 0 To itemNodeCount - 1
            itemNode = itemNodes(i)
            ' Item ids extend the parent id by position among all children, hidden included; for
            ' example, the first child of item "P1H2I3" is "P1H2I3I1".
            itemId = groupId & "I" & CType(i + 1, String)
            Dim visible As String = GetItemProperty("Visible", itemNode)
            If visible <> "False" And ItemAllowed(itemNode) Then
                CreateItemTarget(itemNode, itemId)

                ' An item with child nodes is a subgroup: its header is drawn first, and
                ' CreateSubgroupHeaderItem sets subgroupExpand through ByRef to say whether the
                ' child container starts open.
                If (itemNode.HasChildNodes) Then
                    Dim subgroupExpand As Boolean = False
                    CreateSubgroupHeaderItem(output, groupNode, itemNode, itemId, subgroupExpand)

                    Dim itemEnabled As String
                    itemEnabled = GetItemProperty("Enabled", itemNode)
                    ' A disabled subgroup keeps its header but gets no child container, so none of
                    ' its descendants are rendered.
                    If itemEnabled <> "False" Then
                        Dim style As String = "style='position:relative;"
                        Dim indentLeft As String

                        indentLeft = GetItemProperty("SubgroupIndentLeft", itemNode)
                        If indentLeft = "" Then
                            indentLeft = _panelSubgroupIndentLeft
                        End If

                        ' The indent comes from the item's SubgroupIndentLeft or the panel
                        ' default; display:none or block reflects the expand flag returned by the
                        ' header call.
                        style = "style='position:relative;padding-left:" & indentLeft & ";"
                        If (Not subgroupExpand) Then
                            style = style & "display:none;"
                        Else
                            style = style & "display:block;"
                        End If
                        style = style & "'"

                        'Recursively call this function to handle child items
                        outStr.Append("<DIV id=" & itemId & "S " & style & ">" & Environment.NewLine)
                        CreateItems(output, itemNode.FirstChild, itemId)
                        outStr.Append("</DIV>" & Environment.NewLine)
                    End If
                Else
                    ' Items without children are leaves and are rendered by CreateGroupItem with
                    ' the same container node.
                    CreateGroupItem(output, groupNode, itemNode, itemId)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends an empty anchor with id "&lt;itemId&gt;_a" carrying the item's URL and target. The
    ''' item Target wins over the panel target frame, and nothing is emitted unless both a target
    ''' and a URL exist. The URL is prefixed with the panel base URL first.
    ''' </summary>
    Private Sub CreateItemTarget(ByVal itemNode As XmlNode, ByVal itemId As String)
        Dim itemTarget As String = GetItemProperty("Target", itemNode)
        If itemTarget = "" And _panelTargetFrame <> "" Then
            itemTarget = _panelTargetFrame
        End If
        If itemTarget <> "" Then
            Dim itemURL As String = GetItemProperty("URL", itemNode)
            If itemURL <> "" Then
                itemURL = AddBasePathToItemPath(itemURL, _panelBaseURL)
                outStr.Append("<a id=" & itemId & "_a href='" & itemURL & "' target='" & itemTarget & "'></a>" & Environment.NewLine)
            End If
        End If
    End Sub

#End Region

End Class

#End Region
