' Hosts a web browser control that fills the form. When the form closes, three input values are
' read from the loaded page into text boxes, and the user must confirm before the window goes
' away. Each page that finishes loading has its body set to scroll.
Partial Public Class PanelBuilder

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            ' A lookup failure, such as a missing element, is shown to the user but does not skip
            ' the close confirmation below.
            txtPanelFile.Text = wb.Document.getElementById("BrowseText").getAttribute("value")
            txtConnStr.Text = wb.Document.getElementById("txtConnStr").getAttribute("value")
            txtPanelID.Text = wb.Document.getElementById("txtPanelID").getAttribute("value")
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        If MessageBox.Show("Please make sure you saved your current panel before closing PanelBuilder." & Environment.NewLine & _
                            "         Press OK to continue, or Cancel to stay on the current page.", "Close PanelBuilder", _
                            MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Cancel Then
            e.Cancel = True
        End If
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        wb.Width = Me.Width - 8
        wb.Height = Me.Height - 28
    End Sub

    Private Sub wb_DocumentComplete(ByVal sender As Object, ByVal e As AxSHDocVw.DWebBrowserEvents2_DocumentCompleteEvent) Handles wb.DocumentComplete
        wb.Document.body.style.overflow = "scroll"
    End Sub
End Class
