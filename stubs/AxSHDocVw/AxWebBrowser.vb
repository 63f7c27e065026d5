' Stand-in for AxSHDocVw.AxWebBrowser, the Internet Explorer browser ActiveX control, which has no
' COM here. It loads the page at an http:// or file:// address, shows the address and the page's
' text, and gives the loaded page to late-bound callers through Document.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace AxSHDocVw

    Public Delegate Sub DWebBrowserEvents2_DocumentCompleteEventHandler(ByVal sender As Object, ByVal e As DWebBrowserEvents2_DocumentCompleteEvent)

    Public Class DWebBrowserEvents2_DocumentCompleteEvent
    End Class

    Public Class AxWebBrowser
        Inherits Control
        Implements ISupportInitialize

        Private _document As WebDocument
        Private _view As New TextBox

        Public Event DocumentComplete As DWebBrowserEvents2_DocumentCompleteEventHandler

        Public Sub New()
            _view.Multiline = True
            _view.ReadOnly = True
            _view.ScrollBars = ScrollBars.Both
            _view.Dock = DockStyle.Fill
            Controls.Add(_view)
        End Sub

        Public Property OcxState() As AxHost.State

        ''' <summary>
        ''' The loaded page, or Nothing before the first Navigate2.
        ''' </summary>
        Public ReadOnly Property Document() As Object
            Get
                Return _document
            End Get
        End Property

        Public Sub Navigate2(ByVal URL As String)
            Dim page As New HtmlAgilityPack.HtmlDocument
            Using client As New System.Net.WebClient
                page.LoadHtml(client.DownloadString(URL))
            End Using
            _document = New WebDocument(page)
            _view.Text = URL & Environment.NewLine & Environment.NewLine & System.Net.WebUtility.HtmlDecode(page.DocumentNode.InnerText)
            RaiseEvent DocumentComplete(Me, New DWebBrowserEvents2_DocumentCompleteEvent)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
