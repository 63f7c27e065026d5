''' <summary>
''' Fills one label with the panel's navigation path on every page load, and another with the
''' postback value of each panel click.
''' </summary>
Public Class DefaultPage
    Inherits Page

    Protected WithEvents Panel1 As UltimatePanel
    Protected Clicked As Label
    Protected NavigationPath As Label

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        NavigationPath.Text = Panel1.GetNavigationPath(" > ")
    End Sub

    Private Sub Panel1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Panel1.Click
        ' CType throws InvalidCastException unless the event arguments are PanelClickEventArgs.
        Clicked.Text = CType(e, PanelClickEventArgs).PostBackValue
    End Sub
End Class
