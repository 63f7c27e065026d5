Public Class RenderTests

    <Fact>
    Public Sub PanelFromXmlFile()
        Dim html As String = Site.Render("FromFile", "<bv:UltimatePanel id=""Menu"" runat=""server"" PanelSource=""menu.xml"" />")
        File.WriteAllText("/tmp/out.html", html)
        Assert.Contains("Products", html)
    End Sub

End Class
