' Defines a web control whose settings are kept in view state and whose panel structure is written
' as XML into PanelSourceXml. DataBind takes the XML from a DataSet. If none has been assigned, it
' first fills one through OleDb from three tables using DatabaseConnStr and DatabasePanelID. It
' then writes a Panel element from the first panel row and hands off to the recursive
' CreateItemXML. CreateItemXML nests Group and Item elements by following ParentItemID links from
' the root key "PanelRoot". On postback, the event argument string is wrapped in
' PanelClickEventArgs and raised through the Click event.
Imports System, System.Web.UI, System.Web.UI.WebControls
Imports System.ComponentModel, System.Drawing.Design
Imports System.Web.UI.Design.WebControls
Imports System.Web.UI.Design, System.Collections.Specialized
Imports System.Text, System.Text.RegularExpressions
Imports System.Data.OleDb

#Region "UltimatePanel Class"
'*************************************************************
'UltimatePanel Class
'*************************************************************
<DefaultProperty("PanelSource"), ParseChildren(False), Description("Bellevia UltimatePanel for ASP.NET"), _
LicenseProvider(GetType(UltimateLicenseProvider)), _
ToolboxData("<{0}:UltimatePanel Bitmap=""UltimatePanel.bmp"" runat=server></{0}:UltimatePanel>"), Designer(GetType(UltimatePanelDesigner))> _
Partial Public Class UltimatePanel : Inherits WebControl : Implements IPostBackEventHandler

#Region " Private Variables "

#Region "   Panel "
    '*********************************************************************
    'UltimatePanel Private Variables
    '*********************************************************************
    Private _panelCssText, _panelScriptPath, _panelImagePath, _panelCssFile, _
            _panelEmbedCssFile, _panelBaseURL, _panelCurrentUser, _
            _panelCurrentUserSessionVar, _panelTargetFrame, _panelHighlightPath, _
            _panelPathFindingMethod, _panelSelectedItemID, _panelDisableSelectedItem, _
            _panelAutoScrollHorizontal, _panelAutoScrollVertical, _panelAutoScrollTimeout, _
            _panelSmoothTimeout, _panelSmoothIncrement, _panelClientPersistence, _
            _panelMultiGroupOpen, _panelGroupDrag As String
#End Region

#Region "   PanelGroup "
    '*********************************************************************
    'UltimatePanelGroup Private Variables
    '*********************************************************************
    Private _panelAutoFillFrame, _panelGroupSlip, _panelGroupSlipTimeout, _panelGroupSlipIncrement As String
    Private _panelShowHide, _panelShowHideOnClick, _panelShowHidePosition, _panelShowTimeout, _panelHideTimeout As String
    Private _panelPanelSlip, _panelPanelSlipTimeout, _panelPanelSlipIncrement As String
    Private _panelPanelOverlay, _panelPanelWidth As String
    Private _panelGroupHeight, _panelGroupSpacing, _panelSubgroupInitiallyOpen, _panelSubgroupIndentLeft As String
    Private _panelSubgroupExpandOnItemClick As String
    Private _panelPanelCssClass, _panelGroupHeaderCssClass, _panelGroupHeaderOpenCssClass, _panelGroupHeaderSelectCssClass, _
            _panelDisabledGroupHeaderCssClass As String
    Private _panelGroupHeaderWidth, _panelGroupHeaderHeight, _panelGroupHeaderLeftIcon, _
            _panelGroupHeaderLeftIconOpen, _panelGroupHeaderLeftIconWidth,  _
            _panelGroupHeaderRightIcon, _panelGroupHeaderRightIconOpen As String
    Private _panelGroupHeaderRightIconWidth As String
    Private _panelShowHideItemCaption, _panelShowHideItemImage, _panelShowHideItemImageOver, _
            _panelShowHideItemCssClass, _panelShowHideItemOverCssClass, _
            _panelShowHideItemVerticalAlign As String
#End Region

