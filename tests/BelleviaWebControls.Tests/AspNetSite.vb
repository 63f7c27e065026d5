Imports System.Text
Imports System.Web.Hosting

''' <summary>
''' Runs requests in an ASP.NET application hosted in this process on a site folder of the tests:
''' the built assemblies in bin/, the client files where the control looks for them by default,
''' the panel XML files, and pages that the tests write.
''' </summary>
Public Class AspNetHost
    Inherits MarshalByRefObject

    Public Function Request(ByVal page As String, ByVal query As String, ByVal userAgent As String, ByVal form As String) As String
        Dim writer As New StringWriter
        Dim worker As New TestRequest(page, query, writer, userAgent, form)
        ' ASP.NET may queue the request and answer it later on another thread.
        HttpRuntime.ProcessRequest(worker)
        worker.Done.WaitOne(TimeSpan.FromMinutes(2))
        Return writer.ToString
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

''' <summary>
''' A GET request, or a POST of a url-encoded form, with the given user agent.
''' </summary>
Friend Class TestRequest
    Inherits SimpleWorkerRequest

    Public ReadOnly Done As New Threading.ManualResetEvent(False)
    Private _userAgent As String
    Private _form As String

    Public Sub New(ByVal page As String, ByVal query As String, ByVal writer As TextWriter, ByVal userAgent As String, ByVal form As String)
        MyBase.New(page, query, writer)
        _userAgent = userAgent
        _form = form
    End Sub

    Public Overrides Function GetHttpVerbName() As String
        Return If(_form Is Nothing, "GET", "POST")
    End Function

    Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
        If index = HeaderUserAgent Then Return _userAgent
        If _form IsNot Nothing AndAlso index = HeaderContentType Then Return "application/x-www-form-urlencoded"
        If _form IsNot Nothing AndAlso index = HeaderContentLength Then Return CStr(_form.Length)
        Return MyBase.GetKnownRequestHeader(index)
    End Function

    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return If(_form Is Nothing, Nothing, Encoding.ASCII.GetBytes(_form))
    End Function

    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return _form IsNot Nothing
    End Function

    Public Overrides Sub EndOfRequest()
        MyBase.EndOfRequest()
        Done.Set()
    End Sub

End Class

Public Module Site
    Public Const Chromium As String = "Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0 Safari/537.36"
    Public Const InternetExplorer6 As String = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)"

    Public ReadOnly Folder As String = CreateFolder()
    Private ReadOnly _hosts As New Dictionary(Of String, AspNetHost)

    Private Function CreateFolder() As String
        Dim built As String = AppDomain.CurrentDomain.BaseDirectory
        Dim root As String = Path.Combine(Path.GetTempPath(), "bellevia-site-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "bin"))
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Directory.Delete(root, True)

        Directory.CreateDirectory(Path.Combine(root, "BelleviaPanelBuilder", "Scripts"))
        For Each file As String In Directory.GetFiles(built, "*.dll")
            IO.File.Copy(file, Path.Combine(root, "bin", Path.GetFileName(file)))
        Next
        IO.File.Copy(Path.Combine(built, "Scripts", "BelleviaPanelScriptLoader.js"), Path.Combine(root, "BelleviaPanelBuilder", "Scripts", "BelleviaPanelScriptLoader.js"))
        IO.File.Copy(Path.Combine(built, "BelleviaPanelStyles.css"), Path.Combine(root, "BelleviaPanelBuilder", "BelleviaPanelStyles.css"))
        ' Without this, Mono compiles every page of the folder at once, while other tests still write theirs.
        IO.File.WriteAllText(Path.Combine(root, "web.config"), "<configuration><system.web><compilation batch=""false"" /></system.web></configuration>")
        For Each file As String In Directory.GetFiles(Path.Combine(built, "Data"))
            IO.File.Copy(file, Path.Combine(root, Path.GetFileName(file)))
        Next
        Return root
    End Function

    Public Function Host(ByVal virtualDir As String) As AspNetHost
        SyncLock _hosts
            If Not _hosts.ContainsKey(virtualDir) Then
                _hosts(virtualDir) = CType(ApplicationHost.CreateApplicationHost(GetType(AspNetHost), virtualDir, Folder), AspNetHost)
            End If
            Return _hosts(virtualDir)
        End SyncLock
    End Function

    ''' <summary>
    ''' Writes a page named name.aspx holding the given body in a server form, with the control's
    ''' tag prefix "bv" registered and the page's class when one is given.
    ''' </summary>
    Public Function WritePage(ByVal name As String, ByVal body As String, Optional ByVal pageClass As String = Nothing) As String
        Dim directive As String = If(pageClass Is Nothing, "<%@ Page %>", "<%@ Page Inherits=""Bellevia.WebControls.Tests." & pageClass & """ %>")
        IO.File.WriteAllText(Path.Combine(Folder, name & ".aspx"), directive & Environment.NewLine & _
            "<%@ Register Assembly=""BelleviaWebControls"" Namespace=""Bellevia.WebControls"" TagPrefix=""bv"" %>" & Environment.NewLine & _
            "<html><body><form id=""Form1"" runat=""server"">" & body & "</form></body></html>")
        Return name & ".aspx"
    End Function

    ''' <summary>
    ''' Writes the page and returns what ASP.NET answers to a request for it.
    ''' </summary>
    Public Function Render(ByVal name As String, ByVal body As String, Optional ByVal pageClass As String = Nothing, Optional ByVal query As String = "", Optional ByVal userAgent As String = Chromium) As String
        Return Host("/").Request(WritePage(name, body, pageClass), query, userAgent, Nothing)
    End Function
End Module
