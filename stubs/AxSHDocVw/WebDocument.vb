' Stand-in for the Internet Explorer document object that AxSHDocVw.AxWebBrowser.Document gives:
' the few DOM members that late-bound callers use, over a page parsed by HtmlAgilityPack.
Imports System.Text.RegularExpressions
Imports HtmlAgilityPack

Namespace AxSHDocVw

    Public Class WebDocument
        Private _page As HtmlDocument

        Public Sub New(ByVal page As HtmlDocument)
            _page = page
        End Sub

        Public Function getElementById(ByVal id As String) As WebElement
            Dim node As HtmlNode = _page.GetElementbyId(id)
            If node Is Nothing Then Return Nothing
            Return New WebElement(node)
        End Function

        Public ReadOnly Property body() As WebElement
            Get
                Return New WebElement(_page.DocumentNode.SelectSingleNode("//body"))
            End Get
        End Property
    End Class

    Public Class WebElement
        Private _node As HtmlNode

        Public Sub New(ByVal node As HtmlNode)
            _node = node
        End Sub

        Public Function getAttribute(ByVal name As String) As String
            Return System.Net.WebUtility.HtmlDecode(_node.GetAttributeValue(name, CStr(Nothing)))
        End Function

        Public ReadOnly Property style() As WebStyle
            Get
                Return New WebStyle(_node)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Reads and writes declarations in the element's style attribute.
    ''' </summary>
    Public Class WebStyle
        Private _node As HtmlNode

        Public Sub New(ByVal node As HtmlNode)
            _node = node
        End Sub

        Public Property overflow() As String
            Get
                ' Gives the first overflow declaration in the style attribute, unlike a browser,
                ' where a later duplicate wins; no other style property exists in this stub.
                Return Regex.Match(_node.GetAttributeValue("style", ""), "(?i)(?:^|;)\s*overflow\s*:\s*([^;]*)").Groups(1).Value.Trim()
            End Get
            Set(ByVal Value As String)
                Dim rest As String = Regex.Replace(_node.GetAttributeValue("style", ""), "(?i)(?:^|;)\s*overflow\s*:[^;]*", "").Trim(";"c, " "c)
                _node.SetAttributeValue("style", If(rest = "", "", rest & ";") & "overflow:" & Value)
            End Set
        End Property
    End Class

End Namespace