#Region "   PanelItem "
    '*********************************************************************
    'UltimatePanelItem Private Variables
    '*********************************************************************
    Private _panelDefaultGroupCssClass, _panelDefaultDisabledItemCssClass, _panelDefaultItemCssClass, _
            _panelDefaultItemOverCssClass, _panelDefaultItemSelectCssClass, _
            _panelDefaultItemApplyCaptionOnly, _panelDefaultItemNowrap, _
            _panelDefaultItemAlign, _panelDefaultItemOver, _
            _panelDefaultItemWidth, _panelDefaultItemHeight, _
            _panelDefaultLeftIcon, _panelDefaultLeftIconClosed, _panelDefaultLeftIconOpen, _
            _panelDefaultLeftIconOver, _panelDefaultLeftIconSelect, _
            _panelDefaultLeftIconWidth, _
            _panelDefaultRightIcon, _panelDefaultRightIconClosed, _
            _panelDefaultRightIconOpen, _panelDefaultRightIconOver, _
            _panelDefaultRightIconSelect, _
            _panelDefaultRightIconWidth, _
            _panelDefaultAboveIcon, _panelDefaultAboveIconOver, _panelDefaultAboveIconSelect, _
            _panelDefaultAboveIconHeight, _
            _panelDefaultBelowIcon, _panelDefaultBelowIconOver, _panelDefaultBelowIconSelect, _
            _panelDefaultBelowIconHeight As String
#End Region

#Region "   Rendering "
    '*********************************************************************
    'Other Private Variables
    '*********************************************************************
    Private BrowserIE4 As Boolean = False
    Private BrowserIE5p As Boolean = False
    Private BrowserNS As Boolean = False
    Private outStr As New StringBuilder
    Private DefaultValue As New Hashtable
#End Region

#Region "   Default Item "
    '*********************************************************************
    'Variables to hold Folder specific default item properties
    '*********************************************************************
    Private _curPageItemId As String
    Private _curPagePath As String
    Private _navPathAL As New ArrayList
    Private Const MATCH_PATH_AND_QUERY As String = "MatchPathAndQuery"
    Private Const MATCH_PATH_ONLY As String = "MatchPathOnly"
#End Region

#Region "   XML Generation from DB "
    Private _insertGroupStr As New StringBuilder
    Private _insertItemStr As New StringBuilder
    Private _curGroupHeaderId As String
#End Region

#End Region  'End of #region for Private Variables

