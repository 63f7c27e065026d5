''' <summary>
''' Renders pages whose code writes the panel's navigation path twice, as plain text and with links,
''' and checks paths chosen from a selected item, from the page name alone, or none at all.
''' </summary>
Public Class NavigationTests

    Private Shared Function Navigation(ByVal name As String, ByVal attributes As String, Optional ByVal query As String = "") As String
        Site.WritePage(name, "<bv:UltimatePanel id=""Menu"" runat=""server"" " & attributes & " /><asp:Label id=""Result"" runat=""server"" />", "NavigationPage")
        Dim html As String = Site.Host("/").Request(name & ".aspx", query, Site.Chromium, Nothing)
        ' Takes the text after the Result span's opening tag, which is 18 characters long, up to
        ' the next closing span.
        Return html.Substring(html.IndexOf("<span id=""Result"">") + 18).Split(New String() {"</span>"}, StringSplitOptions.None)(0)
    End Function

    <Fact>
    Public Sub NavigationPathAsTextOrLinks()
        Assert.Equal("[Products > Gadgets][Products / <a href='gadgets.aspx?id=3' >Gadgets</a>]", Navigation("PathSelected", "PanelSource=""menu.xml"" SelectedItemID=""i2"""))
        Assert.Equal("[Products > More > Sprockets][Products / More / <a href='~/sprockets.aspx' >Sprockets</a>]", Navigation("sprockets", "PanelSource=""menu.xml"""))

        Assert.Equal("[][]", Navigation("PathNone", "PanelSource=""menu.xml"""))
    End Sub

    <Fact>
    Public Sub NavigationPathFromShortPanelSource()
        ' Overwrite is allowed, so the copy succeeds when m.xml is left from an earlier run.
        File.Copy(Path.Combine(Site.Folder, "menu.xml"), Path.Combine(Site.Folder, "m.xml"), True)
        Assert.Equal("[Products > Gadgets][Products / <a href='gadgets.aspx?id=3' >Gadgets</a>]", Navigation("PathShort", "PanelSource=""m.xml"" SelectedItemID=""i2"""))
    End Sub

End Class
