' Renders each panel item as a small HTML table appended to the shared outStr buffer. Group
' headers and ordinary items take separate paths, and both end in CreateItemCells, which writes
' the three-cell row of left icon, content and right icon. Settings resolve through a cascade: the
' item's own value, then its group's default, then a panel-wide field, with an empty string or the
' literal "Default" triggering the fallback depending on the setting. Enabled items also append a
' client-side registration call to _insertItemStr, which reads _curGroupHeaderId and
' _curPageItemId. Server-control items flush outStr to the HtmlTextWriter before the child control
' renders, so markup order is kept.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class UltimatePanel
    Inherits System.Web.UI.WebControls.WebControl
    Implements IPostBackEventHandler

#Region "GetXXX Procedure"
    Private Function AddBasePathToItemPath(ByVal itemPath As String, ByVal basePath As String) As String
        If itemPath <> "" Then
            Dim firstPartOfPath As String
            ' Math.Min keeps Substring in range for paths shorter than seven characters; "a.gif"
            ' simply yields "a.gif".
            firstPartOfPath = itemPath.Substring(0, Math.Min(7, itemPath.Length)).ToLower
            If (firstPartOfPath = "file://") Or (firstPartOfPath = "http://") Or (firstPartOfPath = "https:/") Or firstPartOfPath.StartsWith("/") Or (itemPath.IndexOf("\") > -1) Then
                'Absolute path
            Else
                ' Every "~" in the path is replaced, not only a leading one, by ApplicationPath
                ' without its trailing slash. With ApplicationPath "/shop", "~/img/a.gif" becomes
                ' "/shop/img/a.gif"; with "/", it becomes "/img/a.gif".
                If (firstPartOfPath.StartsWith("~")) Then
                    'Tilde
                    itemPath = itemPath.Replace("~", Page.Request.ApplicationPath.TrimEnd("/"c))
                Else
                    'relative path
                    If (Not basePath = "") Then
                        ' The base is prefixed with no separator, so "images/" + "a.gif" gives
                        ' "images/a.gif" while "images" + "a.gif" gives "imagesa.gif". With an
                        ' empty base the relative path is returned as it is.
                        itemPath = basePath + itemPath
                    End If
                End If
            End If
        End If
        Return itemPath
    End Function
    ''' <summary>
    ''' Returns the style attribute with a leading space so callers can concatenate it straight
    ''' after a tag name. Width "120px" and height "" give " style='width:120px;'". Two empty values
    ''' give "", so no attribute is emitted.
    ''' </summary>
    Private Function CreateStyle(ByVal width As String, ByVal height As String) As String
        Dim out As String = ""
        If (width <> "") Then
            out = out & "width:" & width & ";"
        End If
        If (height <> "") Then
            out = out & "height:" & height & ";"
        End If
        If out <> "" Then
            out = " style='" & out & "'"
        End If

        Return out

    End Function
    ''' <summary>
    ''' Writes a group header as a one-row table into outStr. Width and height fall back straight to
    ''' the panel's header fields, with no group level in between.
    ''' </summary>
    Private Sub CreateGroupHeaderItem( _
        ByVal output As HtmlTextWriter, _
        ByVal groupNode As System.Xml.XmlNode, _
        ByVal itemNode As System.Xml.XmlNode, _
        ByVal itemId As String, _
        ByVal itemCssClass As String, _
        ByVal imageId As String, _
        ByVal imagePath As String, _
        ByVal imageOpenPath As String, _
        ByVal leftIconId As String, _
        ByVal leftIconPath As String, _
        ByVal leftIconOpenPath As String, _
        ByVal leftIconWidth As String, _
        ByVal rightIconId As String, _
        ByVal rightIconPath As String, _
        ByVal rightIconOpenPath As String, _
        ByVal rightIconWidth As String _
        )

        Dim headerWidth As String
        Dim headerHeight As String
        Dim itemToolTip As String
        Dim itemType As String
        Dim itemAlign_TABLE As String
        Dim itemAlign_TR As String
        Dim itemNowrap As String

        ' Server-control items are rendered only by CreateGroupItem, so a header of that type
        ' emits nothing here.
        itemType = Me.GetItemProperty("Type", itemNode)

        If (itemType = "ServerControl") Then
            Exit Sub
        End If

        headerWidth = Me.GetItemProperty("ItemWidth", itemNode)
        If (headerWidth = "") Then
            headerWidth = _panelGroupHeaderWidth
        End If

        headerHeight = Me.GetItemProperty("ItemHeight", itemNode)
        If (headerHeight = "") Then
            headerHeight = _panelGroupHeaderHeight
        End If

        itemToolTip = Me.GetItemProperty("ItemToolTip", itemNode)
        If (itemToolTip <> "") Then
            itemToolTip = " title='" & itemToolTip & "'"
        End If

        ' Nothing is passed for the hover output, so an "ItemOver" of "Row" has no effect on
        ' headers and their table never gets width=100%.
        Me.GetItemAlignAndOver(groupNode, itemNode, itemNowrap, itemAlign_TABLE, itemAlign_TR, Nothing)

        Me.outStr.Append("<TABLE " & itemAlign_TABLE & "border=0 cellpadding=0 cellspacing=0>" & System.Environment.NewLine)
        ' The row id is itemId plus "_TR", which gives client script a handle on the header row.
        ' The CSS class and tooltip sit on the row, not the table.
        Me.outStr.Append("<TR " & itemAlign_TR & "id=" & itemId & "_TR class=" & itemCssClass & itemToolTip & ">" & System.Environment.NewLine)
        ' Open paths go into CreateItemCells' normal slots and closed paths into its over slots. A
        ' header therefore shows its open image or icon when one is set, and otherwise emits the
        ' closed one hidden. _panelGroupDrag decides whether the right cell gets the toggle
        ' handler, and both click strings are empty.
        Me.CreateItemCells(itemNode, itemId, itemType, headerWidth, headerHeight, itemNowrap, imageId, imageOpenPath, imagePath, leftIconId, leftIconOpenPath, leftIconPath, leftIconWidth, rightIconId, rightIconOpenPath, rightIconPath, rightIconWidth, _panelGroupDrag, "", "")
        Me.outStr.Append("</TR>" & System.Environment.NewLine)
        Me.outStr.Append("</TABLE>" & System.Environment.NewLine)

    End Sub
    ''' <summary>
    ''' Builds the onclick attribute from up to three parts in a fixed order: the item's ClientCall,
    ''' a postback for PostBackValue, then navigation to URL. Each part ends with a semicolon. If
    ''' all three are empty the result is "" and no attribute is written.
    ''' </summary>
    Private Function GetItemOnClick(ByVal itemNode As System.Xml.XmlNode, ByVal itemId As String) As String
        Dim out As String

        ' out starts as Nothing; VB's & operator treats Nothing as an empty string, so the first
        ' part appends cleanly.
        Dim clientCall As String = GetItemProperty("ClientCall", itemNode)
        If (clientCall <> "") Then
            out = out & clientCall & ";"
        End If

        Dim postBackValue As String = Me.GetItemProperty("PostBackValue", itemNode)
        If (postBackValue <> "") Then
            ' The postback targets this control, so a click raises its IPostBackEventHandler
            ' implementation with postBackValue as the event argument.
            out = out & Page.GetPostBackEventReference(Me, postBackValue) & ";"
        End If

        Dim itemPath As String = Me.GetItemProperty("URL", itemNode)
        Dim target As String

        If (itemPath <> "") Then
            target = Me.GetItemProperty("Target", itemNode)
            ' When the item or the panel names a target, navigation goes through the element whose
            ' id is itemId plus "_a", using that element's href and target. That element has to be
            ' present in the page for the click to work.
            If (target <> "") Or (_panelTargetFrame <> "") Then
                ' For BrowserNS, window.open is called with that element's href and target.
                ' Otherwise the element is referenced by its id as a global name and clicked.
                If (BrowserNS) Then
                    out = out & "window.open(document.getElementById('" & itemId & "_a').href, document.getElementById('" & itemId & "_a').target);"
                Else
                    out = out & itemId & "_a.click();"
                End If
            Else
                ' With no target, the URL is resolved against _panelBaseURL and the current
                ' document navigates to it. The value sits inside single quotes.
                itemPath = Me.AddBasePathToItemPath(itemPath, _panelBaseURL)
                out = out & "document.location.href='" + itemPath + "';"
            End If
        End If
        If out <> "" Then
            ' The whole script is wrapped in double quotes, which is why every piece above quotes
            ' its own strings with single quotes.
            out = " onclick=" & """" & out & """"
        End If
        Return out
    End Function
    ''' <summary>
    ''' Emits the three TD cells of one item row; callers write the surrounding TR. Each icon or
    ''' image uses its normal path when that path is set. When it is empty, the over path is written
    ''' hidden, so the element and its id still exist for client-side swapping. An empty id leaves
    ''' that cell empty.
    ''' </summary>
    Private Sub CreateItemCells( _
        ByVal itemNode As System.Xml.XmlNode, _
        ByVal itemId As String, _
        ByVal itemType As String, _
        ByVal itemWidth As String, _
        ByVal itemHeight As String, _
        ByVal itemNowrap As String, _
        ByVal imageId As String, _
        ByVal imagePath As String, _
        ByVal imageOverPath As String, _
        ByVal leftIconId As String, _
        ByVal leftIconPath As String, _
        ByVal leftIconOverPath As String, _
        ByVal leftIconWidth As String, _
        ByVal rightIconId As String, _
        ByVal rightIconPath As String, _
        ByVal rightIconOverPath As String, _
        ByVal rightIconWidth As String, _
        ByVal draggable As String, ByVal leftIconOnClickStr As String, ByVal itemOnClickStr As String)

        Dim caption As String
        Dim imageWidth As String
        Dim imageHeight As String
        Dim imageToolTip As String
        Dim imageProperties As String
        Dim openFolderOnMouseDown As String
        Dim displayMode As String
        Dim style As String = Me.CreateStyle(leftIconWidth, "")
        Me.outStr.Append("<TD" & style & leftIconOnClickStr & ">" & System.Environment.NewLine)

        If (leftIconId <> "") Then
            If (leftIconPath <> "") Then
                Me.outStr.Append("<IMG id=" & leftIconId & " src='" & leftIconPath & "'>")
            Else
                Me.outStr.Append("<IMG id=" & leftIconId & " src='" & leftIconOverPath & "' style='visibility:hidden;'>")
            End If
        End If

        Me.outStr.Append("</TD>" & System.Environment.NewLine)

        style = Me.CreateStyle(itemWidth, itemHeight)
        ' When an item applies its attributes to the caption only, itemOnClickStr carries the
        ' class, id, mouse handlers and onclick, and they all land on this cell.
        Me.outStr.Append("<TD " & itemNowrap & style & itemOnClickStr & ">")

        ' Any type other than "Text" takes the image branch. The caption is appended as raw
        ' markup.
        If (itemType = "Text") Then
            caption = Me.GetItemProperty("Caption", itemNode)

            If (caption <> "") Then
                Me.outStr.Append(caption)
            End If

        Else 'Image
            ' Each optional attribute ends with a space so the attributes chain. Width 16 and
            ' tooltip "Home" give "width=16 title='Home' ".
            imageProperties = ""
            imageWidth = GetItemProperty("ImageWidth", itemNode)
            imageHeight = GetItemProperty("ImageHeight", itemNode)
            imageToolTip = GetItemProperty("ImageToolTip", itemNode)
            If (imageWidth <> "") Then
                imageProperties = imageProperties & "width=" + imageWidth + " "
            End If

            If (imageHeight <> "") Then
                imageProperties = imageProperties & "height=" + imageHeight + " "
            End If

            If (imageToolTip <> "") Then
                imageProperties = imageProperties & "title='" + imageToolTip + "' "
            End If

            If (imageId <> "") Then

                If (imagePath <> "") Then
                    Me.outStr.Append("<IMG id=" & imageId & " src='" & imagePath & "' border=0 " & imageProperties & ">")
                Else
                    Me.outStr.Append("<IMG id=" & imageId & " src='" & imageOverPath & "' border=0 " & imageProperties & " style='visibility:hidden;'>")
                End If
            End If

        End If
        Me.outStr.Append("</TD>" & System.Environment.NewLine)
        ' The right cell becomes a toggle only when draggable is "true". itemNode.FirstChild is
        ' read as the group node, and the handler is added only for Display "InitiallyOpen" or
        ' "InitiallyClosed".
        If (draggable = "true") Then
            displayMode = Me.GetGroupProperty("Display", itemNode.FirstChild)
            If (displayMode = "InitiallyOpen") Or (displayMode = "InitiallyClosed") Then
                ' onmousedown cancels event bubbling through window.event. onclick then calls
                ' rxCjP936 with the control ID and itemId. The cursor is set twice, first to
                ' "pointer" and then to "hand".
                openFolderOnMouseDown = " style='cursor:pointer;cursor:hand;' onmousedown=""window.event.cancelBubble = true;"" onclick=""rxCjP936('" & Me.ID & "','" & itemId & "');"""
            End If
        End If
        style = Me.CreateStyle(rightIconWidth, "")
        ' openFolderOnMouseDown stays Nothing when no toggle applies, and & appends it as empty.
        Me.outStr.Append("<TD" & style & openFolderOnMouseDown & ">" & System.Environment.NewLine)
        If (rightIconId <> "") Then
            If (rightIconPath <> "") Then
                Me.outStr.Append("<IMG id=" & rightIconId & " src='" & rightIconPath & "'>")
            Else
                Me.outStr.Append("<IMG id=" & rightIconId & " src='" & rightIconOverPath & "' style='visibility:hidden;'>")
            End If
        End If
        Me.outStr.Append("</TD>" & System.Environment.NewLine)
    End Sub
    ''' <summary>
    ''' Resolves nowrap, alignment and hover width through the item, then the group, then the panel.
    ''' It falls back only when the value is the literal "Default". Results come back ByRef as
    ''' attribute fragments that end in a space.
    ''' </summary>
    Private Sub GetItemAlignAndOver( _
    ByVal groupNode As System.Xml.XmlNode, _
    ByVal itemNode As System.Xml.XmlNode, _
    ByRef itemNowrap As String, _
    ByRef itemAlign_TABLE As String, _
    ByRef itemAlign_TR As String, _
    ByRef itemOver_TABLE As String)

        Dim itemAlign As String
        Dim itemOver As String
        itemNowrap = GetItemProperty("ItemNowrap", itemNode)
        If (itemNowrap = "Default") Then
            itemNowrap = GetGroupProperty("DefaultItemNowrap", groupNode)
        End If
        If (itemNowrap = "Default") Then
            itemNowrap = _panelDefaultItemNowrap
        End If
        ' Any value except "False", including "" or "True", yields "nowrap". For example, item
        ' "Default", group "Default" and panel "False" end as "".
        If (itemNowrap = "False") Then
            itemNowrap = ""
        Else
            itemNowrap = "nowrap"
        End If

        itemAlign = GetItemProperty("ItemAlign", itemNode)
        If (itemAlign = "Default") Then
            itemAlign = GetGroupProperty("DefaultItemAlign", groupNode)
        End If
        If (itemAlign = "Default") Then
            itemAlign = _panelDefaultItemAlign
        End If

        ' "Center" aligns both the table and the row, while "Left" or "Right" align only the row.
        ' Any other value leaves both outputs as passed in; for callers' fresh locals that is
        ' Nothing, which adds nothing.
        If (itemAlign = "Center") Then
            itemAlign_TABLE = "align=center "
            itemAlign_TR = "align=center "
        Else
            If (itemAlign = "Left") Or (itemAlign = "Right") Then
                itemAlign_TR = "align=" & itemAlign & " "
            End If
        End If
        itemOver = Me.GetItemProperty("ItemOver", itemNode)
        If (itemOver = "Default") Then
            itemOver = GetGroupProperty("DefaultItemOver", groupNode)
        End If
        If (itemOver = "Default") Then
            itemOver = _panelDefaultItemOver
        End If

        ' "Row" stretches the table to full width so hover covers the whole row. Other values
        ' leave this output untouched.
        If (itemOver = "Row") Then
            itemOver_TABLE = "width=100% "
        End If
    End Sub

    ''' <summary>
    ''' Uses the same "Default" cascade as GetItemAlignAndOver. Only the exact, case-sensitive
    ''' "True" returns True; an empty or any other value yields False.
    ''' </summary>
    Private Function GetItemApplyCaptionOnly(ByVal groupNode As System.Xml.XmlNode, ByVal itemNode As System.Xml.XmlNode) As Boolean
        Dim applyCaptionOnly As String = Me.GetItemProperty("ItemApplyCaptionOnly", itemNode)
        If (applyCaptionOnly = "Default") Then
            applyCaptionOnly = Me.GetGroupProperty("DefaultItemApplyCaptionOnly", groupNode)
        End If
        If (applyCaptionOnly = "Default") Then
            applyCaptionOnly = _panelDefaultItemApplyCaptionOnly
        End If
        If (applyCaptionOnly = "True") Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Renders every child control whose ID equals the item's ServerControlID. outStr is flushed to
    ''' output first so buffered markup precedes the control, then cleared so it is not written
    ''' twice. If nothing matches, nothing is written and outStr keeps its content. VB's string =
    ''' treats Nothing as "", so an empty ServerControlID matches children that have no ID.
    ''' </summary>
    Private Sub CreateServerControl(ByVal output As HtmlTextWriter, ByVal itemNode As System.Xml.XmlNode)
        Dim serverControlID As String = Me.GetItemProperty("ServerControlID", itemNode)
        Dim i As Integer
        Dim controlCount As Integer = Me.Controls.Count
        For i = 0 To controlCount - 1
            If (Me.Controls(i).ID = serverControlID) Then
                output.Write(outStr.ToString)
                Me.Controls(i).RenderControl(output)
                outStr.Length = 0
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Renders one group item: it resolves classes, sizes, icons and handlers, then writes the
    ''' optional above-icon row, the item row and the optional below-icon row into one table.
    ''' </summary>
    Private Sub CreateGroupItem( _
    ByVal output As HtmlTextWriter, _
    ByVal groupNode As System.Xml.XmlNode, _
    ByVal itemNode As System.Xml.XmlNode, _
    ByVal itemId As String _
    )

        Dim imageId As String
        Dim imagePath As String
        Dim imageOverPath As String
        Dim itemWidth As String
        Dim itemHeight As String
        Dim itemType As String
        Dim itemEnabled As String
        Dim itemSelect As Boolean
        Dim itemCssClass As String
        Dim itemAttributes As String
        Dim itemAlign_TABLE As String
        Dim itemAlign_TR As String
        Dim itemOver_TABLE As String
        Dim itemNowrap As String
        Dim itemOverCssClass As String = ""
        Dim onMouseOver As String
        Dim onMouseOut As String
        Dim itemToolTip As String
        Dim style As String
        Dim leftIconWidth As String
        Dim leftIconPath As String
        Dim leftIconOverPath As String
        Dim leftIconId As String
        Dim rightIconWidth As String
        Dim rightIconPath As String
        Dim rightIconOverPath As String
        Dim rightIconId As String
        Dim onmouseoverVal As String
        Dim onmouseoutVal As String
        Dim itemStatus As String
        Dim itemHotKey As String
        Dim itemOnClickStr As String
        Dim topIconId As String
        Dim topIconHeight As String
        Dim topIconPath As String
        Dim topIconOverPath As String
        Dim bottomIconId As String
        Dim bottomIconHeight As String
        Dim bottomIconPath As String
        Dim bottomIconOverPath As String

        itemType = Me.GetItemProperty("Type", itemNode)

        If (itemType = "ServerControl") Then
            Me.CreateServerControl(output, itemNode)
        Else

            itemEnabled = Me.GetItemProperty("Enabled", itemNode)
            If (itemEnabled <> "False") Then
                ' Highlighting applies only when _panelHighlightPath is exactly "true". The item
                ' counts as selected when its ID property equals _curPageItemId.
                If (_panelHighlightPath = "true") Then
                    Dim currentItemId As String = GetItemProperty("ID", itemNode)
                    If (currentItemId = _curPageItemId) Then
                        itemSelect = True
                    End If

                End If
                ' Unlike alignment, the class cascade falls back on an empty string rather than
                ' "Default". A selected item gets the select class, and itemOverCssClass stays "",
                ' so it has no hover class.
                If (itemSelect = True) Then
                    itemCssClass = Me.GetItemProperty("ItemSelectCssClass", itemNode)
                    If (itemCssClass = "") Then
                        itemCssClass = Me.GetGroupProperty("DefaultItemSelectCssClass", groupNode)
                    End If
                    If (itemCssClass = "") Then
                        itemCssClass = _panelDefaultItemSelectCssClass
                    End If
                Else
                    itemCssClass = Me.GetItemProperty("ItemCssClass", itemNode)
                    If (itemCssClass = "") Then
                        itemCssClass = Me.GetGroupProperty("DefaultItemCssClass", groupNode)
                    End If
                    If (itemCssClass = "") Then
                        itemCssClass = _panelDefaultItemCssClass
                    End If

                    itemOverCssClass = Me.GetItemProperty("ItemOverCssClass", itemNode)
                    If (itemOverCssClass = "") Then
                        itemOverCssClass = Me.GetGroupProperty("DefaultItemOverCssClass", groupNode)
                    End If
                    If (itemOverCssClass = "") Then
                        itemOverCssClass = _panelDefaultItemOverCssClass
                    End If
                End If
            Else
                ' Disabled items skip the item level and take the group's DisabledItemCssClass or
                ' the panel default.
                itemCssClass = Me.GetGroupProperty("DisabledItemCssClass", groupNode)
                If (itemCssClass = "") Then
                    itemCssClass = _panelDefaultDisabledItemCssClass
                End If
            End If

            ' Any other type leaves imageId empty, so a type that is neither "Text" nor "Image"
            ' renders an empty content cell.
            If (itemType = "Image") Then
                Me.GetItemImageProperties(itemNode, itemId, itemSelect, imageId, imagePath, imageOverPath)
            Else
                imageId = ""
            End If

            itemWidth = Me.GetItemProperty("ItemWidth", itemNode)
            If (itemWidth = "") Then
                itemWidth = Me.GetGroupProperty("DefaultItemWidth", groupNode)
            End If
            If (itemWidth = "") Then
                itemWidth = _panelDefaultItemWidth
            End If

            itemHeight = Me.GetItemProperty("ItemHeight", itemNode)
            If (itemHeight = "") Then
                itemHeight = Me.GetGroupProperty("DefaultItemHeight", groupNode)
            End If
            If (itemHeight = "") Then
                itemHeight = _panelDefaultItemHeight
            End If

            ' Left and right icons read a width, and above and below icons read a height. The
            ' dimension name passed in selects which property is read.
            Me.GetItemIconProperties(groupNode, itemNode, itemId, "LeftIcon", itemSelect, leftIconId, leftIconPath, leftIconOverPath, "Width", leftIconWidth)
            Me.GetItemIconProperties(groupNode, itemNode, itemId, "RightIcon", itemSelect, rightIconId, rightIconPath, rightIconOverPath, "Width", rightIconWidth)
            Me.GetItemIconProperties(groupNode, itemNode, itemId, "AboveIcon", itemSelect, topIconId, topIconPath, topIconOverPath, "Height", topIconHeight)
            Me.GetItemIconProperties(groupNode, itemNode, itemId, "BelowIcon", itemSelect, bottomIconId, bottomIconPath, bottomIconOverPath, "Height", bottomIconHeight)

            ' For BrowserNS the handlers add "return true". The status text is cleared on mouse
            ' out.
            itemStatus = Me.GetItemProperty("ItemStatus", itemNode)
            If (itemStatus <> "") Then
                If (BrowserNS) Then
                    onmouseoverVal = "window.status='" & itemStatus & "';return true;"
                    onmouseoutVal = "window.status='';return true;"
                Else
                    onmouseoverVal = "window.status='" & itemStatus & "';"
                    onmouseoutVal = "window.status='';"
                End If
            End If

            If (itemEnabled <> "False") Then
                ' With _panelDisableSelectedItem set to "true", the selected item gets no onclick,
                ' so clicking the current page's item does nothing.
                If (itemSelect And _panelDisableSelectedItem = "true") Then
                    itemOnClickStr = ""
                Else
                    itemOnClickStr = GetItemOnClick(itemNode, itemId)
                End If
                itemHotKey = Me.GetItemProperty("HotKey", itemNode)
                ' Registers the item for client script. h7cfp8v5 receives 25 single-quoted
                ' arguments in positional order: header id, item id, both classes, left and right
                ' icon ids and paths, five empty strings, hot key, then the image, above-icon and
                ' below-icon ids and paths.
                Me._insertItemStr.Append( _
                    "h7cfp8v5('" & _
                    _curGroupHeaderId & "','" & _
                    itemId & "','" & _
                    itemCssClass & "','" & itemOverCssClass & "','" & leftIconId & "','" & leftIconPath & "','" & leftIconOverPath & "','" & rightIconId & "','" & rightIconPath & "','" & rightIconOverPath & _
                    "','','','','','','" & itemHotKey & "','" & imageId & "','" & imagePath & "','" & imageOverPath & "','" & topIconId & "','" & topIconPath & "','" & topIconOverPath & "','" & bottomIconId & "','" & bottomIconPath & "','" & bottomIconOverPath & "');")

                ' The hover handlers call u36r2G4X and a5vxi5n2 with the item id, followed by any
                ' status script.
                onMouseOver = " onmouseover=""u36r2G4X('" & itemId & "');" & onmouseoverVal & """"
                onMouseOut = " onmouseout=""a5vxi5n2('" & itemId & "');" & onmouseoutVal & """"

                itemAttributes = " id=" & itemId & onMouseOver & onMouseOut & itemOnClickStr

            End If

            ' Disabled items reach this line with itemAttributes still Nothing, so they get only a
            ' class, with no id, handlers or onclick.
            itemAttributes = " class=" & itemCssClass & itemAttributes

            Me.GetItemAlignAndOver(groupNode, itemNode, itemNowrap, itemAlign_TABLE, itemAlign_TR, itemOver_TABLE)

            ' When captions only are styled, the table stays bare and the attributes reach the
            ' content cell through CreateItemCells' itemOnClickStr. Otherwise the attributes go on
            ' the table and are cleared, so the content cell does not repeat the id and handlers.
            If GetItemApplyCaptionOnly(groupNode, itemNode) = True Then
                Me.outStr.Append("<TABLE " & itemAlign_TABLE & itemOver_TABLE & "border=0 cellpadding=0 cellspacing=0>" & System.Environment.NewLine)
            Else
                Me.outStr.Append("<TABLE " & itemAlign_TABLE & itemOver_TABLE & "border=0 cellpadding=0 cellspacing=0" & itemAttributes & ">" & System.Environment.NewLine)
                itemAttributes = ""
            End If

            ' colspan=3 spans the three cells of the item row, and valign=bottom keeps the above
            ' icon against that row. The below-icon row mirrors this with valign=top.
            If (topIconId <> "") Then
                Me.outStr.Append("<TR align=center valign=bottom>" & System.Environment.NewLine)
                style = Me.CreateStyle("", topIconHeight)
                Me.outStr.Append("<TD colspan=3" & style & ">" & System.Environment.NewLine)

                If (topIconPath <> "") Then
                    Me.outStr.Append("<IMG id=" & topIconId & " src='" & topIconPath & "'>")
                Else
                    Me.outStr.Append("<IMG id=" & topIconId & " src='" & topIconOverPath & "' style='visibility:hidden;'>")
                End If
                Me.outStr.Append("</TD>" & System.Environment.NewLine)
                Me.outStr.Append("</TR>" & System.Environment.NewLine)
            End If

            itemToolTip = Me.GetItemProperty("ItemToolTip", itemNode)
            If (itemToolTip <> "") Then
                itemToolTip = " title='" & itemToolTip & "'"
            End If

            Me.outStr.Append("<TR " & itemAlign_TR & itemToolTip & ">" & System.Environment.NewLine)

            ' draggable is "", so item rows never get the right-icon toggle. The normal image path
            ' fills the imagePath slot, so it shows unless empty.
            CreateItemCells( _
            itemNode, itemId, itemType, _
            itemWidth, itemHeight, itemNowrap, imageId, imagePath, imageOverPath, _
            leftIconId, leftIconPath, leftIconOverPath, leftIconWidth, rightIconId, rightIconPath, rightIconOverPath, rightIconWidth, "", "", itemAttributes)
            Me.outStr.Append("</TR>" & System.Environment.NewLine)

            If (bottomIconId <> "") Then
                Me.outStr.Append("<TR align=center valign=top>" & System.Environment.NewLine)
                style = Me.CreateStyle("", bottomIconHeight)
                Me.outStr.Append("<TD colspan=3" & style & ">" & System.Environment.NewLine)
                If (bottomIconPath <> "") Then
                    Me.outStr.Append("<IMG id=" & bottomIconId & " src='" & bottomIconPath & "'>")
                Else
                    Me.outStr.Append("<IMG id=" & bottomIconId & " src='" & bottomIconOverPath & "' style='visibility:hidden;'>")
                End If
                Me.outStr.Append("</TD>" & System.Environment.NewLine)
                Me.outStr.Append("</TR>" & System.Environment.NewLine)
            End If

            Me.outStr.Append("</TABLE>" & System.Environment.NewLine)
        End If
    End Sub
#End Region
End Class