#Region " Constructor and Events "
    '*************************************************************
    'Click event raised on postback
    '*************************************************************
    Public Event Click As EventHandler

    ''' <summary>
    ''' The default builder address is stored before view state tracking begins, so it acts as an
    ''' initial value and is only written to view state if it is reassigned later in the page life
    ''' cycle.
    ''' </summary>
    Public Sub New()
        Me.PanelBuilder = "http://localhost/BelleviaPanelBuilder/PanelBuilder.aspx"
    End Sub

    ''' <summary>
    ''' Overridable so a derived control can intercept clicks; an override must call the base method
    ''' or the Click event is never raised.
    ''' </summary>
    Protected Overridable Sub OnClick(ByVal e As PanelClickEventArgs)
        RaiseEvent Click(Me, e)
    End Sub

    ''' <summary>
    ''' The raw postback argument string is passed through unchanged; interpreting it is left to
    ''' PanelClickEventArgs and the Click handlers.
    ''' </summary>
    Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        OnClick(New PanelClickEventArgs(eventArgument))
    End Sub
#End Region

#Region " Public Properties "


#Region " Panel Source "

#Region "   DB properties "
    '*************************************************************
    'DB properties
    '*************************************************************
    Dim _dataSource As DataSet
    ''' <summary>
    ''' Declared with Dim at class level, so these are private fields. DataBind sets them, and
    ''' CreateItemXML reads them on every recursive call, so they must be set before CreateItemXML
    ''' runs.
    ''' </summary>
    Dim tblPanel As DataTable
    Dim tblGroup As DataTable
    Dim tblItem As DataTable
    ''' <summary>
    ''' Not shown in the designer. Set this in code before DataBind; it must hold tables named
    ''' BelleviaPanel, BelleviaPanelGroup and BelleviaPanelItem.
    ''' </summary>
    <Description("Dataset to load the panel from."), Browsable(False)> _
    Public Property DataSource() As DataSet
        Get
            Return _dataSource
        End Get
        Set(ByVal Value As DataSet)
            _dataSource = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds PanelSourceXml in two stages: load a DataSet if needed, then serialize it. Comparing
    ''' a Nothing string with "" is true in Visual Basic, so an unset DatabaseConnStr or
    ''' DatabasePanelID counts as empty, and no database load is attempted.
    ''' </summary>
    Public Overrides Sub DataBind()

        If _dataSource Is Nothing And DatabaseConnStr <> "" And DatabasePanelID <> "" Then
            ' OleDb binds parameters by position, not by name, so each query's single "?" receives
            ' the one parameter added on the next line; the parameter names are not matched
            ' against the SQL.
            Dim panelAdapter As New OleDbDataAdapter("SELECT * FROM BelleviaPanel WHERE (ID = ?)", DatabaseConnStr)
            panelAdapter.SelectCommand.Parameters.Add(New OleDbParameter("ID", DatabasePanelID))
            Dim groupAdapter As New OleDbDataAdapter("SELECT * FROM BelleviaPanelGroup WHERE (PanelID = ?)", DatabaseConnStr)
            groupAdapter.SelectCommand.Parameters.Add(New OleDbParameter("PanelID", DatabasePanelID))
            ' Item rows are added to the table in ParentItemID then SortOrder order. The later
            ' filtered Select calls, which give no sort argument, return siblings in that order,
            ' so SortOrder decides the order of Item elements within a Group.
            Dim itemAdapter As New OleDbDataAdapter("SELECT * FROM BelleviaPanelItem WHERE (PanelID = ?) ORDER BY ParentItemID, SortOrder", DatabaseConnStr)
            itemAdapter.SelectCommand.Parameters.Add(New OleDbParameter("PanelID", DatabasePanelID))
            ' Storing the filled set in _dataSource means a second DataBind call skips the queries
            ' and reuses the same tables; assign DataSource Nothing to force a reload.
            _dataSource = New DataSet("UltimatePanel")
            ' Each adapter was built from a connection string, so Fill opens its own connection
            ' and closes it again when done.
            panelAdapter.Fill(_dataSource, "BelleviaPanel")
            groupAdapter.Fill(_dataSource, "BelleviaPanelGroup")
            itemAdapter.Fill(_dataSource, "BelleviaPanelItem")
        End If

        If Not _dataSource Is Nothing Then
            Dim columnHeader As String
            Dim columnValue As String
            Dim certainColumn As DataColumn
            Dim certainRow As DataRow
            Dim mySB As New StringBuilder
            Dim xmlTag As String

            ' Tables(name) gives Nothing for a missing table rather than throwing. Only the panel
            ' table is checked for that case here.
            tblPanel = _dataSource.Tables("BelleviaPanel")
            tblGroup = _dataSource.Tables("BelleviaPanelGroup")
            tblItem = _dataSource.Tables("BelleviaPanelItem")

            ' Without a BelleviaPanel table the method returns and PanelSourceXml is left as it
            ' was.
            If tblPanel Is Nothing Then
                Exit Sub
            Else
                ' Only the first panel row is used. An empty BelleviaPanel table makes this line
                ' throw.
                certainRow = tblPanel.Rows(0)
            End If


            'Add xmltag attribute if exists
            Try
                ' The Try covers a panel table with no xmltag column: reading the missing column
                ' throws, the empty Catch swallows it, and the XML simply starts at the Panel
                ' element.
                If Convert.IsDBNull(certainRow.Item("xmltag")) Then
                    xmlTag = ""
                Else
                    ' The xmltag text is written verbatim, unescaped, on its own line before the
                    ' root element, so it must already be valid markup.
                    xmlTag = certainRow.Item("xmltag")
                End If

                If xmlTag <> "" Then
                    mySB.Append(xmlTag & Environment.NewLine)
                End If
            Catch
            End Try

            'Get the Panel Column Values and create Panel XML
            mySB.Append("<Panel ")
            For Each certainColumn In tblPanel.Columns
                ' Null and empty values are left out. ID and xmltag are excluded, so every other
                ' panel column becomes an attribute with its value, escaped for XML, between
                ' double quotes.
                If Convert.IsDBNull(certainRow.Item(certainColumn)) Then
                    columnValue = ""
                Else
                    columnHeader = certainColumn.ColumnName
                    If columnHeader = "ID" Or columnHeader = "xmltag" Then
                        columnValue = ""
                    Else
                        columnValue = certainRow.Item(certainColumn)
                    End If
                End If

                If columnValue <> "" Then
                    ' For example, a column Width holding 200 appends Width="200" followed by a
                    ' space, and a value containing an ampersand is written as &amp; by
                    ' SecurityElement.Escape.
                    mySB.Append(columnHeader & "=""" & System.Security.SecurityElement.Escape(columnValue) & """ ")
                End If
            Next
            ' A Panel with no usable columns still gets a valid opening tag, "<Panel >", because
            ' the trailing space comes from the literal above.
            mySB.Append(">" & Environment.NewLine)

            'Add the group and item tags to the StringBuilder
            CreateItemXML("PanelRoot", "", mySB)

            mySB.Append("</Panel>")

            ' The result replaces PanelSourceXml. Assigning PanelSource clears it again, so the
            ' later of DataBind and that assignment decides what PanelSourceXml holds.
            PanelSourceXml = mySB.ToString
        End If

    End Sub

    ''' <summary>
    ''' Writes one Group element holding an Item element for each child of parentItemId. The Group's
    ''' attributes come from the group row whose ID is parentGroupId. The method writes nothing at
    ''' all when the item has no children. It calls itself for each child, so nesting depth equals
    ''' the depth of the ParentItemID chain. The links must form a tree, because no visited set is
    ''' kept and an item that is its own ancestor makes the recursion never end.
    ''' </summary>
    Private Sub CreateItemXML(ByVal parentItemId As String, ByVal parentGroupId As String, ByRef sbPanel As StringBuilder)
        Dim columnValue, colName As String
        Dim childItemRow, certainRow As DataRow
        Dim childItemCol, certainColumn As DataColumn
        Dim certainGroupRow As DataRow()
        ' The ID is put inside single quotes in a DataTable filter expression, so the comparison
        ' is done as text against the ParentItemID column.
        Dim childItemRows As DataRow() = tblItem.Select("ParentItemID = '" & parentItemId & "'")

        If childItemRows.Length > 0 Then
            sbPanel.Append("<Group ")
            ' Only the outermost Group carries an empty xmlns. This places it and everything
            ' nested inside it in no namespace, even if the Panel element declared a default one
            ' through a column named xmlns.
            If parentItemId = "PanelRoot" Then sbPanel.Append("xmlns="""" ")

            'Get the group of the item with parentGroupId
            If parentGroupId <> "" Then
                ' An unknown group ID yields no rows, and the Group element is then written
                ' without attributes rather than failing.
                certainGroupRow = tblGroup.Select("ID = '" & parentGroupId & "'")

                If certainGroupRow.Length > 0 Then
                    certainRow = certainGroupRow(0)

                    'Loop through the columns in a group table
                    For Each certainColumn In tblGroup.Columns
                        If Convert.IsDBNull(certainRow.Item(certainColumn)) Then
                            columnValue = ""
                        Else
                            colName = certainColumn.ColumnName
                            ' Group rows drop their own ID and PanelID, so the Group element
                            ' carries only display settings and no key.
                            If colName = "ID" Or colName = "PanelID" Then
                                columnValue = ""
                            Else
                                columnValue = certainRow.Item(certainColumn)
                            End If
                        End If

                        If columnValue <> "" Then
                            sbPanel.Append(colName & "=""" & System.Security.SecurityElement.Escape(columnValue) & """ ")
                        End If
                    Next

                End If

            End If

            sbPanel.Append(">" & Environment.NewLine)

            For Each childItemRow In childItemRows
                sbPanel.Append("<Item ")

                'Loop through the columns in an item table
                For Each childItemCol In tblItem.Columns
                    If Convert.IsDBNull(childItemRow.Item(childItemCol)) Then
                        columnValue = ""
                    Else
                        colName = childItemCol.ColumnName
                        ' Unlike groups, items keep their ID as an attribute. Only the linking
                        ' columns PanelID, GroupID and ParentItemID and the ordering column
                        ' SortOrder are dropped, since the XML nesting and element order already
                        ' express them.
                        If colName = "PanelID" Or colName = "GroupID" Or colName = "ParentItemID" Or colName = "SortOrder" Then
                            columnValue = ""
                        Else
                            columnValue = childItemRow.Item(childItemCol)
                        End If
                    End If

                    If columnValue <> "" Then
                        sbPanel.Append(colName & "=""" & System.Security.SecurityElement.Escape(columnValue) & """ ")
                    End If
                Next

                ' No newline follows the Item start tag, so any child Group is written directly
                ' after it.
                sbPanel.Append(">")

                Dim itemId, groupId As String
                ' ID is read without a null check. A DBNull ID fails the conversion to String and
                ' the exception leaves DataBind.
                itemId = childItemRow.Item("ID")
                ' The Try makes an item table without a GroupID column behave as if no item had a
                ' group.
                Try
                    If Convert.IsDBNull(childItemRow.Item("GroupID")) Then
                        groupId = ""
                    Else
                        groupId = childItemRow.Item("GroupID")
                    End If
                Catch
                    groupId = ""
                End Try

                ' Top-level items always receive a Group element even when they have no children,
                ' because they take their settings from it. Nested leaf items fall to the Else
                ' branch, where the recursive call writes nothing. For example, item A under
                ' PanelRoot with GroupID g1 and child B gives Item A containing a Group with g1's
                ' attributes, which in turn contains Item B.
                If parentItemId = "PanelRoot" Then
                    'If parent is PanelRoot then check if a group needs to be created
                    If tblItem.Select("ParentItemID = '" & itemId & "'").Length = 0 Then

                        'No group needs to be created
                        If groupId = "" Then
                            ' With no group assigned, the empty self-closing element still gives
                            ' the top-level item its placeholder Group.
                            sbPanel.Append("<Group/>")
                        Else
                            sbPanel.Append("<Group ")
                            ' The same attribute loop as above is repeated here, because a leaf
                            ' item never reaches the recursive call that would otherwise write its
                            ' group's attributes.
                            certainGroupRow = tblGroup.Select("ID = '" & groupId & "'")

                            If certainGroupRow.Length > 0 Then
                                certainRow = certainGroupRow(0)

                                'Loop through the columns in the group table
                                For Each certainColumn In tblGroup.Columns
                                    If Convert.IsDBNull(certainRow.Item(certainColumn)) Then
                                        columnValue = ""
                                    Else
                                        colName = certainColumn.ColumnName
                                        If colName = "ID" Or colName = "PanelID" Then
                                            columnValue = ""
                                        Else
                                            columnValue = certainRow.Item(certainColumn)
                                        End If
                                    End If

                                    If columnValue <> "" Then
                                        sbPanel.Append(colName & "=""" & System.Security.SecurityElement.Escape(columnValue) & """ ")
                                    End If
                                Next
                            End If


                            ' If the group ID matched no row, this still closes a Group that has
                            ' no attributes.
                            sbPanel.Append("></Group>" & Environment.NewLine)
                        End If

                    Else    'This item is a group
                        ' A top-level item with children recurses, and the recursive call writes
                        ' the item's Group, using groupId for its attributes, around the children.
                        CreateItemXML(itemId, groupId, sbPanel)
                    End If

                Else    'Parent is not PanelRoot

                    ' For a nested item, the recursion writes a Group only if the item has
                    ' children, so nested leaf items end up as empty Item elements.
                    CreateItemXML(itemId, groupId, sbPanel)

                End If

                sbPanel.Append("</Item>")
            Next

            ' The closing tag is written only inside the children check, which keeps every opened
            ' Group balanced.
            sbPanel.Append("</Group>" & Environment.NewLine)

        End If
    End Sub
#End Region

#Region " File properties "
    '*************************************************************
    'PanelBuilder, DatabasePanelID, Source, Script, Image & CSS File
    '*************************************************************
    <Category("Panel Source"), Browsable(True), Description("URL to Bellevia PanelBuilder")> _
    Public Property PanelBuilder() As String
        Get
            ' Every property below stores its value in view state under a key equal to the
            ' property name, so it survives postbacks, and the getter returns Nothing until a
            ' value is assigned.
            Return CType(ViewState("PanelBuilder"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("PanelBuilder") = Value
        End Set
    End Property

    <Category("Panel Source"), Browsable(True), Description("ID of the panel in the BelleviaPanel table in database")> _
    Public Property DatabasePanelID() As String
        Get
            ' DataBind uses this as the single query parameter for all three tables. It must be
            ' non-empty for a database load to happen.
            Return CType(ViewState("DatabasePanelID"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("DatabasePanelID") = Value
        End Set
    End Property

    <Category("Panel Source"), Browsable(True), Description("Connection string to the database that has the panel tables")> _
    Public Property DatabaseConnStr() As String
        Get
            ' Passed unchanged to each OleDbDataAdapter, so it must be an OLE DB connection
            ' string, including its provider.
            Return CType(ViewState("DatabaseConnStr"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("DatabaseConnStr") = Value
        End Set
    End Property

    <Category("Panel Source"), Browsable(True), Description("Source XML File for Bellevia UltimatePanel"), _
    Editor(GetType(System.Web.UI.Design.UrlEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property PanelSource() As String
        Get
            Return CType(ViewState("PanelSource"), String)
        End Get
        Set(ByVal Value As String)
            ' Clearing PanelSourceXml on every assignment, even an assignment of the same path,
            ' discards any XML produced by an earlier DataBind.
            ViewState("PanelSource") = Value
            PanelSourceXml = ""
        End Set
    End Property

    <Category("Panel Source"), Browsable(True), Description("Script Path for Bellevia UltimatePanel")> _
    Public Property ScriptPath() As String
        Get
            Return CType(ViewState("ScriptPath"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("ScriptPath") = Value
        End Set
    End Property

    <Category("Panel Source"), Browsable(True), Description("Image Path for Bellevia UltimatePanel")> _
    Public Property ImagePath() As String
        Get
            Return CType(ViewState("ImagePath"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("ImagePath") = Value
        End Set
    End Property

    <Category("Panel Source"), Browsable(True), Description("Css File for Bellevia UltimatePanel"), _
    Editor(GetType(System.Web.UI.Design.UrlEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CssFile() As String
        Get
            Return CType(ViewState("CssFile"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("CssFile") = Value
        End Set
    End Property

#End Region

#End Region


#Region " Panel Position "
    '*************************************************************
    'Panel Position
    '*************************************************************
    <Category("Panel Position"), Browsable(True), Description("Left Position for Bellevia UltimatePanel")> _
    Public Property Left() As String
        Get
            ' Kept as free text with no unit or number check, so the value is handed on exactly as
            ' entered.
            Return CType(ViewState("Left"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("Left") = Value
        End Set
    End Property

    <Category("Panel Position"), Browsable(True), Description("Top Position for Bellevia UltimatePanel")> _
    Public Property Top() As String
        Get
            Return CType(ViewState("Top"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("Top") = Value
        End Set
    End Property

#End Region


#Region " Panel Functionality "
    '*************************************************************
    'Panel Functionality
    '*************************************************************
    <Category("Panel Functionality"), Browsable(True), Description("Boolean to embed css file for Bellevia UltimatePanel")> _
    Public Property EmbedCssFile() As String
        Get
            ' Typed as String although described as a boolean, so these accessors store whatever
            ' text is assigned without parsing it.
            Return CType(ViewState("EmbedCssFile"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("EmbedCssFile") = Value
        End Set
    End Property

    <Category("Panel Functionality"), Browsable(True), Description("BaseURL to be added as a prefix to every ItemURL")> _
    Public Property BaseURL() As String
        Get
            ' Stored as given; these accessors neither add nor check a trailing separator.
            Return CType(ViewState("BaseURL"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("BaseURL") = Value
        End Set
    End Property

    <Category("Panel Display"), Browsable(True), Description("Current user logged into the system will only see the allowed items")> _
    Public Property CurrentUser() As String
        Get
            Return CType(ViewState("CurrentUser"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("CurrentUser") = Value
        End Set
    End Property

    <Category("Panel Display"), Browsable(True), Description("Session variable that holds the current user logged into the system")> _
    Public Property CurrentUserSessionVar() As String
        Get
            ' Only the name of a session variable is kept here, not the user value itself.
            Return CType(ViewState("CurrentUserSessionVar"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("CurrentUserSessionVar") = Value
        End Set
    End Property

    <Category("Panel Functionality"), Browsable(True), Description("Name of the target frame to open the web forms in")> _
    Public Property TargetFrame() As String
        Get
            Return CType(ViewState("TargetFrame"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("TargetFrame") = Value
        End Set
    End Property

    <Category("Panel Functionality"), Browsable(True), Description("Boolean to highlight the navigation path in Bellevia UltimatePanel")> _
    Public Property HighlightPath() As String
        Get
            Return CType(ViewState("HighlightPath"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("HighlightPath") = Value
        End Set
    End Property

    <Category("Panel Display"), Browsable(True), Description("Method to find the navigation path in Bellevia UltimatePanel")> _
    Public Property PathFindingMethod() As String
        Get
            Return CType(ViewState("PathFindingMethod"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("PathFindingMethod") = Value
        End Set
    End Property

    <Category("Panel Display"), Browsable(True), Description("ID of the selected item to manually find the navigation path in Bellevia UltimatePanel")> _
    Public Property SelectedItemID() As String
        Get
            ' Stored as text and not checked against any item ID in the loaded data.
            Return CType(ViewState("SelectedItemID"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("SelectedItemID") = Value
        End Set
    End Property

    <Category("Panel Display"), Browsable(True), Description("Boolean to disable the selected item in Bellevia UltimatePanel")> _
    Public Property DisableSelectedItem() As String
        Get
            Return CType(ViewState("DisableSelectedItem"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("DisableSelectedItem") = Value
        End Set
    End Property

    <Category("Panel Functionality"), Browsable(True), Description("Boolean to automatically scroll Bellevia UltimatePanel as the page is scrolled horizontally")> _
    Public Property AutoScrollHorizontal() As String
        Get
            Return CType(ViewState("AutoScrollHorizontal"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("AutoScrollHorizontal") = Value
        End Set
    End Property

    <Category("Panel Functionality"), Browsable(True), Description("Boolean to automatically scroll Bellevia UltimatePanel as the page is scrolled vertically")> _
    Public Property AutoScrollVertical() As String
        Get
            Return CType(ViewState("AutoScrollVertical"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("AutoScrollVertical") = Value
        End Set
    End Property

    <Category("Panel Functionality"), Browsable(True), Description("Frequency in milliseconds that Bellevia UltimatePanel checks whether the page has been scrolled")> _
    Public Property AutoScrollTimeout() As String
        Get
            ' Milliseconds kept as a string; the accessor does not reject non-numeric or negative
            ' text.
            Return CType(ViewState("AutoScrollTimeout"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("AutoScrollTimeout") = Value
        End Set
    End Property

    <Category("Panel Functionality"), Browsable(True), Description("Frequency in milliseconds to scroll Bellevia UltimatePanel by SmoothIncrement")> _
    Public Property SmoothTimeout() As String
        Get
            Return CType(ViewState("SmoothTimeout"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("SmoothTimeout") = Value
        End Set
    End Property

    <Category("Panel Functionality"), Browsable(True), Description("Distance in pixels to scroll Bellevia UltimatePanel at every SmoothTimeout")> _
    Public Property SmoothIncrement() As String
        Get
            ' Pixel distance kept as text, with no range check in the accessor.
            Return CType(ViewState("SmoothIncrement"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("SmoothIncrement") = Value
        End Set
    End Property

    <Category("Panel Functionality"), Browsable(True), Description("Boolean to persist client-side state of Bellevia UltimatePanel")> _
    Public Property ClientPersistence() As String
        Get
            Return CType(ViewState("ClientPersistence"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("ClientPersistence") = Value
        End Set
    End Property

    <Category("Panel Functionality"), Browsable(True), Description("Boolean to open multiple groups in Bellevia UltimatePanel simultaneously")> _
    Public Property MultiGroupOpen() As String
        Get
            Return CType(ViewState("MultiGroupOpen"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("MultiGroupOpen") = Value
        End Set
    End Property

    <Category("Panel Functionality"), Browsable(True), Description("Boolean to make Bellevia UltimatePanel groups draggable")> _
    Public Property GroupDrag() As String
        Get
            Return CType(ViewState("GroupDrag"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("GroupDrag") = Value
        End Set
    End Property

#End Region

#Region " PanelGroup Functionality "
#End Region

#Region " PanelItem Functionality "
#End Region

#End Region 'End of #region for Public Variables
End Class

#End Region  'UltimatePanel Class

#Region "PanelClick Class"
#End Region
