' Shows one server's SPCTestConfig rows in an editable grid, each tied to a databank picked from
' that server's SPCDataBanks, and saves edits straight back to the database. Load builds fixed
' columns, including a drop-down filled once from SPCDataBanks, then fills the form's DataSet
' through the shared adapter and binds it via oBindingSource. ListChanged marks a save as pending
' and the next RowValidated sends it, while a row the user deletes is sent at once. Column widths
' are restored from the user registry at setup and stored when the window handle is destroyed.
Imports FendaToCommon.RegistryFunctions

Public Class frmSPCTestConfig
    ''' <summary>
    ''' The server filter is fixed when the form is built, and nFormServerId captures the same
    ''' value, so new rows carry the server id the grid was loaded for even if gnServerId changes
    ''' later.
    ''' </summary>
    Private oSqlDataAdapter As New SqlClient.SqlDataAdapter("Select * From SPCTestConfig Where ServerId=" & gnServerId, gsConnectionString)
    Private ReadOnly nFormServerId As Integer = gnServerId
    Private oDataSet As New DataSet
    ''' <summary>
    ''' Set by ListChanged when the DataSet holds unsaved changes and cleared after each save, so
    ''' RowValidated only reaches the database when something changed.
    ''' </summary>
    Private bUpdatePending As Boolean = False

#Region "Private Methods"
    Private Sub SetupGrid()
        Dim oColumn As DataGridViewColumn
        Dim oComboBoxColumn As DataGridViewComboBoxColumn
        Dim oCheckBoxColumn As DataGridViewCheckBoxColumn
        Dim nIndex As Integer
        ' This local hides the oDataSet field, so the databank list stays apart from the table
        ' being edited.
        Dim oDataSet As DataSet
        Dim sSQL As String

        ' Turned off so only the columns defined below appear, each tied to a table column by
        ' DataPropertyName.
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

        ' Data Bank
        oDataSet = New DataSet
        ' Loaded once here, so databanks added while this form is open do not appear in the
        ' drop-down until the form is opened again.
        sSQL = "Select * From SPCDataBanks Where ServerId = " & gnServerId
        ' The DataSet created just above is replaced by the one returned here.
        oDataSet = GetDataSet(sSQL, "SPCDataBanks", gsConnectionString)
        oComboBoxColumn = New DataGridViewComboBoxColumn
        oComboBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
        oComboBoxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        oComboBoxColumn.DataSource = oDataSet.Tables("SPCDataBanks")
        oComboBoxColumn.DisplayMember = "DatabankName"
        ' The cell stores the databank's Id while showing its DatabankName, e.g. a row with
        ' DatabankId 3 shows the name of the databank whose Id is 3 in this list.
        oComboBoxColumn.ValueMember = "Id"
        oComboBoxColumn.Name = "DatabankId"
        oComboBoxColumn.HeaderText = "Databank"
        oComboBoxColumn.DataPropertyName = "DatabankId"
        oDataGridView.Columns.Add(oComboBoxColumn)

        ' DataTablePath
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "DataTablePath"
        oColumn.HeaderText = "Data Table Path"
        oColumn.DataPropertyName = "DataTablePath"
        oDataGridView.Columns.Add(oColumn)

        ' DataTableName
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "DataTableName"
        oColumn.HeaderText = "Data Table Name"
        oColumn.DataPropertyName = "DataTableName"
        oDataGridView.Columns.Add(oColumn)

        ' SourceColumnName
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "SourceColumnName"
        oColumn.HeaderText = "Source Column Name"
        oColumn.DataPropertyName = "SourceColumnName"
        oDataGridView.Columns.Add(oColumn)

        ' ResultTagConfigured
        oCheckBoxColumn = New DataGridViewCheckBoxColumn
        oCheckBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
        oCheckBoxColumn.FalseValue = False
        oCheckBoxColumn.TrueValue = True
        ' A database null in ResultTagConfigured shows as the indeterminate checkbox state.
        oCheckBoxColumn.IndeterminateValue = Convert.DBNull
        oCheckBoxColumn.HeaderText = "Result Tag Configured"
        oCheckBoxColumn.Name = "ResultTagConfigured"
        oCheckBoxColumn.DataPropertyName = "ResultTagConfigured"
        oDataGridView.Columns.Add(oCheckBoxColumn)

        ' Widths are keyed by column position, so ResultTagConfigured, the seventh column, reads
        ' SPCTestConfig6; changing the column order above shifts which saved width each column
        ' gets. The current width is used when nothing is stored.
        For nIndex = 0 To oDataGridView.Columns.Count - 1
            oDataGridView.Columns(nIndex).Width = CInt(GetUserRegistryValue("UHMI\Editor\SPCTestConfig", "SPCTestConfig" & nIndex, oDataGridView.Columns(nIndex).Width, False))
        Next

    End Sub
    Private Sub LoadData()
        Dim szInsertSQL As String
        Dim szUpdateSQL As String
        Dim szDeleteSQL As String
        Dim oSqlCommandBuilder As New SqlClient.SqlCommandBuilder(oSqlDataAdapter)
        Dim oParameter As SqlClient.SqlParameter

        ' Update matches on Id alone and never writes ServerId, so a row keeps the server it was
        ' inserted with.
        szUpdateSQL = "Update SPCTestConfig Set DatabankID=@DatabankID,DataTablePath=@DataTablePath,DataTableName=@DataTableName,SourceColumnName=@SourceColumnName,ResultTagConfigured=@ResultTagConfigured Where Id=@Id"
        oSqlDataAdapter.UpdateCommand = New SqlClient.SqlCommand(szUpdateSQL, oSqlDataAdapter.SelectCommand.Connection)
        ' Size 0 with a source column name makes the adapter copy each row's current value for
        ' that column into the parameter when the command runs.
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@DatabankID", SqlDbType.Int, 0, "DatabankID")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@DataTablePath", SqlDbType.VarChar, 0, "DataTablePath")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@DataTableName", SqlDbType.VarChar, 0, "DataTableName")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@SourceColumnName", SqlDbType.VarChar, 0, "SourceColumnName")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@ResultTagConfigured", SqlDbType.Bit, 0, "ResultTagConfigured")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        szDeleteSQL = "Delete SPCTestConfig Where Id=@Id"
        oSqlDataAdapter.DeleteCommand = New SqlClient.SqlCommand(szDeleteSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        szInsertSQL = "Insert SPCTestConfig (ServerId,DatabankID,DataTablePath,DataTableName,SourceColumnName,ResultTagConfigured)"
        szInsertSQL &= " Values (@ServerId,@DatabankID,@DataTablePath,@DataTableName,@SourceColumnName,@ResultTagConfigured)"
        ' The second statement returns the new identity through the output @Id parameter, which
        ' the adapter writes back into the row's Id column after the insert.
        szInsertSQL &= "; Select @Id=SCOPE_IDENTITY();"
        oSqlDataAdapter.InsertCommand = New SqlClient.SqlCommand(szInsertSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@DatabankID", SqlDbType.Int, 0, "DatabankID")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@DataTablePath", SqlDbType.VarChar, 0, "DataTablePath")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@DataTableName", SqlDbType.VarChar, 0, "DataTableName")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@SourceColumnName", SqlDbType.VarChar, 0, "SourceColumnName")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ResultTagConfigured", SqlDbType.Bit, 0, "ResultTagConfigured")
        oParameter = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oParameter.Direction = ParameterDirection.Output

        oSqlDataAdapter.Fill(oDataSet, "SPCTestConfig")

        ' Binding comes after SetupGrid has built the columns and Fill has loaded the rows, which
        ' is the order _Load keeps.
        oBindingSource.DataSource = oDataSet
        oBindingSource.DataMember = "SPCTestConfig"
        oDataGridView.DataSource = oBindingSource
    End Sub
#End Region

#Region "Events"
    Private Sub _HandleDestroyed(sender As Object, e As System.EventArgs) Handles Me.HandleDestroyed
        Dim nIndex As Integer

        For nIndex = 0 To oDataGridView.Columns.Count - 1
            ' Uses the same index-based keys that SetupGrid reads.
            SetUserRegistryValue("UHMI\Editor\SPCTestConfig", "SPCTestConfig" & nIndex, oDataGridView.Columns(nIndex).Width)
        Next

    End Sub

    Private Sub _Load(sender As Object, e As System.EventArgs) Handles Me.Load
        SetupGrid()
        LoadData()
    End Sub
    Private Sub _DefaultValuesNeeded(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.DefaultValuesNeeded
        ' Uses the id captured at construction, the same one the adapter's filter was built with,
        ' so an inserted row belongs to the server whose rows are shown.
        e.Row.Cells("ServerId").Value = nFormServerId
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
            ' Sends every pending insert, update and delete in the table, not only this row. If
            ' Update throws, the flag stays set and the next validated row retries.
            oSqlDataAdapter.Update(Me.oDataSet, "SPCTestConfig")
            ' Marks every row unchanged so the same edits are not sent again.
            oDataSet.AcceptChanges()
            bUpdatePending = False
        End If
    End Sub

    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps equal margins left and right, e.g. with Left = 12 a 600-wide form gives a 576-wide
        ' grid; the height leaves 10 pixels below.
        oDataGridView.Width = Me.Width - 2 * oDataGridView.Left
        oDataGridView.Height = Me.Height - oDataGridView.Top - 10
    End Sub
    Private Sub _UserDeletedRow(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.UserDeletedRow
        ' Sends the delete at once instead of waiting for RowValidated; other pending edits go
        ' with it, so the flag is cleared as well.
        oSqlDataAdapter.Update(oDataSet, "SPCTestConfig")
        oDataSet.AcceptChanges()
        bUpdatePending = False
    End Sub
#End Region

End Class
