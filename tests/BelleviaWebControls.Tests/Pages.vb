Imports System.Data

' Code of the pages that the tests write; ASP.NET joins each to its page by the Inherits attribute.

Public Class ClickPage
    Inherits Page

    ''' <summary>
    ''' WithEvents lets Handles wire Menu_Click to the panel that ASP.NET assigns from the markup's
    ''' id Menu.
    ''' </summary>
    Protected WithEvents Menu As UltimatePanel
    Protected Result As Label

    Private Sub Menu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu.Click
        ' The arguments are cast to PanelClickEventArgs, so a post back with argument order shows
        ' Clicked:order.
        Result.Text = "Clicked:" & CType(e, PanelClickEventArgs).PostBackValue
    End Sub
End Class

Public Class XmlStringPage
    Inherits Page

    Protected Menu As UltimatePanel

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Set before MyBase.OnLoad raises Load; the Group nested in item a makes Beta a child of
        ' Alpha.
        Menu.PanelSourceXml = "<Panel><Group><Item ID='a' Caption='Alpha'><Group><Item ID='b' Caption='Beta' URL='beta.aspx' /></Group></Item></Group></Panel>"
        MyBase.OnLoad(e)
    End Sub
End Class

Public Class DataSetPage
    Inherits Page

    Protected Menu As UltimatePanel

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim data As New DataSet
        ' Three tables linked by ID values: each group and item row names panel 1 in PanelID, and
        ' an item names its group or its parent item.
        Dim panel As DataTable = data.Tables.Add("BelleviaPanel")
        panel.Columns.Add("ID")
        panel.Columns.Add("GroupSpacing")
        panel.Rows.Add("1", "4")
        Dim group As DataTable = data.Tables.Add("BelleviaPanelGroup")
        group.Columns.Add("ID")
        group.Columns.Add("PanelID")
        group.Columns.Add("Display")
        group.Columns.Add("HtmlContent")
        ' Nothing leaves a cell null, so grp has no HtmlContent and note has no Display.
        group.Rows.Add("grp", "1", "InitiallyClosed", Nothing)
        group.Rows.Add("note", "1", Nothing, "<b>Open</b> daily")
        Dim item As DataTable = data.Tables.Add("BelleviaPanelItem")
        For Each column As String In New String() {"ID", "PanelID", "GroupID", "ParentItemID", "SortOrder", "Caption", "URL"}
            item.Columns.Add(column)
        Next
        ' Top-level items give PanelRoot as parent; Books and Music name top, and their SortOrder
        ' values 1 and 2 set their order.
        item.Rows.Add("top", "1", "grp", "PanelRoot", "1", "Catalog", Nothing)
        item.Rows.Add("books", "1", Nothing, "top", "1", "Books", "books.aspx")
        item.Rows.Add("music", "1", Nothing, "top", "2", "Music & Film", "music.aspx")
        item.Rows.Add("news", "1", "note", "PanelRoot", "2", "News", Nothing)
        Menu.DataSource = data
        MyBase.OnLoad(e)
    End Sub
End Class

Public Class SessionUserPage
    Inherits Page

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Fills the session key that the panel's CurrentUserSessionVar names, so each request sets
        ' its own user.
        Session("user") = Request.QueryString("user")
        MyBase.OnLoad(e)
    End Sub
End Class

Public Class NavigationPage
    Inherits Page

    Protected Menu As UltimatePanel
    Protected Result As Label

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' The second call's separator ' / ' and two True flags give the form whose last step is a
        ' link.
        Result.Text = "[" & Menu.GetNavigationPath(" > ") & "][" & Menu.GetNavigationPath(" / ", True, True) & "]"
        MyBase.OnLoad(e)
    End Sub
End Class
