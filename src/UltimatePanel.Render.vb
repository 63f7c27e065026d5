' Renders the panel as HTML and client script into the shared outStr buffer, which is written to
' the page once at the end of Render. At design time, when there is no HTTP context, only a
' placeholder box is produced. At run time Render checks the browser, loads the panel XML from
' PanelSourceXml or from PanelSource, and reads settings from its root. It then checks that the
' script and css files exist, and builds markup and script through helpers in other parts of the
' class. Any failure along the way sets ErrorOut, which swaps the panel output for a red message.
' CleanupOutput trims the finished buffer before it is written.
#Region ".NET"

Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.Design
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic
Imports Bellevia.WebControls.UltimatePanelHelper
Imports System.ComponentModel.Design
Imports System.Web.UI.Design.WebControls
Imports System.Text

#End Region

#Region "UltimatePanel Class"

Partial Public Class UltimatePanel
    Inherits WebControl

#Region " Private Properties "

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Every designer property here is typed String and kept in ViewState under its own name, so
    ''' values survive postbacks. When unset, CStr gives Nothing, and VB string comparison treats
    ''' that as "", so "not set" and "empty" count as the same. Boolean-like settings are strings
    ''' such as "true", not Booleans.
    ''' </summary>
    <Browsable(True), Category("Panel Functionality"), DescriptionAttribute("Boolean to automatically fill the frame that Bellevia UltimatePanel is in")> _
    Public Property AutoFillFrame() As String
        Get
            Return CStr(ViewState("AutoFillFrame"))
        End Get
        Set(ByVal Value As String)
            ViewState("AutoFillFrame") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Functionality"), DescriptionAttribute("Boolean to make Bellevia UltimatePanel groups slip while opening and closing")> _
    Public Property GroupSlip() As String
        Get
            Return CStr(ViewState("GroupSlip"))
        End Get
        Set(ByVal Value As String)
            ViewState("GroupSlip") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Functionality"), DescriptionAttribute("Frequency in milliseconds to slip groups in Bellevia UltimatePanel by GroupSlipIncrement")> _
    Public Property GroupSlipTimeout() As String
        Get
            Return CStr(ViewState("GroupSlipTimeout"))
        End Get
        Set(ByVal Value As String)
            ViewState("GroupSlipTimeout") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Functionality"), DescriptionAttribute("Distance in pixels to slip groups in Bellevia UltimatePanel at every GroupSlipTimeout")> _
    Public Property GroupSlipIncrement() As String
        Get
            Return CStr(ViewState("GroupSlipIncrement"))
        End Get
        Set(ByVal Value As String)
            ViewState("GroupSlipIncrement") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Functionality"), DescriptionAttribute("Boolean to make Bellevia UltimatePanel show/hide with the use of an additional item")> _
    Public Property ShowHide() As String
        Get
            Return CStr(ViewState("ShowHide"))
        End Get
        Set(ByVal Value As String)
            ViewState("ShowHide") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Functionality"), DescriptionAttribute("Boolean to make Bellevia UltimatePanel show/hide when the additional item is clicked")> _
    Public Property ShowHideOnClick() As String
        Get
            Return CStr(ViewState("ShowHideOnClick"))
        End Get
        Set(ByVal Value As String)
            ViewState("ShowHideOnClick") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Functionality"), DescriptionAttribute("Left or right side of the browser window to show/hide Bellevia UltimatePanel")> _
    Public Property ShowHidePosition() As String
        Get
            Return CStr(ViewState("ShowHidePosition"))
        End Get
        Set(ByVal Value As String)
            ViewState("ShowHidePosition") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Functionality"), DescriptionAttribute("Duration in milliseconds before showing Bellevia UltimatePanel")> _
    Public Property ShowTimeout() As String
        Get
            Return CStr(ViewState("ShowTimeout"))
        End Get
        Set(ByVal Value As String)
            ViewState("ShowTimeout") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Functionality"), DescriptionAttribute("Duration in milliseconds before hiding Bellevia UltimatePanel")> _
    Public Property HideTimeout() As String
        Get
            Return CStr(ViewState("HideTimeout"))
        End Get
        Set(ByVal Value As String)
            ViewState("HideTimeout") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Functionality"), DescriptionAttribute("Boolean to make Bellevia UltimatePanel slip while showing and hiding")> _
    Public Property PanelSlip() As String
        Get
            Return CStr(ViewState("PanelSlip"))
        End Get
        Set(ByVal Value As String)
            ViewState("PanelSlip") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Functionality"), DescriptionAttribute("Frequency in milliseconds to slip Bellevia UltimatePanel by PanelSlipIncrement")> _
    Public Property PanelSlipTimeout() As String
        Get
            Return CStr(ViewState("PanelSlipTimeout"))
        End Get
        Set(ByVal Value As String)
            ViewState("PanelSlipTimeout") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Functionality"), DescriptionAttribute("Distance in pixels to slip Bellevia UltimatePanel at every PanelSlipTimeout")> _
    Public Property PanelSlipIncrement() As String
        Get
            Return CStr(ViewState("PanelSlipIncrement"))
        End Get
        Set(ByVal Value As String)
            ViewState("PanelSlipIncrement") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Functionality"), DescriptionAttribute("Boolean to make Bellevia UltimatePanel open over select boxes while scrolling")> _
    Public Property PanelOverlay() As String
        Get
            Return CStr(ViewState("PanelOverlay"))
        End Get
        Set(ByVal Value As String)
            ViewState("PanelOverlay") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Appearance"), DescriptionAttribute("Width of Bellevia UltimatePanel in pixels")> _
    Public Property PanelWidth() As String
        Get
            Return CStr(ViewState("PanelWidth"))
        End Get
        Set(ByVal Value As String)
            ViewState("PanelWidth") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Appearance"), DescriptionAttribute("Height of each group in Bellevia UltimatePanel in pixels")> _
    Public Property GroupHeight() As String
        Get
            Return CStr(ViewState("GroupHeight"))
        End Get
        Set(ByVal Value As String)
            ViewState("GroupHeight") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Appearance"), DescriptionAttribute("Boolean to initially open or close the subgroups under the items")> _
    Public Property SubgroupInitiallyOpen() As String
        Get
            Return CStr(ViewState("SubgroupInitiallyOpen"))
        End Get
        Set(ByVal Value As String)
            ViewState("SubgroupInitiallyOpen") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Appearance"), DescriptionAttribute("Left padding for the subgroups under the items")> _
    Public Property SubgroupIndentLeft() As String
        Get
            Return CStr(ViewState("SubgroupIndentLeft"))
        End Get
        Set(ByVal Value As String)
            ViewState("SubgroupIndentLeft") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Appearance"), DescriptionAttribute("Boolean to expand/collapse the subgroups under the items when clicked")> _
    Public Property SubgroupExpandOnItemClick() As String
        Get
            Return CStr(ViewState("SubgroupExpandOnItemClick"))
        End Get
        Set(ByVal Value As String)
            ViewState("SubgroupExpandOnItemClick") = Value
        End Set
    End Property

    <Browsable(True), Category("Panel Appearance"), DescriptionAttribute("Distance between groups in Bellevia UltimatePanel in pixels")> _
    Public Property GroupSpacing() As String
        Get
            Return CStr(ViewState("GroupSpacing"))
        End Get
        Set(ByVal Value As String)
            ViewState("GroupSpacing") = Value
        End Set
    End Property

    ''' <summary>
    ''' Render checks this property before PanelSource, and after the first successful file load it
    ''' stores the loaded document's OuterXml here. Later postbacks then parse the cached string
    ''' instead of reading the file again.
    ''' </summary>
    <Browsable(False), DescriptionAttribute("Source XML String for Bellevia UltimatePanel")> _
    Public Property PanelSourceXml() As String
        Get
            Return CStr(ViewState("PanelSourceXml"))
        End Get
        Set(ByVal Value As String)
            ViewState("PanelSourceXml") = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other properties, this value is held in the _panelCssText field, not in
    ''' ViewState, so this code does not carry it across postbacks. Render skips the css file
    ''' existence check whenever it is non-empty.
    ''' </summary>
    <Browsable(False), DescriptionAttribute("Css Text for Bellevia Panel")> _
    Public Property PanelCssText() As String
        Get
            Return _panelCssText
        End Get
        Set(ByVal Value As String)
            _panelCssText = Value
        End Set
    End Property


