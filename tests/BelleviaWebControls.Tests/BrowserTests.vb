' The client script in headless Chromium, on markup that the control rendered in ASP.NET.
Public Class BrowserTests

    ''' <summary>
    ''' Renders the page, saves it beside the client files with the given script at the end of its
    ''' body, and returns the text that the script leaves in the element with id "result".
    ''' </summary>
    Private Shared Function RunInChromium(ByVal name As String, ByVal body As String, ByVal script As String, Optional ByVal userAgent As String = Site.Chromium) As String
        Dim page As String = Path.Combine(Site.Folder, name & ".html")
        ' The user agent only shapes the server render; Chromium then runs that markup with its
        ' own agent. Every closing body tag gets the result element and the script.
        File.WriteAllText(page, Site.Render(name, body, userAgent:=userAgent).Replace(
"</body>", "<pre id=""result""></pre><script>" & script & "</script></body>"))
        ' A new profile per run keeps localStorage from an earlier run out of the second test,
        ' which expects Menu_Layout to be written fresh.
        Dim profile As String = Path.Combine(Path.GetTempPath(), "chromium-" & Guid.NewGuid.ToString("N"))
        ' The virtual time budget lets the second test's 1000 ms setTimeout fire before --dump-dom
        ' prints the page as scripts left it.
        Dim start As New Diagnostics.ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --disable-quic --no-first-run --disable-background-networking --disable-component-update --disable-sync --user-data-dir=" & profile & " --virtual-time-budget=3000 --dump-dom " & New Uri(page).AbsoluteUri) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Dim dom As String
        Using chromium As Diagnostics.Process = Diagnostics.Process.Start(start)
            ' Reading all output before WaitForExit keeps a full pipe from blocking Chromium while
            ' the test waits for it to end.
            dom = chromium.StandardOutput.ReadToEnd()
            chromium.WaitForExit()
        End Using
        Directory.Delete(profile, True)
        ' The result holds no markup, so [^<]* takes all of it; with no match the test gets an
        ' empty string and its assertion fails.
        Return Text.RegularExpressions.Regex.Match(dom, "<pre id=""result"">([^<]*)</pre>").Groups(1).Value
    End Function

    <Fact>
    Public Sub GroupsItemsAndSubgroupsAnswerTheMouseAndKeys()
        ' Ids come from the control id Menu: H1 and H2 are group headers, G suffixes their bodies,
        ' L the header image, I3 an item and I3S its subgroup.
        Dim script As String = "
var out = [];
function group(id) { return document.getElementById(id).className + ':' + document.getElementById(id + 'G').style.display; }
out.push(group('MenuH1'), group('MenuH2'));
document.getElementById('MenuH2').click();
out.push(group('MenuH1'), group('MenuH2'), document.getElementById('MenuH2L').src.split('/').pop());
document.getElementById('MenuH2').click();
out.push(group('MenuH2'));
document.dispatchEvent(new KeyboardEvent('keydown', { key: 'p', altKey: true }));
out.push(group('MenuH1'));
var item = document.getElementById('MenuH1I1');
item.dispatchEvent(new MouseEvent('mouseover'));
out.push(item.className);
item.dispatchEvent(new MouseEvent('mouseout'));
out.push(item.className);
out.push(document.getElementById('MenuH1I3S').style.display);
document.getElementById('MenuH1I3').click();
out.push(document.getElementById('MenuH1I3S').style.display);
document.getElementById('result').textContent = out.join(' ');"
        ' MultiGroupOpen False makes opening MenuH2 close MenuH1; SubgroupInitiallyOpen False
        ' leaves MenuH1I3S hidden until its item is clicked.
        Dim result As String = RunInChromium("Browser", "<bv:UltimatePanel id=""Menu"" runat=""server"" PanelSource=""menu.xml"" ScriptPath=""BelleviaPanelBuilder/Scripts/"" MultiGroupOpen=""False"" SubgroupInitiallyOpen=""False"" />", script)
        ' Read in order: MenuH1 open and MenuH2 shut; one click swaps them and shows minus.gif; a
        ' second shuts MenuH2; Alt+P reopens MenuH1; hover and leave toggle the item class; the
        ' subgroup goes from none to block.
        Assert.Equal("BelleviaGroupHeaderOpen:block BelleviaGroupHeader:none " &
                     "BelleviaGroupHeader:none BelleviaGroupHeaderOpen:block minus.gif " &
                     "BelleviaGroupHeader:none " &
                     "BelleviaGroupHeaderOpen:block " &
                     "BelleviaItemOver BelleviaItem none block", result)
    End Sub

    <Fact>
    Public Sub ShowHideDragSlipPersistenceAndMarqueeForInternetExplorer()
        ' A child without an id is pushed as '-'. Right after Alt+P, MenuH1G is still block with
        ' an inline height while its slip runs; after a second it is none.
        Dim script As String = "
