Imports System.ComponentModel.Design
Imports System.Windows.Forms

' Windows Forms: these need an X display (xvfb-run).
Public Class DesignerTests

    ''' <summary>
    ''' Runs the action and clicks the given button on each message box that it opens; returns the
    ''' boxes' captions.
    ''' </summary>
    Private Shared Function AnsweringMessageBoxes(ByVal button As String, ByVal action As Action) As List(Of String)
        Dim captions As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms
                    For Each control As Control In box.Controls
                        If TypeOf control Is Button AndAlso control.Text = button AndAlso Not TypeOf box Is PanelBuilder Then
                            captions.Add(box.Text)
                            CType(control, Button).PerformClick()
                            Return
                        End If
                    Next
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return captions
    End Function

    <Fact>
    Public Sub PanelBuilderVerbStopsWithoutVisualStudio()
        ' Mono does not implement ControlDesigner's constructor, so the designer is made without it.
        Dim designer As UltimatePanelDesigner = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(UltimatePanelDesigner)), UltimatePanelDesigner)
        Dim verb As DesignerVerb = designer.Verbs(0)

        Assert.Equal("Bellevia PanelB&uilder...", verb.Text)
        ' The dialog is created, and the verb reports that no Visual Studio is running.
        Assert.Equal({"Bellevia PanelBuilder"}, AnsweringMessageBoxes("OK", AddressOf verb.Invoke))
    End Sub

    <Fact>
    Public Sub PanelBuilderDialog()
        Dim page As String = Path.Combine(Path.GetTempPath(), "panelbuilder-" & Guid.NewGuid.ToString("N") & ".html")
        File.WriteAllText(page, "<html><body><input id=""BrowseText"" value=""/menus/a.xml""><input id=""txtConnStr"" value=""Provider=X""><input id=""txtPanelID"" value=""7""></body></html>")
        Using dialog As New PanelBuilder
            dialog.wb.Navigate2(New Uri(page).AbsoluteUri)
            Assert.Equal("scroll", dialog.wb.Document.body.style.overflow)
            dialog.WindowState = FormWindowState.Normal
            dialog.Size = New Drawing.Size(500, 400)
            Assert.Equal(New Drawing.Size(492, 372), dialog.wb.Size)

            ' Closing copies the page's values and asks first: Cancel keeps the dialog open, OK closes it.
            dialog.Show()
            Assert.Equal({"Close PanelBuilder"}, AnsweringMessageBoxes("Cancel", AddressOf dialog.Close))
            Assert.True(dialog.Visible)
            Assert.Equal({"/menus/a.xml", "Provider=X", "7"}, {dialog.txtPanelFile.Text, dialog.txtConnStr.Text, dialog.txtPanelID.Text})
            Assert.Equal({"Close PanelBuilder"}, AnsweringMessageBoxes("OK", AddressOf dialog.Close))
            Assert.False(dialog.Visible)
        End Using
        File.Delete(page)
    End Sub

End Class
