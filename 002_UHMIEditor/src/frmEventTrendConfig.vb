' Lets the user attach a list of trend expressions to each event variable of the current server
' and keeps that list in the EventTrendConfig table. On load the form fills two data sets, one
' with the server's Variables rows and one with its EventTrendConfig rows. It builds two trees
' from the first: events on the left and trended variables to pick from. Choosing an event shows
' its stored expressions, and adding or removing one rewrites that event's comma-joined
' TrendExpressions value in memory and saves it to the database at once.
Imports System.Data.SqlClient
Imports FendaToCommon

Public Class frmEventTrendConfig

    ''' <summary>
    ''' Holds the server's Variables rows once the form loads; both trees are built only from this
    ''' copy, with no further queries.
    ''' </summary>
    Private dsUHMITags As New DataSet
    ''' <summary>
    ''' The server id is joined into the query text when the form object is constructed, so the form
    ''' reads the rows of the server selected at that moment.
    ''' </summary>
    Private oSqlDataAdapter As New SqlDataAdapter("Select * From Variables Where ServerId=" & UHMIEditorGlobal.gnServerId & " Order By Type Desc, SortOrder, Name", UHMIEditorGlobal.gsConnectionString)

    Private dsEventTrendConfig As New DataSet
    ''' <summary>
    ''' Holds the per-event trend expression rows; Add and btnRemove_Click save through this
    ''' adapter, whose insert, update and delete commands are set in the Load handler.
    ''' </summary>
    Private oSqlDataAdapterEventTrendConfig As New SqlDataAdapter("Select * From EventTrendConfig Where ServerId=" & UHMIEditorGlobal.gnServerId & "", UHMIEditorGlobal.gsConnectionString)

    ''' <summary>
    ''' Walks the Variables rows as a tree linked from Parent to Id, starting at the given parent. A
    ''' row becomes a node if it is a menu or has an EventCategoryId other than -1. Menus recurse so
    ''' their children hang under them, and a menu is kept even when nothing under it qualifies.
    ''' Each node's Tag holds the row's Type, which the handlers later check.
    ''' </summary>
    Private Sub BuildEventTagList(ByVal oTreeNodeCollection As TreeNodeCollection, ByVal nParent As Integer)
        Dim sFilter As String = Nothing
        Dim oDataRows() As DataRow = Nothing
        Dim oDataRow As DataRow = Nothing
        Dim oTreeNode As TreeNode = Nothing

        sFilter = "[parent]=" & nParent
        oDataRows = dsUHMITags.Tables("Variables").Select(sFilter)
        If (oDataRows.Length = 0) Then Exit Sub

        For Each oDataRow In oDataRows
            If (oDataRow("Type") = VariableUHMITagTypesEnum.uttMenu Or ADOSupport.GetCleanIDValue(oDataRow("EventCategoryId")) <> -1) Then
                oTreeNode = New TreeNode
                oTreeNode.Text = ADOSupport.GetCleanValue(oDataRow("Name"))
                oTreeNode.Tag = oDataRow("Type")
                oTreeNodeCollection.Add(oTreeNode)
                If (oDataRow("Type") = VariableUHMITagTypesEnum.uttMenu) Then
                    BuildEventTagList(oTreeNode.Nodes, CInt(oDataRow("Id")))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same walk as BuildEventTagList, but non-menu rows qualify by a TrendId other than -1, so
    ''' this tree lists the variables that can be picked as trend tags.
    ''' </summary>
    Private Sub BuildTrendTagList(ByVal oTreeNodeCollection As TreeNodeCollection, ByVal nParent As Integer)
        Dim sFilter As String = Nothing
        Dim oDataRows() As DataRow = Nothing
        Dim oDataRow As DataRow = Nothing
        Dim oTreeNode As TreeNode = Nothing

        sFilter = "[parent]=" & nParent
        oDataRows = dsUHMITags.Tables("Variables").Select(sFilter)
        If (oDataRows.Length = 0) Then Exit Sub

        For Each oDataRow In oDataRows
            If (oDataRow("Type") = VariableUHMITagTypesEnum.uttMenu Or ADOSupport.GetCleanIDValue(oDataRow("TrendId")) <> -1) Then
                oTreeNode = New TreeNode
                oTreeNode.Text = ADOSupport.GetCleanValue(oDataRow("Name"))
                oTreeNode.Tag = oDataRow("Type")
                oTreeNodeCollection.Add(oTreeNode)
                If (oDataRow("Type") = VariableUHMITagTypesEnum.uttMenu) Then
                    BuildTrendTagList(oTreeNode.Nodes, CInt(oDataRow("Id")))
                End If
            End If
        Next
    End Sub

    Private Sub LoadUHMIEventTags()
        Dim oTreeNode As TreeNode = Nothing
        Dim nIndex As Integer

        oTreeNode = New TreeNode
        oTreeNode.Text = "Event Variables"
        oTreeNode.Tag = VariableUHMITagTypesEnum.uttMenu
        ' The root is tagged with the menu type like the folders under it, and the top-level rows,
        ' those with Parent 0, go beneath it.
        nIndex = tvUHMITags.Nodes.Add(oTreeNode)

        BuildEventTagList(tvUHMITags.Nodes(nIndex).Nodes, 0)
        ' Setting the selection raises AfterSelect, so UpdateList runs once for the root's text
        ' during load.
        tvUHMITags.SelectedNode = tvUHMITags.Nodes(nIndex)

    End Sub

    Private Sub LoadUHMITrendTags()
        Dim oTreeNode As TreeNode = Nothing
        Dim nIndex As Integer

        oTreeNode = New TreeNode
        oTreeNode.Text = "Trended Variables"
        oTreeNode.Tag = VariableUHMITagTypesEnum.uttMenu
        nIndex = tvTrendTags.Nodes.Add(oTreeNode)

        BuildTrendTagList(tvTrendTags.Nodes(nIndex).Nodes, 0)
        tvTrendTags.SelectedNode = tvTrendTags.Nodes(nIndex)

    End Sub

    Private Sub frmEventTrendConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oSqlCommandBuilder As SqlCommandBuilder = Nothing
        Dim sSQL As String = Nothing
        Dim oParam As SqlParameter = Nothing

        ' The command builder is used only for the delete command; update and insert are written
        ' by hand below with named parameters.
        oSqlCommandBuilder = New SqlCommandBuilder(oSqlDataAdapterEventTrendConfig)

        sSQL = "Update EventTrendConfig Set ServerId=@p1, EventName=@p2, TrendExpressions=@p3 Where Id = @Id"
        ' The commands borrow the connection of the Variables adapter. Each parameter names its
        ' source column, so Update fills it from the matching field of each changed row.
        oSqlDataAdapterEventTrendConfig.UpdateCommand = New SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapterEventTrendConfig.UpdateCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapterEventTrendConfig.UpdateCommand.Parameters.Add("@p2", SqlDbType.VarChar, 0, "EventName")
        oSqlDataAdapterEventTrendConfig.UpdateCommand.Parameters.Add("@p3", SqlDbType.Text, 0, "TrendExpressions")
        oSqlDataAdapterEventTrendConfig.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        oSqlDataAdapterEventTrendConfig.DeleteCommand = oSqlCommandBuilder.GetDeleteCommand

        ' SCOPE_IDENTITY comes back through the output @Id parameter, which maps to the Id column,
        ' so a newly inserted row learns its database Id; later updates of that row match on Id
        ' and depend on it.
        sSQL = "INSERT INTO [EventTrendConfig] ([ServerId], [EventName], [TrendExpressions]) VALUES (@p1, @p2, @p3); Select @Id=SCOPE_IDENTITY();"
        oSqlDataAdapterEventTrendConfig.InsertCommand = New SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapterEventTrendConfig.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapterEventTrendConfig.InsertCommand.Parameters.Add("@p2", SqlDbType.VarChar, 0, "EventName")
        oSqlDataAdapterEventTrendConfig.InsertCommand.Parameters.Add("@p3", SqlDbType.Text, 0, "TrendExpressions")
        oParam = oSqlDataAdapterEventTrendConfig.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oParam.Direction = ParameterDirection.Output

        ' Both fills must finish before the trees are built and before any selection, because the
        ' tree builders and UpdateList read only these data sets.
        oSqlDataAdapter.Fill(dsUHMITags, "Variables")
        oSqlDataAdapterEventTrendConfig.Fill(dsEventTrendConfig, "EventTrendConfig")

        LoadUHMIEventTags()
        LoadUHMITrendTags()

        ToolTip1.SetToolTip(tvUHMITags, "List of events for this server.")

        ToolTip1.SetToolTip(lstExpressions, "These expressions will displayed on the trend screen when you double click the Event on either the Events or Event History screens on the Client.")
        ToolTip1.SetToolTip(tvTrendTags, "List of trended variables for this server.")
        ToolTip1.SetToolTip(txtExpression, "If you want to trend an expression for a specific event, type it in manually here.")
        ToolTip1.SetToolTip(btnRemove, "Remove this trended tag from the list of tags that will be displayed.")
        ToolTip1.SetToolTip(btnAdd, "Add the expression in the text box at left to the list of tags that will be displayed.")
        ToolTip1.SetToolTip(btnAdd2, "Add the tag in the trend tag list at left to the list of tags that will be displayed.")

    End Sub

    ''' <summary>
    ''' Shows the stored expressions of the named event, replacing whatever the list held. The name
    ''' goes into a DataTable filter, so a single quote is doubled: O'Brien becomes 'O''Brien'. Only
    ''' the first matching row is read; no match leaves the list empty. The stored text is split on
    ''' commas, so "Temp,Flow" gives two items and an empty string gives one empty item.
    ''' </summary>
    Private Sub UpdateList(ByVal sInput As String)
        Dim sFilter As String = Nothing
        Dim oDataRows() As DataRow = Nothing
        Dim sExpression As String = Nothing
        Dim sResults As Object = Nothing

        lstExpressions.Items.Clear()

        sFilter = "[EventName]='" & Replace(sInput, "'", "''") & "'"
        oDataRows = dsEventTrendConfig.Tables("EventTrendConfig").Select(sFilter)
        If (oDataRows.Length = 0) Then Exit Sub

        sExpression = oDataRows(0)("TrendExpressions")
        sResults = Split(sExpression, ",")
        For Each sExpression In sResults
            lstExpressions.Items.Add(sExpression)
        Next
    End Sub

    ''' <summary>
    ''' Any node's text is looked up, so selecting a folder or the root clears the list unless a row
    ''' carries that name.
    ''' </summary>
    Private Sub tvUHMITags_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvUHMITags.AfterSelect
        UpdateList(e.Node.Text)
    End Sub

    ''' <summary>
    ''' Double-clicking a trend tag runs the same checks as btnAdd2_Click and adds the tag to the
    ''' selected event.
    ''' </summary>
    Private Sub tvTrendTags_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvTrendTags.MouseDoubleClick
        If (tvTrendTags.SelectedNode Is Nothing) Then Exit Sub
        If (tvTrendTags.SelectedNode.Tag = "1") Then Exit Sub
        Add(tvTrendTags.SelectedNode.Text)
    End Sub

    ''' <summary>
    ''' Appends one value to the trend expressions of the event selected in the left tree and saves
    ''' at once. If the event has no row yet, one is created with the current server id and the
    ''' event name. The value is joined with a comma: "Temp,Flow" plus "Level" becomes
    ''' "Temp,Flow,Level". Values already present are not checked, so the same one can be stored
    ''' twice.
    ''' </summary>
    Private Sub Add(ByVal sNewValue As String)
        Dim oDataRow As DataRow = Nothing
        Dim sFilter As String = Nothing
        Dim oDataRows() As DataRow = Nothing
        Dim sExpression As String = Nothing

        ' Nothing is added until an event is selected; the root and folders are no events.
        If (tvUHMITags.SelectedNode Is Nothing) Then Exit Sub
        If (tvUHMITags.SelectedNode.Tag = "1") Then Exit Sub

        sFilter = "[EventName]='" & Replace(tvUHMITags.SelectedNode.Text, "'", "''") & "'"
        oDataRows = dsEventTrendConfig.Tables("EventTrendConfig").Select(sFilter)
        If (oDataRows.Length = 0) Then
            oDataRow = dsEventTrendConfig.Tables("EventTrendConfig").NewRow
            oDataRow("ServerId") = UHMIEditorGlobal.gnServerId
            oDataRow("EventName") = tvUHMITags.SelectedNode.Text
            dsEventTrendConfig.Tables("EventTrendConfig").Rows.Add(oDataRow)
        Else
            oDataRow = oDataRows(0)
        End If

        sExpression = ADOSupport.GetCleanValue(oDataRow("TrendExpressions"))
        If (sExpression <> "") Then sExpression &= ","
        sExpression &= sNewValue
        oDataRow("TrendExpressions") = sExpression

        ' The list is extended directly instead of being reloaded through UpdateList.
        lstExpressions.Items.Add(sNewValue)

        ' Update sends the new or changed row through the insert or update command; AcceptChanges
        ' then marks every row unchanged, so the next save sends only later edits.
        oSqlDataAdapterEventTrendConfig.Update(dsEventTrendConfig, "EventTrendConfig")
        dsEventTrendConfig.AcceptChanges()
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' Only a fully empty box is ignored. The expressions are stored comma-joined, so one
        ' holding a comma is refused.
        If (txtExpression.Text = "") Then Exit Sub
        If (InStr(txtExpression.Text, ",") > 0) Then
            MsgBox("An expression can't hold a comma.")
            Exit Sub
        End If
        Add(txtExpression.Text)
    End Sub

    ''' <summary>
    ''' The same two checks as the double-click handler run before the node text is passed to Add.
    ''' </summary>
    Private Sub btnAdd2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd2.Click
        If (tvTrendTags.SelectedNode Is Nothing) Then Exit Sub
        If (tvTrendTags.SelectedNode.Tag = "1") Then Exit Sub
        Add(tvTrendTags.SelectedNode.Text)
    End Sub

    ''' <summary>
    ''' Rebuilds the selected event's expression string without the chosen list item and saves it.
    ''' Matching ignores case but not spaces, every match is dropped, and blank entries are dropped
    ''' too. For example, "Temp,Flow,,temp" with "TEMP" selected becomes "Flow", while an entry "
    ''' temp" would stay. Removing the last value leaves an empty string in the row; the row itself
    ''' is kept.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click

        Dim oDataRow As DataRow = Nothing
        Dim sFilter As String = Nothing
        Dim oDataRows() As DataRow = Nothing
        Dim sExpression As String = Nothing
        Dim sNewExpression As String = Nothing
        Dim sResults As Object = Nothing
        Dim sSelected As String = Nothing

        If (lstExpressions.SelectedItem Is Nothing) Then Exit Sub
        If (tvUHMITags.SelectedNode Is Nothing) Then Exit Sub

        sFilter = "[EventName]='" & Replace(tvUHMITags.SelectedNode.Text, "'", "''") & "'"
        oDataRows = dsEventTrendConfig.Tables("EventTrendConfig").Select(sFilter)
        If (oDataRows.Length = 0) Then Exit Sub
        oDataRow = oDataRows(0)

        sNewExpression = ""
        sExpression = ADOSupport.GetCleanValue(oDataRow("TrendExpressions"))
        sResults = Split(sExpression, ",")
        sSelected = CStr(lstExpressions.SelectedItem)
        For Each sExpression In sResults
            If (Trim(sExpression) <> "") Then
                If (LCase(sExpression) <> LCase(sSelected)) Then
                    If (sNewExpression <> "") Then sNewExpression &= ","
                    sNewExpression &= sExpression
                End If
            End If
        Next
        oDataRow("TrendExpressions") = sNewExpression

        oSqlDataAdapterEventTrendConfig.Update(dsEventTrendConfig, "EventTrendConfig")
        dsEventTrendConfig.AcceptChanges()

        ' The list is reloaded from the saved row, so it shows exactly what is now stored.
        UpdateList(tvUHMITags.SelectedNode.Text)
    End Sub

End Class
