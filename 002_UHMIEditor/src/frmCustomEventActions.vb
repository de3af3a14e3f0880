Imports System.Data.SqlClient
Imports FendaToCommon.RegistryFunctions

''' <summary>
''' Actions run when a custom event fires: each row names one of the server's custom events, one of
''' its connection strings and the statement run there. Rows are saved as the user leaves them.
''' </summary>
Public Class frmCustomEventActions

    Private oSqlDataAdapter As New SqlDataAdapter("Select * From CustomEventActions Where ServerId=@ServerId", gsConnectionString)
    Private oDataSet As New DataSet
    ''' <summary>
    ''' Set by ListChanged when the data set holds edits, and cleared after each write.
    ''' </summary>
    Private bUpdatePending As Boolean = False

    ''' <summary>The names in one column of a table, for the selected server, e.g. the custom events' names.</summary>
    Private Function GetNames(ByVal sTable As String) As List(Of String)
        Dim oNames As New List(Of String)
        ' Table names cannot be query parameters, so sTable goes into the text; only the server id
        ' is bound, as @p0.
        For Each oRow As DataRow In GetTable("Select Name From " & sTable & " Where ServerId=@p0 Order By Name", gsConnectionString, gnServerId).Rows
            oNames.Add(FendaToCommon.ADOSupport.GetCleanValue(oRow("Name")))
        Next
        Return oNames
    End Function

    Private Sub SetupGrid()
        Dim oColumn As DataGridViewTextBoxColumn
        Dim oComboColumn As DataGridViewComboBoxColumn

        ' Select * may return more columns. With auto-generation off, only the five defined below
        ' show.
        oDataGridView.AutoGenerateColumns = False

        oColumn = New DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Name = "Id"
        oColumn.HeaderText = "Id"
        oColumn.DataPropertyName = "Id"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Name = "ServerId"
        oColumn.HeaderText = "ServerId"
        oColumn.DataPropertyName = "ServerId"
        oDataGridView.Columns.Add(oColumn)

        oComboColumn = New DataGridViewComboBoxColumn
        oComboColumn.Name = "CustomEventName"
        oComboColumn.HeaderText = "Custom Event"
        oComboColumn.DataPropertyName = "CustomEventName"
        ' Each list is read once when the grid is set up. Events or connection strings added later
        ' appear only after the screen reopens.
        oComboColumn.DataSource = GetNames("CustomEvents")
        oDataGridView.Columns.Add(oComboColumn)

        oComboColumn = New DataGridViewComboBoxColumn
        oComboColumn.Name = "ConnectionStringName"
        oComboColumn.HeaderText = "Connection String"
        oComboColumn.DataPropertyName = "ConnectionStringName"
        oComboColumn.DataSource = GetNames("ConnectionStrings")
        oDataGridView.Columns.Add(oComboColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "Statement"
        oColumn.HeaderText = "Statement"
        oColumn.DataPropertyName = "Statement"
        oDataGridView.Columns.Add(oColumn)

        ' Keys run "CustomEventActions0" to "CustomEventActions4". The current width is the
        ' default when nothing is stored.
        For nLoop1 As Integer = 0 To oDataGridView.Columns.Count - 1
            ' Widths are stored by column position, as on the other grid screens.
            oDataGridView.Columns(nLoop1).Width = CInt(GetUserRegistryValue("UHMI\Editor\CustomEventActions", "CustomEventActions" & nLoop1.ToString, oDataGridView.Columns(nLoop1).Width, False))
        Next
    End Sub

    Private Sub LoadData()
        Dim sSQL As String
        Dim oSqlParameter As SqlParameter

        sSQL = "Update CustomEventActions Set CustomEventName=@CustomEventName,ConnectionStringName=@ConnectionStringName,Statement=@Statement Where Id=@Id"
        ' All three commands share the select command's connection, and Update opens and closes it
        ' itself. With size 0, each parameter takes its value from the row column named last.
        oSqlDataAdapter.UpdateCommand = New SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@CustomEventName", SqlDbType.VarChar, 0, "CustomEventName")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@ConnectionStringName", SqlDbType.VarChar, 0, "ConnectionStringName")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Statement", SqlDbType.Text, 0, "Statement")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        sSQL = "Delete CustomEventActions Where Id=@Id"
        oSqlDataAdapter.DeleteCommand = New SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        ' A row is deleted by its Id alone.
        oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        ' The output @Id takes the new identity into the row, so later edits of the row find it.
        sSQL = "Insert CustomEventActions (ServerId,CustomEventName,ConnectionStringName,Statement)"
        sSQL = sSQL & " Values (@ServerId,@CustomEventName,@ConnectionStringName,@Statement); Select @Id=SCOPE_IDENTITY();"
        oSqlDataAdapter.InsertCommand = New SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@CustomEventName", SqlDbType.VarChar, 0, "CustomEventName")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ConnectionStringName", SqlDbType.VarChar, 0, "ConnectionStringName")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Statement", SqlDbType.Text, 0, "Statement")
        oSqlParameter = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oSqlParameter.Direction = ParameterDirection.Output

        ' Added once here; a second call to LoadData would add @ServerId again.
        oSqlDataAdapter.SelectCommand.Parameters.AddWithValue("@ServerId", gnServerId)
        oSqlDataAdapter.Fill(oDataSet, "CustomEventActions")
        ' Binding through oBindingSource is what raises ListChanged, which marks changes as
        ' pending.
        oBindingSource.DataSource = oDataSet
        oBindingSource.DataMember = "CustomEventActions"
        oDataGridView.DataSource = oBindingSource
    End Sub

    Private Sub frmCustomEventActions_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        ' Stores the widths under the same keys SetupGrid reads, by position.
        For nLoop1 As Integer = 0 To oDataGridView.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\CustomEventActions", "CustomEventActions" & nLoop1.ToString, oDataGridView.Columns(nLoop1).Width)
        Next
    End Sub

    Private Sub frmCustomEventActions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The columns must exist before binding, since auto-generation is off.
        SetupGrid()
        LoadData()
    End Sub

    Private Sub oDataGridView_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.DefaultValuesNeeded
        ' ServerId is read-only in the grid; new rows take the server the screen was loaded for.
        e.Row.Cells("ServerId").Value = gnServerId
    End Sub

    Private Sub oBindingSource_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBindingSource.ListChanged
        ' Testing HasChanges keeps sorting or resets, which change no data, from causing a write.
        If oDataSet.HasChanges Then bUpdatePending = True
    End Sub

    Private Sub oDataGridView_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles oDataGridView.RowValidated
        ' Changes are written once the user leaves the row.
        If bUpdatePending Then
            ' Sends inserts, updates, and deletes of the table in one call; inserts read their new
            ' Id back through @Id.
            oSqlDataAdapter.Update(oDataSet, "CustomEventActions")
            oDataSet.AcceptChanges()
            bUpdatePending = False
        End If
    End Sub

    Private Sub frmCustomEventActions_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps equal margins on both sides. A form 800 wide with the grid at Left 12 gives a grid
        ' 776 wide.
        oDataGridView.Width = Me.Width - 2 * oDataGridView.Left
        oDataGridView.Height = Me.Height - oDataGridView.Top - 10
    End Sub

    Private Sub oDataGridView_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.UserDeletedRow
        ' Deletes are written at once.
        oSqlDataAdapter.Update(oDataSet, "CustomEventActions")
        ' The same write also saved any other pending edits, so nothing is left pending.
        oDataSet.AcceptChanges()
        bUpdatePending = False
    End Sub

End Class
