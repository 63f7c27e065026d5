Imports System.ComponentModel

' The control as ASP.NET runs it: pages with the panel in their markup, requested from the site.
Public Class RenderTests

    ''' <summary>
    ''' Wraps the attributes in panel markup with id Menu, places any inner markup as child content,
    ''' and adds the Result label that reporting pages fill.
    ''' </summary>
    Private Shared Function Panel(ByVal attributes As String, Optional ByVal inner As String = "") As String
        Return "<bv:UltimatePanel id=""Menu"" runat=""server"" " & attributes & ">" & inner & "</bv:UltimatePanel><asp:Label id=""Result"" runat=""server"" />"
    End Function

    <Fact>
    Public Sub PanelFromXmlFile()
        Dim html As String = Site.Render("FromFile", Panel("PanelSource=""menu.xml"""))
        ' Element ids nest from the panel id: MenuH1 is a group header, MenuH1I3 an item under it,
        ' and the suffixes S, L and G name its nested block, its image and a group body.
        Assert.Contains("<DIV id=Menu class=BelleviaPanel style='position:relative;left:0;top:0;width:100;'>", html)
        Assert.Contains("<DIV id=MenuH1 class=BelleviaGroupHeaderOpen style='position:relative;' onclick=""rxCjP936('Menu','MenuH1');"">", html)
        Assert.Contains("<TD nowrap>Products</TD>", html)
        Assert.Contains("id=MenuH1I1 onmouseover=""u36r2G4X('MenuH1I1');"" onmouseout=""a5vxi5n2('MenuH1I1');"" onclick=""document.location.href='widgets.aspx';"">", html)
        Assert.Contains("<DIV id=MenuH1I3S style='position:relative;padding-left:10;display:block;'>", html)
        Assert.Contains("<IMG id=MenuH2L src='images/minus.gif'>", html)
        Assert.Contains("<IMG id=MenuH2I1L src='images/mail.gif'>", html)
        ' With EmbedCssFile left unset the stylesheet's rules are written into the page.
        Assert.Contains(".BelleviaItemOver {", html)
        Assert.Contains("<SCRIPT LANGUAGE=javascript SRC=""/BelleviaPanelBuilder/Scripts/BelleviaPanelScriptLoader.js"">", html)
        Assert.Contains("document.onkeydown = n9ik892Q;", html)
        ' The page-level call's last argument, '10' here, is where GroupSpacing lands; the DataSet
        ' test shows it becoming '4'.
        Assert.Contains("yyI8VzLq('Menu','','','','','','MenuD', '','','','','true','10');n74P882p('Menu','MenuH1','MenuH1G','BelleviaGroupHeader','BelleviaGroupHeaderOpen','','','','','','','','','','true','','','','p');n74P882p('Menu','MenuH2','MenuH2G','BelleviaGroupHeader','BelleviaGroupHeaderOpen','','','','MenuH2L','images/plus.gif','images/minus.gif');", html)
        Assert.Contains("h7cfp8v5('MenuH1','MenuH1I3','BelleviaItem','BelleviaItemOver','','','','','','','MenuH1I3S');", html)
        Assert.Contains("h7cfp8v5('MenuH2','MenuH2I1','BelleviaItem','BelleviaItemOver','MenuH2I1L','images/mail.gif','images/mail-over.gif');", html)
    End Sub

    <Fact>
    Public Sub PanelSourceFromApplicationRootOrUrl()
        Assert.Contains("<TD nowrap>Products</TD>", Site.Render("FromRoot", Panel("PanelSource=""~/menu.xml""")))
        ' An absolute file URI built from the site folder checks that PanelSource accepts a URL as
        ' well as a path.
        Dim url As String = New Uri(Path.Combine(Site.Folder, "menu.xml")).AbsoluteUri
        Assert.Contains("<TD nowrap>Products</TD>", Site.Render("FromUrl", Panel("PanelSource=""" & url & """")))
    End Sub

    <Fact>
    Public Sub StylesheetLinkedOrGivenAsText()
        Dim linked As String = Site.Render("CssLinked", Panel("PanelSource=""menu.xml"" EmbedCssFile=""False"""))
        ' With EmbedCssFile False the page loads the stylesheet through a script call instead of
        ' embedding its rules.
        Assert.Contains("document.createStyleSheet(""/BelleviaPanelBuilder/BelleviaPanelStyles.css"");}", linked)
        Assert.DoesNotContain(".BelleviaItemOver {", linked)
        ' CssFile names a missing file, yet the panel still renders because PanelCssText gives the
        ' rules; NoticeInPlaceOfPanel shows that the same CssFile alone yields a notice.
        Dim text As String = Site.Render("CssText", Panel("PanelSource=""menu.xml"" CssFile=""~/none.css"" PanelCssText="".Own { color: red; }"""))
        Assert.Contains("<style type=""text/css"">" & Environment.NewLine & ".Own { color: red; }", text)
        Assert.Contains("<DIV id=Menu ", text)
    End Sub

    <Fact>
    Public Sub PanelFromXmlString()
        ' The third argument names the code class, which sets the XML source in code before Load.
        Dim html As String = Site.Render("FromString", Panel(""), "XmlStringPage")
        Assert.Contains("<TD nowrap>Alpha</TD>", html)
        Assert.Contains("onclick=""document.location.href='beta.aspx';"">", html)
    End Sub

    <Fact>
    Public Sub PanelFromDataSet()
        Dim html As String = Site.Render("FromDataSet", Panel(""), "DataSetPage")
        Assert.Contains("<TD nowrap>Catalog</TD>", html)
        ' Books comes before Music & Film because of their SortOrder values 1 and 2; the ampersand
        ' is written unencoded.
        Assert.True(html.IndexOf("<TD nowrap>Books</TD>") < html.IndexOf("<TD nowrap>Music & Film</TD>"))
        Assert.Contains("<b>Open</b> daily", html)
        ' The group row's Display reaches the header, and the panel row's GroupSpacing the page.
        Assert.Contains("n74P882p('Menu','MenuH1','MenuH1G','BelleviaGroupHeader','BelleviaGroupHeaderOpen');", html)
        Assert.Contains("'MenuD', '','','','','true','4');", html)
    End Sub

    <Fact>
    Public Sub NoticeInPlaceOfPanel()
        ' Each key is an attribute set and each value the notice shown in place of the panel: a
        ' missing file, an empty one, a script folder without the scripts, and a missing
        ' stylesheet.
        Dim cases As New Dictionary(Of String, String) From {
            {"PanelSource=""nothere.xml""", "Panel source XML cannot be loaded."},
            {"PanelSource=""empty.xml""", "Panel source XML is empty."},
            {"PanelSource=""menu.xml"" ScriptPath=""~/noscripts/""", "Panel script files not found."},
            {"PanelSource=""menu.xml"" CssFile=""~/none.css""", "Panel css file not found."}}
        ' The counter gives each case a page name of its own.
        Dim i As Integer
        For Each notice As KeyValuePair(Of String, String) In cases
            i += 1
            Dim html As String = Site.Render("Notice" & i, Panel(notice.Key))
            ' The pattern lets other style entries sit around color:red, so only the position
            ' prefix, the red colour and the message text are fixed.
            Assert.Matches("<DIV style='position:relative;left:0;top:0;[^']* color:red;[^']*'>" & notice.Value & "</DIV>", html)
            Assert.DoesNotContain("<DIV id=Menu ", html)
        Next
    End Sub

    <Fact>
    Public Sub PathHighlightedFromPageOrSelectedItem()
        Dim markup As String = Panel("PanelSource=""menu.xml"" HighlightPath=""True""")
        Site.WritePage("gadgets", markup)
        Dim selected As String = "class=BelleviaItemSelect id=MenuH1I2 onmouseover=""u36r2G4X('MenuH1I2');"" onmouseout=""a5vxi5n2('MenuH1I2');"">"
        ' Requested with id=3, the page matches the item whose URL is gadgets.aspx?id=3, so
        ' MenuH1I2 gets the select class and loses its onclick.
        Dim page As String = Site.Host("/").Request("gadgets.aspx", "id=3", Site.Chromium, Nothing)
        Assert.Contains(selected, page)
        Assert.Contains("<DIV id=MenuH1 class=BelleviaGroupHeaderSelect", page)
        ' With id=4 no item matches, so by default the query is part of the match.
        Assert.DoesNotContain("BelleviaItemSelect id", Site.Host("/").Request("gadgets.aspx", "id=4", Site.Chromium, Nothing))
        ' MatchPathOnly compares the path alone, so widgets.aspx with an unrelated x=1 query still
        ' selects MenuH1I1.
        Site.WritePage("widgets", Panel("PanelSource=""menu.xml"" HighlightPath=""True"" PathFindingMethod=""MatchPathOnly"""))
        Assert.Contains("class=BelleviaItemSelect id=MenuH1I1 ", Site.Host("/").Request("widgets.aspx", "x=1", Site.Chromium, Nothing))

        ' A selected item in an initially closed group opens it; with DisableSelectedItem off it keeps its click.
        Dim chosen As String = Site.Render("Selected", Panel("PanelSource=""menu.xml"" HighlightPath=""True"" SelectedItemID=""i4"" DisableSelectedItem=""False"""))
        ' Both header class arguments become BelleviaGroupHeaderSelect, and a trailing 'true' is
        ' added compared with the plain header call in PanelFromXmlFile.
        Assert.Contains("n74P882p('Menu','MenuH2','MenuH2G','BelleviaGroupHeaderSelect','BelleviaGroupHeaderSelect','','','','MenuH2L','images/plus.gif','images/minus.gif','','','','true');", chosen)
        ' The selected item keeps its onclick only because DisableSelectedItem is False; in the
        ' gadgets request the selected item had none.
        Assert.Contains("class=BelleviaItemSelect id=MenuH2I1 onmouseover=""u36r2G4X('MenuH2I1');"" onmouseout=""a5vxi5n2('MenuH2I1');"" onclick=""document.location.href='contact.aspx';"">", chosen)
    End Sub

    <Fact>
    Public Sub ItemsShownToAllowedUsers()
        ' With no current user, the restricted Secret item is shown as well.
        Assert.Contains(">Secret<", Site.Render("UserNone", Panel("PanelSource=""menu.xml""")))
        Assert.DoesNotContain(">Secret<", Site.Render("UserCarol", Panel("PanelSource=""menu.xml"" CurrentUser=""carol""")))
        ' The name still matches with a leading space and in upper case.
        Assert.Contains(">Secret<", Site.Render("UserBob", Panel("PanelSource=""menu.xml"" CurrentUser="" BOB""")))
        ' The session key is filled from the user query value by SessionUserPage, so each request
        ' below runs as a different user.
        Site.WritePage("UserSession", Panel("PanelSource=""menu.xml"" CurrentUserSessionVar=""user"""), "SessionUserPage")
        Assert.DoesNotContain(">Secret<", Site.Host("/").Request("UserSession.aspx", "user=carol", Site.Chromium, Nothing))
        Assert.Contains(">Secret<", Site.Host("/").Request("UserSession.aspx", "user=alice", Site.Chromium, Nothing))
    End Sub

    <Fact>
    Public Sub ItemActions()
        ' BaseURL is prefixed to relative item URLs, while a URL starting with ~/ becomes
        ' root-relative without it.
        Dim html As String = Site.Render("Actions", Panel("PanelSource=""menu.xml"" BaseURL=""http://shop.example"""))
        Assert.Contains("onclick=""document.location.href='http://shop.example/widgets.aspx';"">", html)
        Assert.Contains("onclick=""document.location.href='/sprockets.aspx';"">", html)
        ' An item with a post-back value runs its own script text first, then posts back to Menu
        ' with argument order.
        Assert.Contains("onclick=""track();__doPostBack('Menu','order');"">", html)
        ' An item with a target window gets an empty anchor, and its onclick clicks that anchor so
        ' the target applies.
        Assert.Contains("<a id=MenuH1I6_a href='http://shop.example/help.aspx' target='_blank'></a>", html)
        Assert.Contains("onclick=""MenuH1I6_a.click();"">", html)
        ' TargetFrame gives plain link items the same anchor, with the frame name as target.
        Dim framed As String = Site.Render("Framed", Panel("PanelSource=""menu.xml"" TargetFrame=""main"""))
        Assert.Contains("<a id=MenuH1I1_a href='widgets.aspx' target='main'></a>", framed)
        Assert.Contains("onclick=""MenuH1I1_a.click();"">", framed)
    End Sub

    <Fact>
    Public Sub PostBackValueRaisesClick()
        Dim page As String = Site.WritePage("Click", Panel("PanelSource=""menu.xml"""), "ClickPage")
        ' The posted form fields make Menu the event target with argument order, which raises
        ' Click on ClickPage.
        Dim html As String = Site.Host("/").Request(page, "", Site.Chromium, "__EVENTTARGET=Menu&__EVENTARGUMENT=order")
        Assert.Contains("<span id=""Result"">Clicked:order</span>", html)
    End Sub

    <Fact>
    Public Sub ServerControlShownInsideItem()
        ' The Label is the panel's child content; the order checks place its span between the Help
        ' and Support items.
        Dim html As String = Site.Render("Control", Panel("PanelSource=""menu.xml""", "<asp:Label id=""Search"" runat=""server"" Text=""FindMe"" />"))
        Assert.True(html.IndexOf(">Help<") < html.IndexOf("<span id=""Search"">FindMe</span>"))
        Assert.True(html.IndexOf("<span id=""Search"">FindMe</span>") < html.IndexOf(">Support<"))
    End Sub

    <Fact>
    Public Sub PanelSettingsWrittenIntoPage()
        Dim settings As String = "PanelSource=""menu.xml"" AutoScrollVertical=""True"" GroupSlip=""True"" MultiGroupOpen=""False"" GroupHeight=""120px"" GroupSpacing=""5"" ShowHide=""True"" ShowHidePosition=""Right"" PanelSlip=""True"""
        Dim html As String = Site.Render("Settings", Panel(settings))
        ' The settings reach the page-level call by position, among them spacing '5', height
        ' '120px', the MenuSH id and 'r' for Right; values such as 300 and 20 are not set by these
        ' attributes.
        Assert.Contains("yyI8VzLq('Menu','','true','300','20','2','MenuD', '','true','20','2','','5','','','','120px','','MenuSH','r',300,300,20,2);", html)
        ' With these settings the panel starts at left:-1000 instead of left:0.
        Assert.Contains("<DIV id=Menu class=BelleviaPanel style='position:relative; left:-1000;top:0;width:100;'>", html)
        Assert.Contains("<TABLE id=MenuSH class=BelleviaGroupHeader border=0 cellpadding=0 cellspacing=0 onmouseover=""RYc5pYff('MenuSH','BelleviaGroupHeader');Qcloy2e8('Menu');"" onmouseout=""RYc5pYff('MenuSH','BelleviaGroupHeader');KwfItwy6('Menu');"">", html)
        ' Group 2 starts closed with display:none and, with GroupHeight and AutoScrollVertical,
        ' gets a fixed 120px height and overflow:auto.
        Assert.Contains("<DIV id=MenuH2G class=BelleviaGroup style='display:none;position:relative;overflow:auto;height:120px;width:100;'>", html)
        Assert.Contains("PakMxbc7('Menu');", html)

        ' AutoFillFrame makes the outer element a TABLE with pixel offsets, and the page call then
        ' has no MenuSH show-hide header despite ShowHide.
        Dim filled As String = Site.Render("Filled", Panel("PanelSource=""menu.xml"" AutoFillFrame=""True"" ShowHide=""True"""))
        Assert.Contains("<TABLE id=Menu class=BelleviaPanel style='position:relative;left:0px;top:0px;'", filled)
        Assert.Contains("yyI8VzLq('Menu','','','','','','MenuD', 'true','','','','','10');", filled)

        ' Group drag, client persistence, overlay, marquee and filters are for Internet Explorer 5 and later only.
        Dim ie As String = "PanelSource=""effects.xml"" GroupDrag=""True"" ClientPersistence=""True"" PanelOverlay=""True"""
        ' The same attributes are rendered once with an Internet Explorer 6 user agent and once
        ' with the default one, and only the first gets these features.
        Dim explorer As String = Site.Render("Explorer", Panel(ie), userAgent:=Site.InternetExplorer6)
        Assert.Contains("onmousedown=""X9hkv9k6('Menu','MenuH1');"">", explorer)
        ' ClientPersistence adds a hidden input whose id, Menu_Layout, is then passed to the page
        ' call.
        Assert.Contains("<INPUT type=hidden class=Menu_UserData id=Menu_Layout>", explorer)
        Assert.Contains("'true','Menu_Layout','true','','true');", explorer)
        Assert.Contains("Z2jmx2m7('Menu');", explorer)
        Assert.Contains("<MARQUEE id=Marquee_MenuH1G onmouseover=""VGQSDhIy('Marquee_MenuH1G', 0)"" onmouseout=""VGQSDhIy('Marquee_MenuH1G', 6)"" BEHAVIOR=Scroll", explorer)
        Assert.Contains("document.all.MenuH1G.style.filter=""progid:DXImageTransform.Microsoft.Alpha(Style=0,Opacity=50) "";", explorer)
        Dim other As String = Site.Render("NotExplorer", Panel(ie))
        Assert.DoesNotContain("X9hkv9k6", other)
        Assert.DoesNotContain("Z2jmx2m7", other)
        Assert.DoesNotContain("MARQUEE", other)
        Assert.DoesNotContain("style.filter", other)
    End Sub

    <Fact>
    Public Sub TildeAtApplicationRootAndBelowIt()
        ' Every ~/ path, ImagePath included, is resolved against the application path the host
        ' runs under.
        Dim markup As String = Panel("PanelSource=""menu.xml"" ScriptPath=""~/BelleviaPanelBuilder/Scripts"" CssFile=""~/BelleviaPanelBuilder/BelleviaPanelStyles.css"" EmbedCssFile=""False"" ImagePath=""~/""")
        Dim page As String = Site.WritePage("Tilde", markup)
        Dim root As String = Site.Host("/").Request(page, "", Site.Chromium, Nothing)
        Assert.Contains("SRC=""/BelleviaPanelBuilder/Scripts/BelleviaPanelScriptLoader.js""", root)
        Assert.Contains("document.location.href='/sprockets.aspx';", root)
        Assert.Contains("document.createStyleSheet(""/BelleviaPanelBuilder/BelleviaPanelStyles.css"");", root)
        Assert.Contains("src='/minus.gif'", root)
        ' The same page under a host rooted at /app must put /app before each resolved path.
        Dim below As String = Site.Host("/app").Request(page, "", Site.Chromium, Nothing)

        Assert.Contains("SRC=""/app/BelleviaPanelBuilder/Scripts/BelleviaPanelScriptLoader.js""", below)
        Assert.Contains("document.location.href='/app/sprockets.aspx';", below)
        Assert.Contains("document.createStyleSheet(""/app/BelleviaPanelBuilder/BelleviaPanelStyles.css"");", below)
        Assert.Contains("src='/app/minus.gif'", below)
    End Sub

    <Fact>
    Public Sub PlaceholderAtDesignTime()
        Dim writer As New StringWriter
        ' Rendered outside any page request, the control writes only one placeholder DIV with its
        ' name in place of the panel, as the anchored pattern requires.
        Dim control As New UltimatePanel With {.PanelSource = "menu.xml"}
        control.RenderControl(New HtmlTextWriter(writer))
        Assert.Matches("^<DIV style='[^']*'>Bellevia&#8482; UltimatePanel</DIV>$", writer.ToString)
    End Sub

End Class
