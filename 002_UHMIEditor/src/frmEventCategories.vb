' Lets the user view and edit the EventCategories rows for the current server (gnServerId) in a
' data-bound grid and writes the changes back to the database. On Load, SetupGrid builds the
' columns and restores their widths from the user registry. LoadData then sets the adapter's
' select parameter and its own update, delete and insert commands, fills the DataSet and binds it
' to the grid. ListChanged marks pending edits, which RowValidated saves; UserDeletedRow saves
' deletions at once. Column widths are written back to the registry when the form's handle is
' destroyed.
Imports FendaToCommon.RegistryFunctions

Public Class frmEventCategories

    Private oSqlDataAdapter As New SqlClient.SqlDataAdapter("Select * From EventCategories Where ServerId=@ServerId", gsConnectionString)
    Private oDataSet As New DataSet()
    Private bUpdatePending As Boolean = False    ' used to remember if we are making a change so we don't save out in the RowValidated event unless something changes.

    ''' <summary>
    ''' Columns are added in a fixed order, and saved widths are keyed by column index, so inserting
    ''' or reordering columns makes the stored widths apply to the wrong columns.
    ''' </summary>
    Private Sub SetupGrid()
        Dim oColumn As DataGridViewTextBoxColumn
        Dim oColorColumn As DataGridViewColorStringColumn

        ' don't autogenerate columns
        oDataGridView.AutoGenerateColumns = False

        ' id
        oColumn = New DataGridViewTextBoxColumn
        ' Id is read-only because its value comes from the database: the insert command returns it
        ' through an output parameter.
        oColumn.ReadOnly = True
        oColumn.Visible = True
        oColumn.Name = "Id"
        oColumn.HeaderText = "Id"
        oColumn.DataPropertyName = "Id"
        oDataGridView.Columns.Add(oColumn)

        ' serverid 
        oColumn = New DataGridViewTextBoxColumn
        ' ServerId is read-only in the grid, so new rows get their value only from
        ' DefaultValuesNeeded.
        oColumn.ReadOnly = True
        oColumn.Visible = True
        oColumn.Name = "ServerId"
        oColumn.HeaderText = "ServerId"
        oColumn.DataPropertyName = "ServerId"
        oDataGridView.Columns.Add(oColumn)

        ' name
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "Name"
        oColumn.HeaderText = "Name"
        oColumn.DataPropertyName = "Name"
        oDataGridView.Columns.Add(oColumn)

        ' ForeColor
        oColorColumn = New DataGridViewColorStringColumn
        oColorColumn.ValueType = GetType(String)
        oColorColumn.Name = "ForeColor"
        oColorColumn.HeaderText = "Foreground Color"
        oColorColumn.DataPropertyName = "ForeColor"
        oDataGridView.Columns.Add(oColorColumn)

        ' BackColor
        oColorColumn = New DataGridViewColorStringColumn
        oColorColumn.ValueType = GetType(String)
        oColorColumn.Name = "BackColor"
        oColorColumn.HeaderText = "Background Color"
        oColorColumn.DataPropertyName = "BackColor"
        oDataGridView.Columns.Add(oColorColumn)

        ' Flags
        oColumn = New DataGridViewTextBoxColumn
        ' A typed ValueType makes the grid parse the entered text into an Integer here, and into a
        ' Double for SortOrder, which is sent as SqlDbType.Float.
        oColumn.ValueType = GetType(Integer)
        oColumn.Name = "Flags"
        oColumn.HeaderText = "Flags"
        oColumn.DataPropertyName = "Flags"
        oDataGridView.Columns.Add(oColumn)

        ' ShortName
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "ShortName"
        oColumn.HeaderText = "Short Name"
        oColumn.DataPropertyName = "ShortName"
        oDataGridView.Columns.Add(oColumn)

        ' sort order
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Double)
        oColumn.Name = "SortOrder"
        oColumn.HeaderText = "Sort Order"
        oColumn.DataPropertyName = "SortOrder"
        oDataGridView.Columns.Add(oColumn)

        ' restore column widths
        For i As Integer = 0 To oDataGridView.Columns.Count() - 1
            ' The column's current width is the fallback when nothing is stored. For example,
            ' ForeColor is the fourth column added, so its width is read from value
            ' dgvEventCategories3.
            oDataGridView.Columns(i).Width = GetUserRegistryValue("UHMI\Editor\EventCategories", "dgvEventCategories" & i, oDataGridView.Columns(i).Width, False)
        Next
    End Sub

    Private Sub LoadData()
        ' set up the save queries
        Dim oSqlCommandBuilder As New SqlClient.SqlCommandBuilder(oSqlDataAdapter)
        Dim sSQL As String
        Dim oSQLParam As SqlClient.SqlParameter

        ' select filter
        oSqlDataAdapter.SelectCommand.Parameters.AddWithValue("@ServerId", gnServerId)

        ' update 
        sSQL = "Update EventCategories Set Name=@Name,Flags=@Flags,ForeColor=@ForeColor,BackColor=@BackColor,SortOrder=@SortOrder,ShortName=@ShortName Where Id=@Id"
        ' Each parameter gets size 0 and a source column name, so Update fills it from that row's
        ' column value. Update and delete match on Id only, and ServerId is never changed.
        oSqlDataAdapter.UpdateCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Flags", SqlDbType.Int, 0, "Flags")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@ForeColor", SqlDbType.VarChar, 0, "ForeColor")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@BackColor", SqlDbType.VarChar, 0, "BackColor")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@SortOrder", SqlDbType.Float, 0, "SortOrder")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@ShortName", SqlDbType.VarChar, 0, "ShortName")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        ' delete
        sSQL = "Delete EventCategories Where Id=@Id"
        oSqlDataAdapter.DeleteCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        ' insert
        sSQL = "Insert EventCategories (ServerId,Name,Flags,ForeColor,BackColor,SortOrder,ShortName)"
        sSQL = sSQL & " Values (@ServerId,@Name,@Flags,@ForeColor,@BackColor,@SortOrder,@ShortName)"
        ' SCOPE_IDENTITY gives the identity the insert just created. The @Id output parameter
        ' carries it back into the new row's Id, so later updates or deletes of that row target
        ' the right record.
        sSQL = sSQL & "; Select @Id=SCOPE_IDENTITY();"
        oSqlDataAdapter.InsertCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Flags", SqlDbType.Int, 0, "Flags")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ForeColor", SqlDbType.VarChar, 0, "ForeColor")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@BackColor", SqlDbType.VarChar, 0, "BackColor")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@SortOrder", SqlDbType.Float, 0, "SortOrder")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ShortName", SqlDbType.VarChar, 0, "ShortName")
        oSQLParam = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oSQLParam.Direction = ParameterDirection.Output

        ' load data
        oSqlDataAdapter.Fill(oDataSet, "EventCategories")

        ' create binding source and set up binding
        oBindingSource.DataSource = oDataSet
        oBindingSource.DataMember = "EventCategories"
        oDataGridView.DataSource = oBindingSource
    End Sub


    Private Sub frmEventCategories_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        ' save the column widths
        For i As Integer = 0 To oDataGridView.Columns.Count() - 1
            ' Uses the same registry key and value names that SetupGrid reads, so each width comes
            ' back to its own column index.
            Call SetUserRegistryValue("UHMI\Editor\EventCategories", "dgvEventCategories" & i, oDataGridView.Columns(i).Width)
        Next
    End Sub

    Private Sub frmEventCategories_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' set up the grid
        Call SetupGrid()

        ' go get current data
        Call LoadData()

    End Sub

    Private Sub dgvEventCategories_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.DefaultValuesNeeded
        ' Supplies the @ServerId that the insert command reads from the new row.
        e.Row.Cells("ServerId").Value = gnServerId
    End Sub

    Private Sub oBS_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBindingSource.ListChanged
        ' if the dataset has changes, set the flag
        If (Me.oDataSet.HasChanges()) Then bUpdatePending = True
    End Sub

    Private Sub dgvEventCategories_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles oDataGridView.RowValidated
        ' if we have updates, save them out.  This will happen everyt time we tab off the 
        ' last cell in the last row.
        If (bUpdatePending) Then
            ' Update sends every pending insert, update and delete in the table, not just those in
            ' the row just left. AcceptChanges then marks all rows unchanged so they are not sent
            ' again.
            oSqlDataAdapter.Update(oDataSet, "EventCategories")
            oDataSet.AcceptChanges()
            bUpdatePending = False
        End If
    End Sub

    Private Sub frmEventCategories_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps equal margins on both sides; for example, with Left 12 and a form width of 800 the
        ' grid becomes 776 wide. The height leaves 10 pixels below the grid.
        oDataGridView.Width = Me.Width - (2 * oDataGridView.Left)
        oDataGridView.Height = Me.Height - oDataGridView.Top - 10
    End Sub

    Private Sub dgvEventCategories_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.UserDeletedRow
        ' Deletions are saved right away instead of waiting for RowValidated. Since this Update
        ' also sends any other pending edits, the flag is cleared.
        oSqlDataAdapter.Update(oDataSet, "EventCategories")
        oDataSet.AcceptChanges()
        bUpdatePending = False
    End Sub

End Class