#End Region

#Region " RandomDemoAd "

    ''' <summary>
    ''' Returns True for about one draw in `limit`. NextDouble gives a value in [0,1), and it is
    ''' scaled by 12 on the page whose ID is "BelleviaPanelBuilder" and by 6 on every other page.
    ''' </summary>
    Private Function RandomDemoAd() As Boolean
        Dim variable As New Random
        Dim value As Double
        Dim number, limit As Integer

        value = variable.NextDouble()

        If Me.Page.ID = "BelleviaPanelBuilder" Then
            limit = 12
        Else
            limit = 6
        End If

        ' CInt rounds to the nearest integer, with halves going to the even one. With limit 6 and
        ' value 0.5, 6*0.5 = 3.0 rounds to 3, and adding 1 gives 4, so the result is True. With
        ' value 0.75, 4.5 rounds to 4, and adding 1 gives 5, so the result is False.
        number = CInt(limit * value) + 1

        If number = 4 Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region " Render "

    ''' <summary>
    ''' Renders the child controls one by one, in collection order, straight to the writer, with no
    ''' wrapper tag around them.
    ''' </summary>
    Protected Overloads Overrides Sub RenderChildren(ByVal output As System.Web.UI.HtmlTextWriter)
        Dim count, i As Integer
        If Me.HasControls Then
            count = Me.Controls.Count
            For i = 0 To count - 1
                Me.Controls(i).RenderControl(output)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds all output in outStr and writes it in a single output.Write call after CleanupOutput.
    ''' Each stage runs only while ErrorOut is still False, so the first failure to set it fixes the
    ''' message that is shown.
    ''' </summary>
    Protected Overloads Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
        Dim showHideArguments As String

        Dim ErrorOut As Boolean = False
        Dim ErrorMessage As String = ""

        ' instructions to display when control is used with visual editors
        If Me.Context Is Nothing Then
            ' CBool of an unset ViewState entry is False, so the placeholder is added on the first
            ' design-time render. The flag is then stored so that later renders of this instance
            ' add nothing more.
            If Not CBool(ViewState("DesignMode")) Then
                Me.ViewState("DesignMode") = True
                outStr.Append("<DIV style='z-index:999; border-style:outset; border-width:2px; padding-left:4px; valign=middle; FONT-WEIGHT: bold; FONT-SIZE: 8pt; WIDTH: 100px; HEIGHT: 30px; COLOR: #000000; FONT-FAMILY: Verdana; BACKGROUND-COLOR: cedbf4;'>Bellevia&#8482; UltimatePanel</DIV>")
            End If
        Else

            CreatePageTitle()


            ErrorOut = False
            If ErrorOut Then
                ErrorMessage = "Visit <A HREF=""http://www.bellevia.com/"">www.bellevia.com</A> to buy the full version of PanelSuite™. Refresh page to see the panel."
            Else

                Dim browserClass As System.Web.HttpBrowserCapabilities = Me.Page.Request.Browser

                ' Browsers reported as "IE" below major version 4 or "Netscape" below version 5
                ' get no output at all. No error message is shown to them either, because ErrorOut
                ' stays False.
                If Not ((browserClass.Browser = "IE" And browserClass.MajorVersion < 4) Or (browserClass.Browser = "Netscape" And browserClass.MajorVersion < 5)) Then

                    ' Only one of these flags is set per request. A browser other than "IE" or
                    ' "Netscape" passes the check above but sets none of them, so it gets none of
                    ' the branches that are gated on BrowserIE5p.
                    If browserClass.Browser = "IE" And browserClass.MajorVersion < 5 Then
                        BrowserIE4 = True
                    ElseIf browserClass.Browser = "IE" And browserClass.MajorVersion >= 5 Then
                        BrowserIE5p = True
                    ElseIf browserClass.Browser = "Netscape" Then
                        BrowserNS = True
                    End If

                    ' initialize properties to their defaults if they have been deleted from the storage container
                    InitializeDefaultValues()

                    ' create the XML DOM
                    Dim XmlDoc As New XmlDocument
                    ' With no resolver set, external resources named inside the XML, such as DTDs,
                    ' are not fetched during parsing.
                    XmlDoc.XmlResolver = Nothing
                    Dim rootNode As XmlNode

                    Try

                        DataBind()

                        ' create the panel from the PanelSourceXml string
                        If PanelSourceXml <> "" Then
                            XmlDoc.LoadXml(PanelSourceXml)
                        Else
                            ' create the panel from the PanelSource xml file
                            If PanelSource <> "" Then
                                Dim lowerCaseTokenString As String = PanelSource.Substring(0, Math.Min(7, PanelSource.Length)).ToLower()
                                If lowerCaseTokenString = "file://" _
                                    Or lowerCaseTokenString = "http://" _
                                    Or lowerCaseTokenString = "https:/" _
                                    Or PanelSource.IndexOf("\") > -1 Then
                                    XmlDoc.Load(PanelSource)
                                Else
                                    XmlDoc.Load(Me.Page.MapPath(PanelSource))
                                End If
                            End If
                        End If

                    Catch
                        ' Any exception from DataBind, LoadXml, Load or MapPath ends up here.
                        ' Whatever caused it, the user sees this one generic message.
                        ErrorOut = True
                        ErrorMessage = "Panel source XML cannot be loaded."

                    End Try

                    ' returns null value when Document has no contents. 
                    If XmlDoc.DocumentElement Is Nothing Then
                        ' A failed load leaves DocumentElement as Nothing. A root with no children
                        ' is also rejected, because rendering starts from rootNode.FirstChild.
                        ErrorOut = True
                    ElseIf Not XmlDoc.DocumentElement.HasChildNodes Then
                        ' the root of the xml file has no children
                        ErrorOut = True
                    End If
                    ' The "empty" message only fills in when nothing more specific was set, so a
                    ' load failure keeps its own message.
                    If ErrorOut And ErrorMessage = "" Then ErrorMessage = "Panel source XML is empty."

                    If Not ErrorOut Then

                        ' populate panel source xml property with updated xml string
                        If PanelSourceXml = "" Then
                            ' Caches the parsed XML only when it came from PanelSource, so a
                            ' PanelSourceXml the caller supplied is never overwritten here.
                            PanelSourceXml = XmlDoc.OuterXml
                        End If

                        rootNode = XmlDoc.DocumentElement
                        GetPanelProperties(rootNode)

                        ' script absolute path
                        Dim scriptDirectory As String = ""

                        ' check if script directory exists
                        Try
                            ' Existence of the loader script file stands in for the whole script
                            ' folder. If MapPath throws, for example for a full URL or a path
                            ' outside the application, the path is reported as invalid instead.
                            scriptDirectory = Me.Page.MapPath(_panelScriptPath & "BelleviaPanelScriptLoader.js")
                            If Not System.IO.File.Exists(scriptDirectory) Then
                                ErrorOut = True
                                ErrorMessage = "Panel script files not found."
                            End If
                        Catch
                            ErrorOut = True
                            ErrorMessage = "Panel script path is not a valid URL."
                        End Try
                    End If

                    If Not ErrorOut Then

                        Dim cssDirectory As String

                        ' check if css file exists 
                        If _panelCssFile <> "" And _panelCssText = "" Then
                            ' Runs only when a css file is named and no inline css text is
                            ' supplied. Inline text therefore makes a missing file harmless.
                            Try
                                cssDirectory = Me.Page.MapPath(_panelCssFile)
                                If Not System.IO.File.Exists(cssDirectory) Then
                                    ErrorOut = True
                                    ErrorMessage = "Panel css file not found."
                                End If
                            Catch
                                ErrorOut = True
                                ErrorMessage = "Panel css path is not a valid URL."
                            End Try
                        End If
                    End If

                    If Not ErrorOut Then

                        ' write out the initilization script
                        Dim node As XmlNode

                        ' send the table of contents page id to the client
                        If _panelHighlightPath = "true" Then

                            ' An explicit selected item ID takes precedence. Otherwise the item is
                            ' found by matching the current page's lower-cased physical path,
                            ' which includes the query string unless the method is
                            ' MATCH_PATH_ONLY. For example, "C:\Site\A.aspx" requested with
                            ' "?id=3" becomes "c:\site\a.aspx?id=3", since Url.Query keeps the
                            ' leading "?".
                            If _panelSelectedItemID <> "" Then
                                ' grab id of selected item
                                _curPageItemId = _panelSelectedItemID
                            Else
                                ' get the physical path of the page
                                If _panelPathFindingMethod = MATCH_PATH_ONLY Then
                                    _curPagePath = Me.Page.Request.PhysicalPath.ToLower()
                                Else
                                    _curPagePath = (Me.Page.Request.PhysicalPath & Me.Page.Request.Url.Query).ToLower()
                                End If


                                ' find page id of selected table of contents item 
                                node = rootNode.FirstChild
                                FindCurrentPageItemId(node)
                            End If
                            If _curPageItemId <> "" Then
                                ' find path to navigate and send to client
                                FindNavigationPathToHighlight(XmlDoc)
                            End If

                        End If

                        CreatePanelStyle()

                        Dim layoutId As String = ""

                        ' Additional information for Persistence
                        If _panelClientPersistence = "true" Then
                            ' Client persistence adds a class that uses the userData behavior,
                            ' plus a hidden input named after the control ID with "_Layout"
                            ' appended. That id is passed to the init call as layoutId and stays
                            ' "" when persistence is off.
                            outStr.Append("<STYLE> ." & MyBase.ID & "_UserData {behavior: url(#default#userData);} </STYLE>" & System.Environment.NewLine)
                            layoutId = MyBase.ID & "_Layout"
                            outStr.Append("<INPUT type=hidden class=" & MyBase.ID & "_UserData id=" & layoutId & ">" & System.Environment.NewLine)
                        End If

                        ' create the divs and actual panel properties
                        node = rootNode.FirstChild
                        CreatePanel(output, node, MyBase.ID)

                        ' load the necessary client scripts to the client

                        AddScriptLoader(rootNode)

                        outStr.Append("<SCRIPT LANGUAGE=javascript")
                        If BrowserIE5p Then
                            ' The DEFER attribute is only added for browsers flagged IE5+, and
                            ' only when no group height is in use.
                            If Not GroupHeightUsed(rootNode.FirstChild) Then
                                outStr.Append(" DEFER")
                            End If
                        End If
                        outStr.Append(">" & System.Environment.NewLine)

                        outStr.Append("<!--" & System.Environment.NewLine)

                        If BrowserIE5p Then

                            'create script for scrollers
                            node = rootNode.FirstChild
                            CreateFilterAndTransitionScript(node)

                        End If

                        If _panelShowHide = "true" And Me.Page.ID <> "BelleviaPanelBuilder" Then
                            ' Built only when show-hide is on and the page is not the builder
                            ' page; otherwise it stays Nothing, which concatenates as "". The
                            ' timeouts and slip values go in unquoted, so they must be valid
                            ' script number literals. For example, ID "Panel1", position "left",
                            ' and timeouts 200 and 500 give ",'Panel1SH','left',200,500".
                            showHideArguments = ",'" & MyBase.ID & "SH','" & _panelShowHidePosition & "'," & _panelShowTimeout & "," & _panelHideTimeout
                            If _panelPanelSlip = "true" Then
                                showHideArguments = showHideArguments & "," & _panelPanelSlipIncrement & "," & _panelPanelSlipTimeout
                            End If
                        End If

                        ' Every setting is passed as a quoted string in a fixed order that the
                        ' client function relies on. Trailing empty ones are stripped later by
                        ' CleanupOutput.
                        outStr.Append("yyI8VzLq('" & MyBase.ID & "','" & _panelAutoScrollHorizontal & "','" & _panelAutoScrollVertical & "','" & _panelAutoScrollTimeout & "','" & _panelSmoothIncrement & "','" & _panelSmoothTimeout & "','" & MyBase.ID & "D', '" & _panelAutoFillFrame & "','" & _panelGroupSlip & "','" & _panelGroupSlipIncrement & "','" & _panelGroupSlipTimeout & "','" & _panelMultiGroupOpen & "','" & _panelGroupSpacing & "','" & _panelClientPersistence & "','" & layoutId & "','" & _panelGroupDrag & "','" & _panelGroupHeight & "','" & _panelPanelOverlay & "'" & showHideArguments & ");")

                        ' The group and item insertion script collected earlier must follow the
                        ' init call, inside the same script block.
                        outStr.Append(_insertGroupStr.ToString)
                        outStr.Append(_insertItemStr.ToString)

                        If _panelShowHide = "true" Then
                            outStr.Append("PakMxbc7('" & MyBase.ID & "');" & System.Environment.NewLine)
                        End If

                        If _panelClientPersistence = "true" Then
                            outStr.Append("Z2jmx2m7('" & MyBase.ID & "');" & System.Environment.NewLine)
                        End If

                        outStr.Append("//-->" & System.Environment.NewLine)
                        outStr.Append("</SCRIPT>" & System.Environment.NewLine)
                    End If

                End If

            End If

        End If

        ' write out error message on browser so that the user knows 
        ' something didn't load properly.
        If ErrorOut Then
            ' The error box reuses the panel's position style so that the message appears where
            ' the panel would have been.
            Dim stylestring As String
            stylestring = CreatePanelPositionStyle()
            stylestring = stylestring & " color:red; font-family=Verdana; font-size=11px;"
            outStr.Append("<DIV style='" & stylestring & "'>")
            outStr.Append(ErrorMessage)

            outStr.Append("</DIV>")
        End If

        ' Runs on the whole buffer, error output included, just before the single write.
        CleanupOutput()

        ' write out html to the page

        output.Write(outStr.ToString)

    End Sub
#End Region

#Region " CleanupOutput "

    ''' <summary>
    ''' StringBuilder.Replace replaces every occurrence across the whole buffer, not just in the
    ''' init call. The runs shrink as 16, 8, 4, 2 and 1 empty quoted arguments, so any trailing run
    ''' of up to 31 is removed, because each length is a sum of those sizes. For example,
    ''' ",'','','')" skips the first three patterns. The 2-run turns it into ",'')", and the 1-run
    ''' then leaves ")". Empty arguments that are followed by a non-empty one are kept, because they
    ''' are not directly before ")".
    ''' </summary>
    Private Sub CleanupOutput()
        outStr.Replace(",'','','','','','','','','','','','','','','','')", ")")
        outStr.Replace(",'','','','','','','','')", ")")
        outStr.Replace(",'','','','')", ")")
        outStr.Replace(",'','')", ")")
        outStr.Replace(",'')", ")")
    End Sub
#End Region

End Class
#End Region
