' Builds a breadcrumb string for the current request from the panel's XML item tree, and supplies
' the panel's design-time behaviour in Visual Studio. GetNavigationPath loads the XML and settles
' which item is current. It fills _panelPathFindingMethod, _panelSelectedItemID and _curPagePath
' before calling FindCurrentPageItemId and FindNavigationPathToHighlight, then reads the
' _curPageItemId and _navPathAL they leave. UltimatePanelDesigner adds a designer verb that opens
' a PanelBuilder form hosting a browser, passes the panel's file and database settings in a query
' string, and after the dialog closes copies the chosen values back onto the control with
' component-change notifications. PanelClickEventArgs carries a postback string to event handlers.
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.Design
Imports System.Security.Permissions
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Web
Imports System.Windows.Forms

Partial Public Class UltimatePanel : Inherits WebControl : Implements IPostBackEventHandler

#Region "Private Declarations"
#End Region

#Region "Panel Path Method"
    ''' <summary>
    ''' Returns ancestor entries, each followed by PathDelimiter, then the current item with no
    ''' trailing delimiter. Returns Nothing when the XML cannot be loaded, has no root or an empty
    ''' root, or no current item is found. LinkParameters is placed raw inside the anchor tag, e.g.
    ''' "class='crumb'" gives &lt;a href='x' class='crumb'&gt;Caption&lt;/a&gt;.
    ''' </summary>
    Public Function GetNavigationPath(ByVal PathDelimiter As String, _
                                Optional ByVal DisplayItemsAsLinks As Boolean = False, _
                                Optional ByVal DisplayLastItemAsLink As Boolean = False, _
                                Optional ByVal LinkParameters As String = "") As String
        Dim ErrorsFound As Boolean
        Dim TempPath As String
        Dim nItem As XmlNode

        Dim doc As New XmlDocument
        Try
            ' Inline XML in PanelSourceXml takes precedence over PanelSource; when both are empty
            ' nothing is loaded and the root check below flags the error.
            If PanelSourceXml <> "" Then
                doc.LoadXml(PanelSourceXml)
            Else
                If PanelSource <> "" Then
                    Select Case PanelSource.Substring(0, Math.Min(7, PanelSource.Length)).ToLower
                        Case "file://", "http://", "https:/"
                            doc.Load(PanelSource)
                        Case Else
                            ' A backslash marks a local file path loaded directly; anything else
                            ' is treated as a virtual path and mapped with Page.MapPath, e.g.
                            ' "~/menu.xml".
                            If PanelSource.IndexOf("\") > -1 Then
                                doc.Load(PanelSource)
                            Else
                                doc.Load(Page.MapPath(PanelSource))
                            End If
                    End Select
                End If
            End If
        Catch
            ' Any load or parse failure is swallowed here, so the method returns Nothing rather
            ' than throwing.
            ErrorsFound = True
        End Try
        If doc.DocumentElement Is Nothing Then
            ErrorsFound = True
        ElseIf Not doc.DocumentElement.HasChildNodes Then
            ErrorsFound = True
        End If
        If ErrorsFound = False Then
            Dim ItemString As String
            Dim Item As String
            Dim nPanelRoot As XmlNode = doc.DocumentElement
            ' Control properties override values stored on the XML root; only an empty property
            ' falls back to the XML.
            If PathFindingMethod = "" Then
                _panelPathFindingMethod = GetPanelProperty("PathFindingMethod", nPanelRoot)
            Else
                _panelPathFindingMethod = PathFindingMethod
            End If
            If SelectedItemID = "" Then
                _panelSelectedItemID = GetPanelProperty("SelectedItemID", nPanelRoot)
            Else
                _panelSelectedItemID = SelectedItemID
            End If
            ' An explicit selected ID skips page matching even if no item has that ID; the final
            ' lookup then finds no node and the current item is left off.
            If _panelSelectedItemID <> "" Then
                ' SelectedItemID was specified and we don't need to do any search.
                _curPageItemId = _panelSelectedItemID
            Else
                ' The page path is lowercased; with MATCH_PATH_ONLY the query string is left out,
                ' otherwise it is appended, so "/a.aspx?id=2" and "/a.aspx?id=3" can match
                ' different items.
                If _panelPathFindingMethod = MATCH_PATH_ONLY Then
                    _curPagePath = Page.Request.PhysicalPath.ToLower()
                Else
                    _curPagePath = (Page.Request.PhysicalPath & Page.Request.Url.Query).ToLower()
                End If
                FindCurrentPageItemId(nPanelRoot.FirstChild)
            End If
            If _curPageItemId <> "" Then
                FindNavigationPathToHighlight(doc)
                ' Each entry is prepended, so the last ID in _navPathAL comes first: for entries B
                ' then A with delimiter " > ", TempPath becomes "A > B > ". TempPath starts as
                ' Nothing, which concatenates as an empty string.
                For Each Item In _navPathAL
                    nItem = doc.SelectSingleNode("//Item[@ID=""" & Item & """]")
                    If DisplayItemsAsLinks = False Then
                        ItemString = GetItemProperty("Caption", nItem)
                    Else
                        ' An item without a URL falls back to its plain caption even when links
                        ' are requested.
                        Dim TargetUrl As String = GetItemProperty("URL", nItem)
                        If TargetUrl = "" Then
                            ItemString = GetItemProperty("Caption", nItem)
                        Else
                            ItemString = "<a href='" & TargetUrl & "' " & LinkParameters & _
                                ">" & GetItemProperty("Caption", nItem) & "</a>"
                        End If
                    End If
                    TempPath = ItemString & PathDelimiter & TempPath
                Next
                ' The current item is appended last and governed by DisplayLastItemAsLink instead
                ' of DisplayItemsAsLinks, so ancestors can be links while the current page stays
                ' text.
                nItem = doc.SelectSingleNode("//Item[@ID=""" & _curPageItemId & """]")
                If Not nItem Is Nothing Then
                    If DisplayLastItemAsLink = False Then
                        ItemString = GetItemProperty("Caption", nItem)
                    Else
                        Dim TargetUrl As String = GetItemProperty("URL", nItem)
                        If TargetUrl = "" Then
                            ItemString = GetItemProperty("Caption", nItem)
                        Else
                            ItemString = "<a href='" & TargetUrl & "' " & LinkParameters & _
                                ">" & GetItemProperty("Caption", nItem) & "</a>"
                        End If
                    End If
                    TempPath = TempPath & ItemString
                End If
            End If
        End If
        Return TempPath
    End Function
#End Region

End Class

''' <summary>
''' Event data holding the raw postback value handed to click handlers.
''' </summary>
Public Class PanelClickEventArgs : Inherits EventArgs
    Public PostBackValue As String
    Public Sub New(ByVal PostBackValue As String)
        Me.PostBackValue = PostBackValue
    End Sub
End Class

Public Class UltimatePanelDesigner
    Inherits ControlDesigner

    Private m_Verbs As DesignerVerbCollection

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The collection is built on first access and cached in m_Verbs; the ampersand makes "u" the
    ''' verb's access key.
    ''' </summary>
    Public Overrides ReadOnly Property Verbs() As System.ComponentModel.Design.DesignerVerbCollection
        Get
            If m_Verbs Is Nothing Then
                m_Verbs = New DesignerVerbCollection()
                m_Verbs.Add( _
                    New DesignerVerb( _
                        "Bellevia PanelB&uilder...", _
                        New EventHandler(AddressOf OnPanelBuilderSelected) _
                    ) _
                )
            End If
            Return m_Verbs
        End Get
    End Property

    Private Sub OnPanelBuilderSelected(ByVal sender As System.Object, ByVal args As System.EventArgs)
        Dim frmPanelBuilder As New PanelBuilder
        Try
            Dim oPanel As UltimatePanel = CType(Me.Component, UltimatePanel)
            ' Attaches to the running Visual Studio automation object; every project and document
            ' path below comes from it.
            Dim DTE As EnvDTE.DTE = CType(Runtime.InteropServices.Marshal.GetActiveObject("VisualStudio.DTE"), EnvDTE.DTE)
            ' The default file name is the document name before its first dot, an underscore and
            ' the control ID, e.g. "Default.aspx" with ID "Panel1" gives "Default_Panel1".
            Dim DefaultCurrentPanelFile As String = GetDocumentName(DTE) & "_" & oPanel.ID
            Dim PropPanelSource As String = oPanel.PanelSource
            Dim PropConnStr As String = oPanel.DatabaseConnStr
            Dim PropPanelID As String = oPanel.DatabasePanelID
            ' A panel with no file and incomplete database settings (either value empty) is
            ' pointed at the default XML file, written to the control before the builder opens.
            If PropPanelSource = "" And (PropConnStr = "" Or PropPanelID = "") Then
                PropPanelSource = DefaultCurrentPanelFile & ".xml"
                oPanel.PanelSource = PropPanelSource
            End If
            PropPanelSource = PropPanelSource.Replace("file:///", "")
            PropPanelSource = PropPanelSource.Replace("file://", "")
            ' A backslash, or a colon after a drive letter or a URL scheme, marks an absolute
            ' path, which is left as is. Relative paths are resolved against the project or the
            ' active document.
            If PropPanelSource <> "" AndAlso PropPanelSource.IndexOf("\") < 0 AndAlso PropPanelSource.IndexOf(":") < 0 Then
                Dim InitChar As String = PropPanelSource.Substring(0, 1)
                If InitChar = "/" Then
                    ' After this message the path stays unresolved and is still passed to the
                    ' builder.
                    MessageBox.Show("PanelSource cannot start with [/] to point to the IIS root at design-time since the application is not running under IIS yet. Instead you can use [~/] to point to the application root.")
                ElseIf InitChar = "~" Then
                    ' For "~" paths the project folder is the root: with project
                    ' "C:\Web\Site\Site.vbproj", "~/data/p.xml" becomes "C:\Web\Site\data\p.xml".
                    ' Every "~" in the path is removed, not only the first.
                    Dim FullProjectName As String = GetProjectFullName(DTE)
                    Dim LastSlashPos As Integer = FullProjectName.LastIndexOf("\")
                    PropPanelSource = PropPanelSource.Replace("~", "")
                    PropPanelSource = PropPanelSource.Replace("/", "\")
                    PropPanelSource = FullProjectName.Substring(0, LastSlashPos) & PropPanelSource
                Else
                    PropPanelSource = PropPanelSource.Replace("/", "\")
                    ' Other relative paths are appended directly to the active document's folder
                    ' path.
                    PropPanelSource = DTE.ActiveDocument.Path & PropPanelSource
                End If
            End If
            Dim BuilderQuery As String
            ' A CSS file is passed only when the panel uses the default XML file, including one
            ' just assigned above; it shares the default name and is addressed by the site-rooted
            ' folder from GetCurrentAbsPath.
            If oPanel.PanelSource = "" Or oPanel.PanelSource = DefaultCurrentPanelFile & ".xml" Then
                BuilderQuery = "?cssFile=" & GetCurrentAbsPath(DTE) & DefaultCurrentPanelFile & ".css"
            Else
                BuilderQuery = "?cssFile=null"
            End If
            If PropPanelSource <> "" Then
                BuilderQuery &= "&panelFile=" & PropPanelSource
            End If
            If PropConnStr <> "" Then
                BuilderQuery &= "&dbConnStr=" & PropConnStr
            End If
            If PropPanelID <> "" Then
                BuilderQuery &= "&dbPanelID=" & PropPanelID
            End If
            ' The browser is sized slightly smaller than the form; ShowDialog blocks until the
            ' builder closes, so the text boxes read below hold its final values.
            frmPanelBuilder.wb.Width = frmPanelBuilder.Width - 8
            frmPanelBuilder.wb.Height = frmPanelBuilder.Height - 28
            frmPanelBuilder.wb.Navigate2(oPanel.PanelBuilder & BuilderQuery)
            frmPanelBuilder.ShowDialog()
            Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(oPanel)
            Dim p As PropertyDescriptor
            ' If the file chosen in the builder does not exist, PanelSource is cleared. A URL
            ' cannot be checked here and is kept.
            If File.Exists(frmPanelBuilder.txtPanelFile.Text) Or frmPanelBuilder.txtPanelFile.Text.IndexOf("://") > -1 Then
                ' The builder's file replaces the panel's only when it is non-empty and differs
                ' from the resolved path; otherwise the current PanelSource is written back
                ' unchanged.
                If PropPanelSource <> frmPanelBuilder.txtPanelFile.Text And frmPanelBuilder.txtPanelFile.Text <> "" Then
                    PropPanelSource = frmPanelBuilder.txtPanelFile.Text
                Else
                    PropPanelSource = oPanel.PanelSource
                End If
                oPanel.PanelSource = PropPanelSource
                p = props.Find("PanelSource", False)
                ' Notifies the designer host that the property changed so it records the new
                ' value; the old value is passed as an empty string.
                RaiseComponentChanged(p, "", PropPanelSource)
            Else
                oPanel.PanelSource = ""
            End If
            ' Connection string and panel ID are only ever set here: an empty builder field leaves
            ' the existing value in place.
            If frmPanelBuilder.txtConnStr.Text <> "" Then
                oPanel.DatabaseConnStr = frmPanelBuilder.txtConnStr.Text
                p = props.Find("DatabaseConnStr", False)
                RaiseComponentChanged(p, "", frmPanelBuilder.txtConnStr.Text)
            End If
            If frmPanelBuilder.txtPanelID.Text <> "" Then
                oPanel.DatabasePanelID = frmPanelBuilder.txtPanelID.Text
                p = props.Find("DatabasePanelID", False)
                RaiseComponentChanged(p, "", frmPanelBuilder.txtPanelID.Text)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Bellevia PanelBuilder")
        Finally
            frmPanelBuilder.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Turns the active document's folder into a site-rooted path whose first segment is the
    ''' project folder: project "C:\Web\Site\Site.vbproj" and document folder "C:\Web\Site\pages"
    ''' give "/Site/pages". The project path needs at least two backslashes and the document path
    ''' must start with root, or Substring throws into the caller's handler.
    ''' </summary>
    Private Function GetCurrentAbsPath(ByVal DTE As EnvDTE.DTE) As String
        Dim Result As String
        Dim root As String
        Dim ProjectPath As String = GetProjectFullName(DTE)
        Dim LastSlashPos As Integer = ProjectPath.LastIndexOf("\")
        Dim ParentSlashPos As Integer = ProjectPath.LastIndexOf("\", LastSlashPos - 1)
        root = ProjectPath.Substring(0, ParentSlashPos)
        Result = DTE.ActiveDocument.Path
        Result = Result.Substring(root.Length)
        Result = Result.Replace("\", "/")
        Return Result
    End Function

    ''' <summary>
    ''' Returns the first project whose own folder holds the active document. If none matches,
    ''' the last project in the solution is returned.
    ''' </summary>
    Private Function GetProjectFullName(ByVal DTE As EnvDTE.DTE) As String
        Dim ActiveDocPath As String = DTE.ActiveDocument.Path
        Dim proj As EnvDTE.Project
        Dim ProjectFullName As String
        Dim LastSlashPos As Integer
        Dim root As String
        ' The folder prefix keeps its trailing backslash so "C:\Web\Site\" does not match a
        ' document under "C:\Web\Site2\"; IndexOf accepts a match anywhere in the path, not only
        ' at its start. With no projects the result is Nothing.
        For Each proj In DTE.Solution.Projects
            ProjectFullName = proj.FullName
            LastSlashPos = ProjectFullName.LastIndexOf("\")
            root = ProjectFullName.Substring(0, LastSlashPos + 1)
            If ActiveDocPath.IndexOf(root) > -1 Then
                Exit For
            End If
        Next
        Return ProjectFullName
    End Function

    ''' <summary>
    ''' Returns the name up to the first dot, so "Menu.en.aspx" gives "Menu"; a name without a dot
    ''' makes Substring throw, which the caller catches.
    ''' </summary>
    Private Function GetDocumentName(ByVal DTE As EnvDTE.DTE) As String
        Dim DocName As String = DTE.ActiveDocument.Name
        Dim DotPos As Integer = DocName.IndexOf(".")
        Return DocName.Substring(0, DotPos)
    End Function

End Class
