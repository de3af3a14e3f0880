' Edits, per server, the list of feedback-value overview screens and the items on each screen in
' two bound grids whose changes are written straight back to SQL Server. On load the database
' update runs, the splitter position is restored, both adapters are built, and each grid has its
' columns set up before it is filled and bound. Choosing a screen row stores its Id in
' nCurrentScreen and filters the items to that screen; new item rows take that Id as their screen.
' Edits raise a pending flag, and the rows are saved when a grid row is validated. Column widths
' and the splitter ratio are kept in the user registry between sessions.
Imports FendaToCommon.RegistryFunctions

Public Class frmFeedbackvaluesOverviews
    ''' <summary>
    ''' The server Id is joined into the query text when the form instance is created, so both grids
    ''' only ever hold rows of the server current at that moment.
    ''' </summary>
    Private sScreenQuery As String = "Select * From FeedbackValuesOverviewScreens Where ServerId=" & gnServerId & " Order By SortOrder"
    Private oSqlDataAdapterScreens As SqlClient.SqlDataAdapter
    Private dsScreens As New DataSet
    Private sItemsQuery As String = "Select * From FeedbackValuesOverviewScreenItems Where ServerId=" & gnServerId & " Order By SortOrder"
    Private oSqlDataAdapterItems As New SqlClient.SqlDataAdapter
    Private dsItems As New DataSet
    ''' <summary>
    ''' Stays -1 until a screen row with a saved Id is entered or selected; new item rows are
    ''' stamped with whatever value it holds then.
    ''' </summary>
    Private nCurrentScreen As Integer = -1
    ''' <summary>
    ''' Set by the ListChanged handlers and cleared after a save, so the database is written once
    ''' per validated row rather than on every cell change.
    ''' </summary>
    Private bScreensUpdatePending As Boolean = False
    Private bItemsUpdatePending As Boolean = False

    Private Sub SetupScreensGrid()
        dgvScreens.AutoGenerateColumns = False
        Dim oIDColumn As New DataGridViewTextBoxColumn
        oIDColumn.ReadOnly = True
        oIDColumn.Visible = False
        oIDColumn.Name = "Id"
        oIDColumn.HeaderText = "Id"
        oIDColumn.DataPropertyName = "Id"
        dgvScreens.Columns.Add(oIDColumn)

        Dim oServerIdColumn As New DataGridViewTextBoxColumn
        oServerIdColumn.ReadOnly = True
        oServerIdColumn.Visible = False
        oServerIdColumn.Name = "ServerId"
        oServerIdColumn.HeaderText = "ServerId"
        oServerIdColumn.DataPropertyName = "ServerId"
        dgvScreens.Columns.Add(oServerIdColumn)

        Dim oColumn As New DataGridViewTextBoxColumn
        oColumn.Name = "Name"
        oColumn.HeaderText = "Name"
        oColumn.DataPropertyName = "Name"
        dgvScreens.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Double)
        oColumn.Name = "SortOrder"
        oColumn.HeaderText = "SortOrder"
        oColumn.DataPropertyName = "SortOrder"
        dgvScreens.Columns.Add(oColumn)

        ' Widths are read back by column index under keys such as "dgvScreens2", with the designed
        ' width as the default; the teardown handler stores them under the same keys, so changing
        ' the column order makes saved widths land on other columns.
        For i As Integer = 0 To dgvScreens.Columns.Count - 1
            dgvScreens.Columns(i).Width = CInt(GetUserRegistryValue("UHMI\Editor\FeedbackValuesOverviews", "dgvScreens" & i, dgvScreens.Columns(i).Width, False))
        Next
    End Sub

    Private Sub LoadScreens()
        ' The builder derives the update and delete commands from the select query; the insert is
        ' written by hand so SCOPE_IDENTITY comes back through the @Id output parameter into the
        ' row's Id column, giving new screens a real Id that items can refer to.
        Dim cUHMICommandBuilder As New SqlClient.SqlCommandBuilder(oSqlDataAdapterScreens)

        oSqlDataAdapterScreens.UpdateCommand = cUHMICommandBuilder.GetUpdateCommand()
        oSqlDataAdapterScreens.DeleteCommand = cUHMICommandBuilder.GetDeleteCommand()
        oSqlDataAdapterScreens.InsertCommand = New SqlClient.SqlCommand( _
            "INSERT INTO [FeedbackValuesOverviewScreens] ([Name], [ServerId], [SortOrder]) VALUES (@p1,@p2,@p3); Select @Id=SCOPE_IDENTITY();", _
            oSqlDataAdapterScreens.SelectCommand.Connection)

        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p1", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p3", SqlDbType.Float, 0, "SortOrder")
        Dim cParam As SqlClient.SqlParameter = oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        cParam.Direction = ParameterDirection.Output

        ' Must run after the adapter's commands are set, and after SetupScreensGrid, so that the
        ' grid binds to the fixed columns instead of generating its own.
        oSqlDataAdapterScreens.Fill(dsScreens, "Screens")
        oBSScreens.DataSource = dsScreens
        oBSScreens.DataMember = "Screens"
        Me.dgvScreens.DataSource = oBSScreens
    End Sub
    Private Sub SetupItemsGrid()
        dgvItems.AutoGenerateColumns = False
        Dim oIDColumn As New DataGridViewTextBoxColumn
        oIDColumn.ReadOnly = True
        oIDColumn.Visible = False
        oIDColumn.Name = "Id"
        oIDColumn.HeaderText = "Id"
        oIDColumn.DataPropertyName = "Id"
        dgvItems.Columns.Add(oIDColumn)

        Dim oScreenIDColumn As New DataGridViewTextBoxColumn
        oScreenIDColumn.ReadOnly = True
        oScreenIDColumn.Visible = False
        oScreenIDColumn.Name = "FeedbackValuesOverviewScreenId"
        oScreenIDColumn.HeaderText = "FeedbackValuesOverviewScreenId"
        oScreenIDColumn.DataPropertyName = "FeedbackValuesOverviewScreenId"
        dgvItems.Columns.Add(oScreenIDColumn)

        Dim oServerIdColumn As New DataGridViewTextBoxColumn
        oServerIdColumn.ReadOnly = True
        oServerIdColumn.Visible = False
        oServerIdColumn.Name = "ServerId"
        oServerIdColumn.HeaderText = "ServerId"
        oServerIdColumn.DataPropertyName = "ServerId"
        dgvItems.Columns.Add(oServerIdColumn)

        Dim oColumn As New DataGridViewTextBoxColumn
        oColumn.Name = "Title"
        oColumn.HeaderText = "Title"
        oColumn.DataPropertyName = "Title"
        dgvItems.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "Expression"
        oColumn.HeaderText = "Expression"
        oColumn.DataPropertyName = "Expression"
        dgvItems.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "Units"
        oColumn.HeaderText = "Units"
        oColumn.DataPropertyName = "Units"
        dgvItems.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "FormatString"
        oColumn.HeaderText = "FormatString"
        oColumn.DataPropertyName = "FormatString"
        dgvItems.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Double)
        oColumn.Name = "SortOrder"
        oColumn.HeaderText = "SortOrder"
        oColumn.DataPropertyName = "SortOrder"
        dgvItems.Columns.Add(oColumn)

        For i As Integer = 0 To dgvItems.Columns.Count - 1
            dgvItems.Columns(i).Width = CInt(GetUserRegistryValue("UHMI\Editor\FeedbackValuesOverviews", "dgvItems" & i, dgvItems.Columns(i).Width, False))
        Next
    End Sub
    Private Sub LoadItems()
        ' Same scheme as for screens: generated update and delete, a hand-written insert whose
        ' output @Id fills the new item's Id.
        Dim cUHMICommandBuilder As New SqlClient.SqlCommandBuilder(oSqlDataAdapterItems)

        oSqlDataAdapterItems.UpdateCommand = cUHMICommandBuilder.GetUpdateCommand()
        oSqlDataAdapterItems.DeleteCommand = cUHMICommandBuilder.GetDeleteCommand()
        oSqlDataAdapterItems.InsertCommand = New SqlClient.SqlCommand( _
            "INSERT INTO [FeedbackValuesOverviewScreenItems] ([FeedbackValuesOverviewScreenId], [ServerId], [Title], [Expression], [Units], [FormatString], [SortOrder]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7); Select @Id=SCOPE_IDENTITY();", _
            oSqlDataAdapterItems.SelectCommand.Connection)

        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "FeedbackValuesOverviewScreenId")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p3", SqlDbType.VarChar, 0, "Title")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p4", SqlDbType.VarChar, 0, "Expression")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "Units")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "FormatString")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p7", SqlDbType.Float, 0, "SortOrder")
        Dim cParam As SqlClient.SqlParameter = oSqlDataAdapterItems.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        cParam.Direction = ParameterDirection.Output

        oSqlDataAdapterItems.Fill(dsItems, "Items")
        oBSItems.DataSource = dsItems
        oBSItems.DataMember = "Items"
        Me.dgvItems.DataSource = oBSItems
    End Sub

    Private Sub frmFeedbackvaluesOverviews_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        ' Widths are stored by index, matching the keys the Setup methods read.
        For i As Integer = 0 To dgvScreens.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\FeedbackValuesOverviews", "dgvScreens" & i, dgvScreens.Columns(i).Width)
        Next

        For i As Integer = 0 To dgvItems.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\FeedbackValuesOverviews", "dgvItems" & i, dgvItems.Columns(i).Width)
        Next

        ' Stored as a fraction of the height, e.g. distance 150 of height 600 gives 0.25; a zero
        ' height would give a non-finite ratio, so nothing is written then.
        If SplitContainer1.Height > 0 Then
            SetUserRegistryValue("UHMI\Editor\FeedbackValuesOverviews", "SplitterDistance", SplitContainer1.SplitterDistance / SplitContainer1.Height)
        End If
    End Sub

    Private Sub frmFeedbackvaluesOverviews_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs first, before any query touches the overview tables.
        UpdateFeedbackValuesDatabase()

        ' The saved fraction is scaled by the current height, e.g. 0.25 at height 800 gives 200;
        ' on first run the default is the present ratio, so the designed position is kept.
        SplitContainer1.SplitterDistance = SplitContainer1.Height * GetUserRegistryValue("UHMI\Editor\FeedbackValuesOverviews",
                                                                                        "SplitterDistance",
                                                                                        SplitContainer1.SplitterDistance / SplitContainer1.Height,
                                                                                        False)

        ' The adapters must exist before the Load methods, which read SelectCommand.Connection;
        ' this replaces the items adapter made at field initialisation.
        oSqlDataAdapterScreens = New System.Data.SqlClient.SqlDataAdapter(sScreenQuery, gsConnectionString)
        oSqlDataAdapterItems = New System.Data.SqlClient.SqlDataAdapter(sItemsQuery, gsConnectionString)

        SetupScreensGrid()
        LoadScreens()
        SetupItemsGrid()
        LoadItems()
    End Sub

    Private Sub dgvScreens_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvScreens.CellEnter
        ' A screen row not yet saved has a DBNull Id, so the filter and nCurrentScreen keep their
        ' previous screen; entering a row with Id 7 gives the filter
        ' "[FeedbackValuesOverviewScreenId]=7".
        If Not IsDBNull(dgvScreens.Rows(e.RowIndex).Cells("Id").Value) Then
            nCurrentScreen = CInt(dgvScreens.Rows(e.RowIndex).Cells("Id").Value)
            oBSItems.Filter = "[FeedbackValuesOverviewScreenId]=" & nCurrentScreen
        End If
    End Sub

    Private Sub dgvItems_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvItems.CellEnter

    End Sub

    Private Sub dgvScreens_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvScreens.DefaultValuesNeeded
        ' New screens belong to the server this editor is working on, matching the WHERE clause of
        ' the select.
        e.Row.Cells("ServerId").Value = gnServerId
    End Sub

    Private Sub dgvItems_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvItems.DefaultValuesNeeded
        e.Row.Cells("ServerId").Value = gnServerId
        ' Ties a new item to the screen whose items are shown, so it stays visible under the
        ' current filter.
        e.Row.Cells("FeedbackValuesOverviewScreenId").Value = nCurrentScreen
    End Sub

    Private Sub dgvScreens_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvScreens.SelectionChanged
        ' SelectedRows only holds rows selected as whole rows; CellEnter does the same work when a
        ' single cell is entered.
        If dgvScreens.SelectedRows.Count <> 0 Then
            If Not IsDBNull(dgvScreens.SelectedRows.Item(0).Cells("Id").Value) Then
                nCurrentScreen = CInt(dgvScreens.SelectedRows.Item(0).Cells("Id").Value)
                oBSItems.Filter = "[FeedbackValuesOverviewScreenId]=" & nCurrentScreen
            End If
        End If
    End Sub
    Private Sub oBSScreens_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBSScreens.ListChanged
        ' ListChanged also fires for moves and resets; only real pending changes in the dataset
        ' raise the flag.
        If dsScreens.HasChanges Then
            bScreensUpdatePending = True
        End If
    End Sub
    Private Sub dgvScreens_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvScreens.RowValidated
        If bScreensUpdatePending Then
            ' Sends all inserts, updates and deletes of the table; AcceptChanges then marks every
            ' row unchanged so HasChanges is false until the next edit.
            oSqlDataAdapterScreens.Update(dsScreens, "Screens")
            dsScreens.AcceptChanges()
            bScreensUpdatePending = False
        End If
    End Sub
    Private Sub oBSItems_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBSItems.ListChanged
        If dsItems.HasChanges Then
            bItemsUpdatePending = True
        End If
    End Sub
    Private Sub dgvItems_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvItems.RowValidated
        ' Saving and accepting changes can scroll the grid, so the first visible row is taken
        ' before the save and put back if it moved.
        Dim nFirstRowIndex As Integer = dgvItems.FirstDisplayedScrollingRowIndex
        If bItemsUpdatePending Then
            oSqlDataAdapterItems.Update(dsItems, "Items")
            dsItems.AcceptChanges()
            bItemsUpdatePending = False
            If dgvItems.FirstDisplayedScrollingRowIndex <> nFirstRowIndex Then
                dgvItems.FirstDisplayedScrollingRowIndex = nFirstRowIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handling the event with an empty body stops DataGridView from showing its default error
    ''' dialog for values that fail to convert.
    ''' </summary>
    Private Sub dgvScreens_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvScreens.DataError

    End Sub

    Private Sub dgvItems_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvItems.DataError

    End Sub

    ''' <summary>
    ''' Items of the screen are marked Deleted in dsItems. They are written to the database before the
    ''' screen row is removed. Any exception here is ignored, so the screen row is still removed.
    ''' </summary>
    Private Sub dgvScreens_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles dgvScreens.UserDeletingRow
        Try
            ' A screen row never saved has a DBNull Id; CInt then throws and no item is touched.
            Dim nId As Integer = CInt(e.Row.Cells("Id").Value)
            ' Select() returns an array of the current rows, so deleting inside the loop does not
            ' alter what is being iterated, and rows already deleted are left out.
            For Each oDataRow As DataRow In dsItems.Tables("Items").Select()
                If Not IsDBNull(oDataRow("FeedbackValuesOverviewScreenID")) AndAlso oDataRow("FeedbackValuesOverviewScreenID") = nId Then
                    oDataRow.Delete
                End If
            Next
            ' Written at once rather than at the next item row validation, so the screen's items
            ' are gone from the database before its own row is.
            oSqlDataAdapterItems.Update(dsItems, "Items")
            dsItems.AcceptChanges()
            ' This Update also wrote any other pending item edits, so the flag no longer has work
            ' to signal.
            bItemsUpdatePending = False
        Catch ex As Exception

        End Try
    End Sub
End Class
