' Lists, adds, edits and deletes the Trends rows for the current server (gnServerId) in a
' DataGridView that is bound through oBindingSource to a DataSet filled by one SqlDataAdapter. On
' load, SetupGrid builds the columns and restores their widths from the user registry, then
' LoadData gives the adapter its update, delete and insert commands and fills the table. An edit
' raises ListChanged, which sets bUpdatePending, and the next RowValidated writes the pending
' changes back. A deletion by the user is written at once, and column widths are saved when the
' form's handle is destroyed.
Imports System.Data.SqlClient
Imports FendaToCommon.RegistryFunctions

Public Class frmTrends

    Dim oSqlDataAdapter As New SqlDataAdapter(New SqlCommand("Select * From Trends Where ServerId=@ServerId", New SqlConnection(gsConnectionString)))
    ''' <summary>
    ''' Holds the single "Trends" table that the grid edits and that Update writes back from.
    ''' </summary>
    Dim oDataSet As New DataSet
    ''' <summary>
    ''' Set by ListChanged while the DataSet has unsaved changes and cleared after each write, so
    ''' RowValidated calls Update only when there is something to send.
    ''' </summary>
    Private bUpdatePending As Boolean = False

    ''' <summary>
    ''' AutoGenerateColumns is off, so only the columns added here appear, each bound by
    ''' DataPropertyName to the table column of the same name; Id and ServerId are read-only because
    ''' the database and the form supply them.
    ''' </summary>
    Private Sub SetupGrid()
        oDataGridView.AutoGenerateColumns = False

        Dim tbcId As New DataGridViewTextBoxColumn
        tbcId.ReadOnly = True
        tbcId.Visible = True
        tbcId.Name = "Id"
        tbcId.HeaderText = "Id"
        tbcId.DataPropertyName = "Id"
        oDataGridView.Columns.Add(tbcId)

        Dim tbcServerId As New DataGridViewTextBoxColumn
        tbcServerId.ReadOnly = True
        tbcServerId.Visible = True
        tbcServerId.Name = "ServerId"
        tbcServerId.HeaderText = "ServerId"
        tbcServerId.DataPropertyName = "ServerId"
        oDataGridView.Columns.Add(tbcServerId)

        Dim tbcName As New DataGridViewTextBoxColumn
        tbcName.Name = "Name"
        tbcName.HeaderText = "Name"
        tbcName.DataPropertyName = "Name"
        oDataGridView.Columns.Add(tbcName)

        Dim tbcRawHours As New DataGridViewTextBoxColumn
        tbcRawHours.ValueType = GetType(Double)
        tbcRawHours.Name = "RawHours"
        tbcRawHours.HeaderText = "Raw Hours"
        tbcRawHours.DataPropertyName = "RawHours"
        oDataGridView.Columns.Add(tbcRawHours)

        Dim tbcReducedHours As New DataGridViewTextBoxColumn
        tbcReducedHours.ValueType = GetType(Double)
        tbcReducedHours.Name = "ReducedHours"
        tbcReducedHours.HeaderText = "Reduced Hours"
        tbcReducedHours.DataPropertyName = "ReducedHours"
        oDataGridView.Columns.Add(tbcReducedHours)

        Dim tbcRawSampleRateMs As New DataGridViewTextBoxColumn
        tbcRawSampleRateMs.ValueType = GetType(Double)
        tbcRawSampleRateMs.Name = "RawSampleRateMs"
        tbcRawSampleRateMs.HeaderText = "Raw Sample Rate (Ms)"
        tbcRawSampleRateMs.DataPropertyName = "RawSampleRateMs"
        oDataGridView.Columns.Add(tbcRawSampleRateMs)

        Dim tbcReducedSampleRate As New DataGridViewTextBoxColumn
        tbcReducedSampleRate.ValueType = GetType(Double)
        tbcReducedSampleRate.Name = "ReducedSampleRate"
        tbcReducedSampleRate.HeaderText = "Reduction Interval (Samples)"
        tbcReducedSampleRate.DataPropertyName = "ReducedSampleRate"
        oDataGridView.Columns.Add(tbcReducedSampleRate)

        Dim tbcRawBlockSampleCount As New DataGridViewTextBoxColumn
        tbcRawBlockSampleCount.ValueType = GetType(Double)
        tbcRawBlockSampleCount.Name = "RawBlockSampleCount"
        tbcRawBlockSampleCount.HeaderText = "Raw Block Sample Count"
        tbcRawBlockSampleCount.DataPropertyName = "RawBlockSampleCount"
        oDataGridView.Columns.Add(tbcRawBlockSampleCount)

        Dim tbcReducedBlockSampleCount As New DataGridViewTextBoxColumn
        tbcReducedBlockSampleCount.ValueType = GetType(Double)
        tbcReducedBlockSampleCount.Name = "ReducedBlockSampleCount"
        tbcReducedBlockSampleCount.HeaderText = "Reduced Block Sample Count"
        tbcReducedBlockSampleCount.DataPropertyName = "ReducedBlockSampleCount"
        oDataGridView.Columns.Add(tbcReducedBlockSampleCount)

        Dim tbcRawBlockCount As New DataGridViewTextBoxColumn
        ' The two block counts are Integer, matching their SqlDbType.Int parameters in LoadData,
        ' while the other numeric columns match Decimal parameters.
        tbcRawBlockCount.ValueType = GetType(Integer)
        tbcRawBlockCount.Name = "RawBlockCount"
        tbcRawBlockCount.HeaderText = "Raw Block Count"
        tbcRawBlockCount.DataPropertyName = "RawBlockCount"
        oDataGridView.Columns.Add(tbcRawBlockCount)

        Dim tbcReducedBlockCount As New DataGridViewTextBoxColumn
        tbcReducedBlockCount.ValueType = GetType(Integer)
        tbcReducedBlockCount.Name = "ReducedBlockCount"
        tbcReducedBlockCount.HeaderText = "Reduced Block Count"
        tbcReducedBlockCount.DataPropertyName = "ReducedBlockCount"
        oDataGridView.Columns.Add(tbcReducedBlockCount)

        'only set the column width based on previously saved value
        'set column sizing manually in designer
        For i As Integer = 0 To oDataGridView.Columns.Count - 1
            ' Widths are keyed by column index ("Trends0", "Trends1", ...), so inserting or
            ' reordering columns above shifts saved widths onto other columns; the current width
            ' is the fallback when nothing is stored.
            oDataGridView.Columns(i).Width = GetUserRegistryValue("UHMI\Editor\Trends", "Trends" & i, oDataGridView.Columns(i).Width, False)
        Next i
    End Sub

    Private Sub LoadData()
        'Creates a Microsoft SqlCommandBuilder object to automatically generate single-table commands 
        Dim scb As New SqlCommandBuilder(oSqlDataAdapter)
        Dim sSql As String

        'Configures the dataadapters
        '  and creates update, insert, and delete commands

        sSql = "Update Trends " &
        "Set " &
         "Name=@Name,RawHours=@RawHours,ReducedHours=@ReducedHours,RawSampleRateMs=@RawSampleRateMs,ReducedSampleRate=@ReducedSampleRate," &
         "RawBlockSampleCount=@RawBlockSampleCount,ReducedBlockSampleCount=@ReducedBlockSampleCount,RawBlockCount=@RawBlockCount," &
         "ReducedBlockCount=@ReducedBlockCount Where Id=@Id"

        ' All three commands share the select command's connection, and each parameter names a
        ' source column so Update takes its value from the row being written.
        oSqlDataAdapter.UpdateCommand = New SqlCommand(sSql, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@RawHours", SqlDbType.Decimal, 0, "RawHours")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@ReducedHours", SqlDbType.Decimal, 0, "ReducedHours")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@RawSampleRateMs", SqlDbType.Decimal, 0, "RawSampleRateMs")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@ReducedSampleRate", SqlDbType.Decimal, 0, "ReducedSampleRate")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@RawBlockSampleCount", SqlDbType.Decimal, 0, "RawBlockSampleCount")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@ReducedBlockSampleCount", SqlDbType.Decimal, 0, "ReducedBlockSampleCount")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@RawBlockCount", SqlDbType.Int, 0, "RawBlockCount")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@ReducedBlockCount", SqlDbType.Int, 0, "ReducedBlockCount")
        ' Matching on Id alone targets the edited row; ServerId is not in the Set list, so an
        ' update cannot move a row to another server.
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        sSql = "Delete Trends Where Id=@Id"
        oSqlDataAdapter.DeleteCommand = New SqlCommand(sSql, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        sSql = "Insert Trends (ServerId,Name,RawHours,ReducedHours,RawSampleRateMs,ReducedSampleRate,RawBlockSampleCount,ReducedBlockSampleCount,RawBlockCount,ReducedBlockCount)"
        sSql += " Values (@ServerId,@Name,@RawHours,@ReducedHours,@RawSampleRateMs,@ReducedSampleRate,@RawBlockSampleCount,@ReducedBlockSampleCount,@RawBlockCount,@ReducedBlockCount)"
        ' The appended select runs in the same batch, so SCOPE_IDENTITY returns the Id generated
        ' by this insert.
        sSql += "; Select @Id=SCOPE_IDENTITY();"

        oSqlDataAdapter.InsertCommand = New SqlCommand(sSql, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@RawHours", SqlDbType.Decimal, 0, "RawHours")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ReducedHours", SqlDbType.Decimal, 0, "ReducedHours")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@RawSampleRateMs", SqlDbType.Decimal, 0, "RawSampleRateMs")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ReducedSampleRate", SqlDbType.Decimal, 0, "ReducedSampleRate")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@RawBlockSampleCount", SqlDbType.Decimal, 0, "RawBlockSampleCount")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ReducedBlockSampleCount", SqlDbType.Decimal, 0, "ReducedBlockSampleCount")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@RawBlockCount", SqlDbType.Int, 0, "RawBlockCount")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ReducedBlockCount", SqlDbType.Int, 0, "ReducedBlockCount")
        Dim oParameter As SqlParameter = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        ' With the adapter's default row refresh, the output value is copied into the new row's Id
        ' column, so the grid shows the database Id and later updates or deletes of that row can
        ' match it.
        oParameter.Direction = ParameterDirection.Output 'this causes the SCOPE_IDENTITY value to be output in @Id

        ' The server is fixed once at load, so rows belonging to other servers are never loaded or
        ' written.
        oSqlDataAdapter.SelectCommand.Parameters.AddWithValue("@ServerId", gnServerId)
        oSqlDataAdapter.Fill(oDataSet, "Trends")

        ' Binding through oBindingSource rather than straight to the DataSet is what makes edits
        ' raise ListChanged.
        oBindingSource.DataSource = oDataSet
        oBindingSource.DataMember = "Trends"
        oDataGridView.DataSource = oBindingSource
    End Sub

    ''' <summary>
    ''' Saves widths under the same index keys that SetupGrid reads back.
    ''' </summary>
    Private Sub frmTrends_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        'only save column sizing, design sizing should be done in designer
        For i As Integer = 0 To oDataGridView.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\Trends", "Trends" & i, oDataGridView.Columns(i).Width)
        Next i
    End Sub

    ''' <summary>
    ''' The columns must exist before binding, since AutoGenerateColumns is off and the grid would
    ''' otherwise have no columns to show.
    ''' </summary>
    Private Sub frmTrends_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetupGrid()
        LoadData()
    End Sub


    ''' <summary>
    ''' Defaults for a new row; ServerId comes from gnServerId and is sent by the insert command. At
    ''' 10 ms per raw sample, a 6000-sample raw block spans 60,000 ms, and a reduction interval of
    ''' 100 samples gives one reduced value per 1,000 ms, so 60 reduced samples also span 60,000 ms.
    ''' </summary>
    Private Sub dgvTrends_DefaultValuesNeeded(sender As Object, e As DataGridViewRowEventArgs) Handles oDataGridView.DefaultValuesNeeded
        e.Row.Cells("ServerId").Value = gnServerId
        e.Row.Cells("RawHours").Value = 720
        e.Row.Cells("ReducedHours").Value = 8760
        e.Row.Cells("RawSampleRateMs").Value = 10
        e.Row.Cells("ReducedSampleRate").Value = 100
        e.Row.Cells("RawBlockSampleCount").Value = 6000
        e.Row.Cells("ReducedBlockSampleCount").Value = 60

        e.Row.Cells("RawBlockCount").Value = 2
        e.Row.Cells("ReducedBlockCount").Value = 2

    End Sub

    ''' <summary>
    ''' HasChanges looks at the whole DataSet, not just the row that changed, so any unsaved add,
    ''' edit or delete sets the flag.
    ''' </summary>
    Private Sub oBS_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles oBindingSource.ListChanged
        If oDataSet.HasChanges Then
            bUpdatePending = True
        End If
    End Sub


    ''' <summary>
    ''' RowValidated fires once when focus leaves a row, so an edited row is written once rather
    ''' than after each cell. If Update throws, the flag stays set and the next validated row
    ''' retries the write.
    ''' </summary>
    Private Sub dgvTrends_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles oDataGridView.RowValidated
        If bUpdatePending Then
            oSqlDataAdapter.Update(oDataSet, "Trends")
            oDataSet.AcceptChanges()
            bUpdatePending = False
        End If
    End Sub

    ''' <summary>
    ''' The grid keeps a right margin equal to its left offset and leaves 10 pixels below it.
    ''' </summary>
    Private Sub frmTrends_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        'preserve vertical scrollbar
        oDataGridView.Width = Me.Width - (2 * oDataGridView.Left)

        'preserve space below grid for future use
        oDataGridView.Height = Me.Height - oDataGridView.Top - 10
    End Sub

    ''' <summary>
    ''' Writes the deletion at once instead of waiting for RowValidated; Update also sends any other
    ''' pending changes, which is why the flag is cleared here.
    ''' </summary>
    Private Sub dgvTrends_UserDeletedRow(sender As Object, e As DataGridViewRowEventArgs) Handles oDataGridView.UserDeletedRow
        oSqlDataAdapter.Update(oDataSet, "Trends")
        oDataSet.AcceptChanges()
        bUpdatePending = False
    End Sub

End Class
