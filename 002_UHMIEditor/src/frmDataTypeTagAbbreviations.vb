' Lets the user view and edit the abbreviation rows in DataTypeTagAbbreviations that belong to the
' current server (gnServerId) in a bound grid. On load, SetupGrid builds fixed columns and
' restores their widths from the user registry, then LoadData wires hand-written SQL commands to
' the adapter and fills the shared DataSet. Edits set bUpdatePending through ListChanged and are
' written back when the row is validated, while deletions are written immediately. Column widths
' are saved back to the same registry values when the window handle is destroyed.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports FendaToCommon
Public Class frmDataTypeTagAbbreviations
  Dim oSqlDataAdapter As SqlDataAdapter = New SqlDataAdapter("Select * From DataTypeTagAbbreviations Where ServerId=@ServerId", gsConnectionString)
  Dim oDataSet As DataSet = New DataSet
  ''' <summary>
  ''' Set when the bound list changes while the DataSet has unsaved changes, and cleared after each
  ''' write to the database.
  ''' </summary>
  Dim bUpdatePending As Boolean = False

  Private Sub SetupGrid()

    ' With auto-generation off, only the four columns added below appear, and each binds through
    ' DataPropertyName.
    oDataGridView.AutoGenerateColumns = False

    'Add the ID column
    '
    Dim oColumn As New DataGridViewTextBoxColumn
    With oColumn
      .ReadOnly = True
      .Visible = True
      .Name = "Id"
      .HeaderText = "Id"
      .DataPropertyName = "Id"
    End With
    oDataGridView.Columns.Add(oColumn)

    'Add the ServerId column
    '
    oColumn = New DataGridViewTextBoxColumn
    With oColumn
      .ReadOnly = True
      .Visible = True
      .Name = "ServerId"
      .HeaderText = "ServerId"
      .DataPropertyName = "ServerId"
    End With
    oDataGridView.Columns.Add(oColumn)

    'Add a editable text box for "Long"
    '
    oColumn = New DataGridViewTextBoxColumn

    With oColumn
      .Name = "Long"
      .HeaderText = "Long"
      .DataPropertyName = "Long"
    End With
    oDataGridView.Columns.Add(oColumn)

    'Add a editable text box for "Short"
    '
    oColumn = New DataGridViewTextBoxColumn

    With oColumn
      .Name = "Short"
      .HeaderText = "Short"
      .DataPropertyName = "Short"
    End With
    oDataGridView.Columns.Add(oColumn)

    ' Registry value names use the column position, for example DataTypeTagAbbreviations2 for
    ' Long, so reordering columns would apply saved widths to the wrong ones. The current width is
    ' the default, which keeps the designer width on first use.
    For i = 0 To oDataGridView.Columns.Count - 1
      oDataGridView.Columns(i).Width = RegistryFunctions.GetUserRegistryValue("UHMI\Editor\DataTypeTagAbbreviations", "DataTypeTagAbbreviations" & i, oDataGridView.Columns(i).Width(), False)
    Next

  End Sub 'SetupGrid

  Private Sub LoadData()
    Dim oSqlCommandBuilder As SqlCommandBuilder
    Dim sSQL As String

    oSqlCommandBuilder = New SqlCommandBuilder(oSqlDataAdapter)

    sSQL = "Update DataTypeTagAbbreviations Set Long=@Long,Short=@Short Where Id=@Id"
    oSqlDataAdapter.UpdateCommand = New SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
    oSqlDataAdapter.UpdateCommand.Parameters.Add("@Long", SqlDbType.VarChar, 0, "Long")
    oSqlDataAdapter.UpdateCommand.Parameters.Add("@Short", SqlDbType.Text, 0, "Short")
    oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

    sSQL = "Delete DataTypeTagAbbreviations Where Id=@Id"
    oSqlDataAdapter.DeleteCommand = New SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
    oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

    sSQL = "Insert DataTypeTagAbbreviations (ServerId,Long,Short)"
    sSQL &= " Values (@ServerId,@Long,@Short)"
    ' SCOPE_IDENTITY returns the identity created by this insert, and the output @Id parameter
    ' mapped to Id copies it back into the new row.
    sSQL &= "; Select @Id=SCOPE_IDENTITY();"

    oSqlDataAdapter.InsertCommand = New SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
    oSqlDataAdapter.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
    oSqlDataAdapter.InsertCommand.Parameters.Add("@Long", SqlDbType.VarChar, 0, "Long")
    oSqlDataAdapter.InsertCommand.Parameters.Add("@Short", SqlDbType.Text, 0, "Short")
    Dim oSqlParameter As SqlParameter = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
    oSqlParameter.Direction = ParameterDirection.Output

    ' The parameter is added here, not when the adapter is declared, so it picks up the current
    ' gnServerId.
    oSqlDataAdapter.SelectCommand.Parameters.AddWithValue("@ServerId", gnServerId)
    oSqlDataAdapter.Fill(oDataSet, "DataTypeTagAbbreviations")
    oBindingSource.DataSource = oDataSet
    oBindingSource.DataMember = "DataTypeTagAbbreviations"
    oDataGridView.DataSource = oBindingSource

  End Sub 'LoadData

  Private Sub _HandleDestroyed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.HandleDestroyed

    For i = 0 To oDataGridView.Columns.Count - 1
      RegistryFunctions.SetUserRegistryValue("UHMI\Editor\DataTypeTagAbbreviations", "DataTypeTagAbbreviations" & i, oDataGridView.Columns(i).Width())
    Next

  End Sub

  Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    SetupGrid()
    LoadData()
  End Sub

  Private Sub oDataGridView_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.DefaultValuesNeeded
    ' ServerId is read-only in the grid, so new rows get the current server here, and the insert
    ' command then receives it.
    e.Row.Cells("ServerId").Value = gnServerId

  End Sub

  Private Sub oBS_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBindingSource.ListChanged
    ' HasChanges keeps list changes that do not change the data, such as the initial bind, from
    ' starting a write.
    If (oDataSet.HasChanges()) Then
      bUpdatePending = True
    End If
  End Sub

  Private Sub oDataGridView_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles oDataGridView.RowValidated

    If bUpdatePending Then
      ' Update sends inserts and updates for the whole table, not just the validated row, and
      ' AcceptChanges then marks every row unchanged so HasChanges stays false until the next
      ' edit.
      oSqlDataAdapter.Update(oDataSet, "DataTypeTagAbbreviations")
      oDataSet.AcceptChanges()
      bUpdatePending = False
    End If

  End Sub

  Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    ' Keeps the right margin equal to the grid's left offset and leaves 10 pixels below it.
    oDataGridView.Width = Me.Width - 2 * oDataGridView.Left
    oDataGridView.Height = Me.Height - oDataGridView.Top - 10
  End Sub

  Private Sub oDataGridView_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.UserDeletedRow
    ' Deletion does not wait for row validation, so the row is removed from the database as soon
    ' as the user deletes it.
    oSqlDataAdapter.Update(oDataSet, "DataTypeTagAbbreviations")
    oDataSet.AcceptChanges()
    bUpdatePending = False
  End Sub

End Class