var out = [];
function rect(id) { return document.getElementById(id).getBoundingClientRect(); }
function mouse(id, type, y) { document.getElementById(id).dispatchEvent(new MouseEvent(type, { bubbles: true, clientY: y })); }
var w = document.documentElement.clientWidth;
out.push(document.getElementById('Menu').style.zIndex, Math.round(rect('MenuSH').left) === 0 && rect('MenuD').right <= 0, Math.round(rect('RightSH').right) === w && Math.round(rect('RightD').left) >= w);
document.getElementById('MenuSH').click();
document.getElementById('RightSH').click();
out.push(Math.round(document.querySelector('#Menu table').getBoundingClientRect().left), Math.round(w - document.querySelector('#Right table').getBoundingClientRect().right));
mouse('MenuH2', 'mousedown', rect('MenuH2').top + 2);
mouse('MenuH2', 'mousemove', rect('MenuH1').top + 1);
mouse('MenuH2', 'mouseup', rect('MenuH1').top + 1);
var order = [];
for (var i = 0; i < document.getElementById('MenuD').children.length; i++) order.push(document.getElementById('MenuD').children[i].id || '-');
out.push(order.join(','));
var marquee = document.getElementById('Marquee_MenuH2G');
marquee.dispatchEvent(new MouseEvent('mouseover'));
out.push(marquee.scrollAmount);
document.dispatchEvent(new KeyboardEvent('keydown', { key: 'p', altKey: true }));
out.push(document.getElementById('MenuH1G').style.display, document.getElementById('MenuH1G').style.height !== '');
setTimeout(function () {
  out.push(document.getElementById('MenuH1G').style.display, document.getElementById('MenuH1G').style.height, localStorage.getItem('Menu_Layout'));
  localStorage.setItem('Menu_Layout', 'MenuH1=1,MenuH2=1');
  Z2jmx2m7('Menu');
  out.push(document.getElementById('MenuH1G').style.display, document.getElementById('MenuH2G').style.display);
  document.getElementById('result').textContent = out.join(' ');
}, 1000);"
        Dim settings As String = "PanelSource=""menu.xml"" ScriptPath=""BelleviaPanelBuilder/Scripts/"" ShowHide=""True"" ShowHideOnClick=""True"" GroupSlip=""True"" GroupDrag=""True"" ClientPersistence=""True"" PanelOverlay=""True"" GroupHeight=""60px"""
        ' The Right panel sits on the right edge, so its handle is measured against the viewport
        ' width w.
        Dim result As String = RunInChromium("BrowserExplorer", "<bv:UltimatePanel id=""Menu"" runat=""server"" " & settings & " /><bv:UltimatePanel id=""Right"" runat=""server"" PanelSource=""effects.xml"" ScriptPath=""BelleviaPanelBuilder/Scripts/"" ShowHide=""True"" ShowHideOnClick=""True"" ShowHidePosition=""Right"" /><div style=""height:2000px""></div>", script, Site.InternetExplorer6)
        ' Read in order: z-index 1000; both handles on their edges with bodies off screen; both
        ' tables flush after clicking; MenuH2 dragged above MenuH1; marquee at 0 on hover; slip
        ' under way, then done at 60px with both groups stored as 0; a stored layout of 1s gives
        ' block for both groups.
        Assert.Equal("1000 true true 0 0 MenuH2,MenuH2G,-,MenuH1,MenuH1G 0 block true none 60px MenuH1=0,MenuH2=0 block block", result)
    End Sub


End Class
