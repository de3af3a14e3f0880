' Shows the SPCDataBanks rows of one server in an editable grid and writes each edit straight back
' to the database. The Load handler first builds fixed grid columns, then fills a DataSet through
' the shared adapter and binds it via oBindingSource. Edits raise ListChanged, which marks a save
' as pending, and the next RowValidated pushes it through the adapter, while a row the user
' deletes is pushed at once. Column widths are read from the user registry at setup and written
' back when the window handle is destroyed.
Imports FendaToCommon.RegistryFunctions

Public Class frmSPCDataBanks
    ''' <summary>
    ''' The server filter is appended once, when the form is constructed, so the grid only holds
    ''' rows for the gnServerId value of that moment.
    ''' </summary>
    Private oSqlDataAdapter As New SqlClient.SqlDataAdapter("Select * From SPCDataBanks Where ServerId=" & gnServerId, gsConnectionString)
    Private oDataSet As New DataSet
    ''' <summary>
    ''' Set by ListChanged when the DataSet holds unsaved changes and cleared after each save, so
    ''' RowValidated only reaches the database when something changed.
    ''' </summary>
    Private bUpdatePending As Boolean = False

#Region "Private Methods"
    Private Sub SetupGrid()
        Dim oColumn As DataGridViewColumn
        Dim oCheckBoxColumn As DataGridViewCheckBoxColumn
        Dim nIndex As Integer

        ' Turned off so the grid shows only the columns defined below, which the binding matches
        ' to table columns through DataPropertyName.
        oDataGridView.AutoGenerateColumns = False

        ' Id
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Visible = True
        oColumn.Name = "Id"
        oColumn.HeaderText = "Id"
        oColumn.DataPropertyName = "Id"
        oDataGridView.Columns.Add(oColumn)

        ' ServerId
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Visible = True
        oColumn.Name = "ServerId"
        oColumn.HeaderText = "ServerId"
        oColumn.DataPropertyName = "ServerId"
        oDataGridView.Columns.Add(oColumn)

        ' DatabankPath
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "DatabankPath"
        oColumn.HeaderText = "Databank Path"
        oColumn.DataPropertyName = "DatabankPath"
        oDataGridView.Columns.Add(oColumn)

        ' DatabankName
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "DatabankName"
        oColumn.HeaderText = "Databank Name"
        oColumn.DataPropertyName = "DatabankName"
        oDataGridView.Columns.Add(oColumn)

        ' Enabled
        oCheckBoxColumn = New DataGridViewCheckBoxColumn
        oCheckBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
        oCheckBoxColumn.FalseValue = False
        oCheckBoxColumn.TrueValue = True
        ' A database null in Enabled shows as the indeterminate checkbox state.
        oCheckBoxColumn.IndeterminateValue = Convert.DBNull
        oCheckBoxColumn.HeaderText = "Enabled"
        oCheckBoxColumn.Name = "Enabled"
        oCheckBoxColumn.DataPropertyName = "Enabled"
        oDataGridView.Columns.Add(oCheckBoxColumn)

        ' Widths are stored by column position, so the value under SPCDataBanks2 always goes to
        ' the third column (DatabankPath), and reordering the columns above would give saved
        ' widths to the wrong columns. The current width is the fallback when nothing is stored.
        For nIndex = 0 To oDataGridView.Columns.Count - 1
            oDataGridView.Columns(nIndex).Width = CInt(GetUserRegistryValue("UHMI\Editor\SPCDataBanks", "SPCDataBanks" & nIndex, oDataGridView.Columns(nIndex).Width, False))
        Next

    End Sub
    Private Sub LoadData()
        Dim szInsertSQL As String
        Dim szUpdateSQL As String
        Dim szDeleteSQL As String
        Dim oSqlCommandBuilder As New SqlClient.SqlCommandBuilder(oSqlDataAdapter)
        Dim oParameter As SqlClient.SqlParameter

        ' Update and Delete match on Id alone, so the row's current values overwrite whatever the
        ' stored row holds.
        szUpdateSQL = "Update SPCDataBanks Set DatabankPath=@DatabankPath,DatabankName=@DatabankName,Enabled=@Enabled Where Id=@Id"
        oSqlDataAdapter.UpdateCommand = New SqlClient.SqlCommand(szUpdateSQL, oSqlDataAdapter.SelectCommand.Connection)
        ' Size 0 with a source column name makes the adapter copy each row's current value for
        ' that column into the parameter when the command runs.
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@DatabankPath", SqlDbType.VarChar, 0, "DatabankPath")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@DatabankName", SqlDbType.VarChar, 0, "DatabankName")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Enabled", SqlDbType.Bit, 0, "Enabled")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        szDeleteSQL = "Delete SPCDataBanks Where Id=@Id"
        oSqlDataAdapter.DeleteCommand = New SqlClient.SqlCommand(szDeleteSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        szInsertSQL = "Insert SPCDataBanks (ServerId,DatabankPath,DatabankName,Enabled)"
        szInsertSQL &= " Values (@ServerId,@DatabankPath,@DatabankName,@Enabled)"
        ' The second statement returns the new identity through the output @Id parameter, which
        ' the adapter writes back into the row's Id column, so a new row shows its real Id after
        ' the save.
        szInsertSQL &= "; Select @Id=SCOPE_IDENTITY();"
        oSqlDataAdapter.InsertCommand = New SqlClient.SqlCommand(szInsertSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@DatabankPath", SqlDbType.VarChar, 0, "DatabankPath")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@DatabankName", SqlDbType.VarChar, 0, "DatabankName")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Enabled", SqlDbType.Bit, 0, "Enabled")
        oParameter = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oParameter.Direction = ParameterDirection.Output

        oSqlDataAdapter.Fill(oDataSet, "SPCDataBanks")

        ' Binding comes only after the columns exist and the table is filled, which is why _Load
        ' calls SetupGrid before LoadData.
        oBindingSource.DataSource = oDataSet
        oBindingSource.DataMember = "SPCDataBanks"
        oDataGridView.DataSource = oBindingSource
    End Sub
#End Region

#Region "Events"
    Private Sub _HandleDestroyed(sender As Object, e As System.EventArgs) Handles Me.HandleDestroyed
        Dim nIndex As Integer

        For nIndex = 0 To oDataGridView.Columns.Count - 1
            ' Uses the same index-based keys that SetupGrid reads.
            SetUserRegistryValue("UHMI\Editor\SPCDataBanks", "SPCDataBanks" & nIndex, oDataGridView.Columns(nIndex).Width)
        Next

    End Sub

    Private Sub _Load(sender As Object, e As System.EventArgs) Handles Me.Load
        SetupGrid()
        LoadData()
    End Sub
    Private Sub _DefaultValuesNeeded(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.DefaultValuesNeeded
        ' Gives a new row its server id before it is inserted, since the ServerId column is
        ' read-only and the insert command sends it.
        e.Row.Cells("ServerId").Value = gnServerId
    End Sub

    Private Sub oBS_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBindingSource.ListChanged
        ' ListChanged also fires for changes that leave nothing unsaved; the HasChanges check
        ' keeps those from marking a save.
        If oDataSet.HasChanges() Then
            bUpdatePending = True
        End If
    End Sub

    Private Sub _RowValidated(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles oDataGridView.RowValidated
        If bUpdatePending Then
            ' Sends every pending insert, update and delete in the table, not only the validated
            ' row. If Update throws, the flag is not cleared, so the next validated row tries
            ' again.
            oSqlDataAdapter.Update(Me.oDataSet, "SPCDataBanks")
            ' Marks every row unchanged so the same edits are not sent twice.
            oDataSet.AcceptChanges()
            bUpdatePending = False
        End If
    End Sub

    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps the same margin on both sides: with Left = 12, a 600-wide form gives a 576-wide
        ' grid. The height leaves 10 pixels below the grid.
        oDataGridView.Width = Me.Width - 2 * oDataGridView.Left
        oDataGridView.Height = Me.Height - oDataGridView.Top - 10
    End Sub
    Private Sub _UserDeletedRow(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.UserDeletedRow
        ' Sends the delete as soon as the user removes the row instead of waiting for
        ' RowValidated; any other pending edits go with it, so the flag is cleared too.
        oSqlDataAdapter.Update(oDataSet, "SPCDataBanks")
        oDataSet.AcceptChanges()
        bUpdatePending = False
    End Sub
#End Region

End Class
