' A grid editor for the SimpleSetpoints rows of the current server that writes each change
' straight back to the database. On load it first makes sure the SortOrder column exists. It then
' builds fixed grid columns with widths restored from the user registry, and fills a DataSet
' through one shared data adapter whose update, delete and insert commands are defined here. Edits
' raise a pending flag through the BindingSource. That flag is flushed when a row is validated,
' while a deleted row is flushed at once. Column widths are written back to the registry when the
' form's handle is destroyed.
Imports FendaToCommon.RegistryFunctions
Imports FendaToCommon.ADOSupport

Public Class frmSetpointsConfiguration
    ''' <summary>
    ''' gnServerId is concatenated into the query when the form instance is created, so this
    ''' instance only ever loads rows for the server id current at that moment. Rows arrive ordered
    ''' by SortOrder, and in SQL Server rows whose SortOrder is NULL sort first.
    ''' </summary>
    Dim oSqlDataAdapter As New SqlClient.SqlDataAdapter("Select * From SimpleSetpoints Where ServerId=" & gnServerId & " Order By SortOrder", gsConnectionString)
    Dim oDataSet As New DataSet
    ''' <summary>
    ''' Set by ListChanged only when the DataSet reports unsaved changes. It is cleared after each
    ''' flush in RowValidated or UserDeletedRow.
    ''' </summary>
    Dim bUpdatePending As Boolean = False

    ''' <summary>
    ''' Columns are defined by hand with AutoGenerateColumns off, so only these 17 appear, in this
    ''' order. Each DataPropertyName matches a column of the SimpleSetpoints table, which lets the
    ''' binding set up in LoadData fill them. This must run before LoadData assigns the DataSource.
    ''' </summary>
    Private Sub SetupGrid()
        Dim oColumn As DataGridViewTextBoxColumn
        Dim oCheckBoxColumn As DataGridViewCheckBoxColumn
        Dim nIndex As Integer

        oDataGridView.AutoGenerateColumns = False

        ' Id is read-only because the database assigns it on insert and the insert command copies
        ' it back.
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Visible = True
        oColumn.Name = "Id"
        oColumn.HeaderText = "Id"
        oColumn.DataPropertyName = "Id"
        oDataGridView.Columns.Add(oColumn)

        ' ServerId is read-only because DefaultValuesNeeded fills it for new rows.
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Visible = True
        oColumn.Name = "ServerId"
        oColumn.HeaderText = "ServerId"
        oColumn.DataPropertyName = "ServerId"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "SectionName"
        oColumn.HeaderText = "Section Name (One Screen / Section)"
        oColumn.DataPropertyName = "SectionName"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "Parameter"
        oColumn.HeaderText = "Setpoint Name"
        oColumn.DataPropertyName = "Parameter"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "VarSetpoint"
        oColumn.HeaderText = "Download Value Variable"
        oColumn.DataPropertyName = "VarSetpoint"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "VarUpdate"
        oColumn.HeaderText = "Download Bit Variable"
        oColumn.DataPropertyName = "VarUpdate"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "VarFeedback"
        oColumn.HeaderText = "Feedback Variable"
        oColumn.DataPropertyName = "VarFeedback"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        ' The numeric columns get value types that line up with the Float and Int parameters the
        ' update and insert commands send for the same fields.
        oColumn.ValueType = GetType(Double)
        oColumn.Name = "HighLimit"
        oColumn.HeaderText = "High Limit"
        oColumn.DataPropertyName = "HighLimit"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Double)
        oColumn.Name = "LowLimit"
        oColumn.HeaderText = "Low Limit"
        oColumn.DataPropertyName = "LowLimit"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "Units"
        oColumn.HeaderText = "Units"
        oColumn.DataPropertyName = "Units"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "StringFormat"
        oColumn.HeaderText = "Format String"
        oColumn.DataPropertyName = "StringFormat"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Double)
        oColumn.Name = "SortOrder"
        oColumn.HeaderText = "Sort Order"
        oColumn.DataPropertyName = "SortOrder"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Integer)
        oColumn.Name = "SectionNumber"
        oColumn.HeaderText = "Section Number (N/A)"
        oColumn.DataPropertyName = "SectionNumber"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "Function"
        oColumn.HeaderText = "Function (N/A)"
        oColumn.DataPropertyName = "Function"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Integer)
        oColumn.Name = "PBArrayNum"
        oColumn.HeaderText = "PBArrayNum (N/A)"
        oColumn.DataPropertyName = "PBArrayNum"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Integer)
        oColumn.Name = "PBNum"
        oColumn.HeaderText = "PBNum (N/A)"
        oColumn.DataPropertyName = "PBNum"
        oDataGridView.Columns.Add(oColumn)

        ' The check box stores 0 or 1 in Pushbutton. IndeterminateValue is also 1, matching
        ' TrueValue, so an indeterminate cell is stored as checked.
        oCheckBoxColumn = New DataGridViewCheckBoxColumn
        oCheckBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
        oCheckBoxColumn.FalseValue = 0
        oCheckBoxColumn.TrueValue = 1
        oCheckBoxColumn.IndeterminateValue = 1
        oCheckBoxColumn.Name = "Pushbutton"
        oCheckBoxColumn.HeaderText = "Pushbutton (N/A)"
        oCheckBoxColumn.DataPropertyName = "Pushbutton"
        oDataGridView.Columns.Add(oCheckBoxColumn)

        ' Widths are keyed by column index, giving dgvSetpointsConfiguration0 through
        ' dgvSetpointsConfiguration16. The current width is passed as the default, so the first
        ' run keeps the width the column was created with. Inserting or reordering columns above
        ' shifts the saved widths onto other columns.
        For nIndex = 0 To oDataGridView.Columns.Count - 1
            oDataGridView.Columns(nIndex).Width = CInt(GetUserRegistryValue("UHMI\Editor\SetpointsConfiguration", "dgvSetpointsConfiguration" & nIndex, oDataGridView.Columns(nIndex).Width, False))
        Next
    End Sub

    Private Sub LoadData()
        Dim oParam As SqlClient.SqlParameter
        Dim sSQL As String
        Dim oSqlCommandBuilder As New SqlClient.SqlCommandBuilder(oSqlDataAdapter)

        ' The update writes every editable field except ServerId, matched on Id. Each parameter's
        ' source column has the same name as the DataTable column, so the adapter takes values
        ' from each modified row. A size of 0 leaves the size to be taken from the value.
        sSQL = "Update SimpleSetpoints Set SectionName=@SectionName,Parameter=@Parameter,VarSetpoint=@VarSetpoint,VarUpdate=@VarUpdate,VarFeedback=@VarFeedback,HighLimit=@HighLimit,LowLimit=@LowLimit,Units=@Units,"
        sSQL &= "StringFormat=@StringFormat,SortOrder=@SortOrder,SectionNumber=@SectionNumber,[Function]=@Function,PBArrayNum=@PBArrayNum,PBNum=@PBNum,Pushbutton=@Pushbutton Where Id=@Id"
        oSqlDataAdapter.UpdateCommand = New System.Data.SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@SectionName", SqlDbType.VarChar, 0, "SectionName")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Parameter", SqlDbType.VarChar, 0, "Parameter")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@VarSetpoint", SqlDbType.VarChar, 0, "VarSetpoint")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@VarUpdate", SqlDbType.VarChar, 0, "VarUpdate")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@VarFeedback", SqlDbType.VarChar, 0, "VarFeedback")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@HighLimit", SqlDbType.Float, 0, "HighLimit")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@LowLimit", SqlDbType.Float, 0, "LowLimit")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Units", SqlDbType.VarChar, 0, "Units")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@StringFormat", SqlDbType.VarChar, 0, "StringFormat")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@SortOrder", SqlDbType.Float, 0, "SortOrder")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@SectionNumber", SqlDbType.Int, 0, "SectionNumber")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Function", SqlDbType.VarChar, 0, "Function")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@PBArrayNum", SqlDbType.Int, 0, "PBArrayNum")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@PBNum", SqlDbType.Int, 0, "PBNum")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Pushbutton", SqlDbType.Bit, 0, "Pushbutton")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        ' A delete only needs the row's Id to find the record.
        sSQL = "Delete SimpleSetpoints Where Id=@Id"
        oSqlDataAdapter.DeleteCommand = New System.Data.SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        ' The insert takes ServerId from the new row, where DefaultValuesNeeded placed it.
        ' SCOPE_IDENTITY returns the identity created by this insert in the same scope.
        sSQL = "Insert SimpleSetpoints (ServerId,SectionName,Parameter,VarSetpoint,VarUpdate,VarFeedback,HighLimit,LowLimit,Units,StringFormat,SortOrder,SectionNumber,[Function],PBArrayNum,PBNum,Pushbutton)"
        sSQL &= " Values (@ServerId,@SectionName,@Parameter,@VarSetpoint,@VarUpdate,@VarFeedback,@HighLimit,@LowLimit,@Units,@StringFormat,@SortOrder,@SectionNumber,@Function,@PBArrayNum,@PBNum,@Pushbutton)"
        sSQL &= "; Select @Id=SCOPE_IDENTITY();"
        oSqlDataAdapter.InsertCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@SectionName", SqlDbType.VarChar, 0, "SectionName")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Parameter", SqlDbType.VarChar, 0, "Parameter")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@VarSetpoint", SqlDbType.VarChar, 0, "VarSetpoint")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@VarUpdate", SqlDbType.VarChar, 0, "VarUpdate")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@VarFeedback", SqlDbType.VarChar, 0, "VarFeedback")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@HighLimit", SqlDbType.Float, 0, "HighLimit")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@LowLimit", SqlDbType.Float, 0, "LowLimit")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Units", SqlDbType.VarChar, 0, "Units")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@StringFormat", SqlDbType.VarChar, 0, "StringFormat")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@SortOrder", SqlDbType.Float, 0, "SortOrder")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@SectionNumber", SqlDbType.Int, 0, "SectionNumber")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Function", SqlDbType.VarChar, 0, "Function")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@PBArrayNum", SqlDbType.Int, 0, "PBArrayNum")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@PBNum", SqlDbType.Int, 0, "PBNum")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Pushbutton", SqlDbType.Bit, 0, "Pushbutton")
        ' Because @Id is an output parameter whose source column is Id, the adapter copies the new
        ' identity back into the inserted row. Later updates or deletes of that same row then
        ' target the right record instead of a missing Id.
        oParam = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oParam.Direction = ParameterDirection.Output

        ' Fill creates the SimpleSetpoints table inside the DataSet. Binding the grid through
        ' oBindingSource is what raises ListChanged, which drives the pending flag.
        oSqlDataAdapter.Fill(oDataSet, "SimpleSetpoints")
        oBindingSource.DataSource = oDataSet
        oBindingSource.DataMember = "SimpleSetpoints"
        oDataGridView.DataSource = oBindingSource
    End Sub

    ''' <summary>
    ''' Widths are saved under the same index-based keys that SetupGrid reads.
    ''' </summary>
    Private Sub _HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        Dim nIndex As Integer

        For nIndex = 0 To oDataGridView.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\SetpointsConfiguration", "dgvSetpointsConfiguration" & nIndex, oDataGridView.Columns(nIndex).Width)
        Next
    End Sub

    ''' <summary>
    ''' The column is added only when INFORMATION_SCHEMA reports it missing, so running this on
    ''' every load does no harm. A failure is shown in a message box and loading continues, but the
    ''' select and both write commands still reference SortOrder.
    ''' </summary>
    Private Sub FixTable()
        Dim sSQL As String

        sSQL = "If Not Exists (Select Column_Name From INFORMATION_SCHEMA.columns Where Table_Name = 'SimpleSetpoints' And Column_Name = 'SortOrder') Alter Table SimpleSetpoints ADD SortOrder float NULL; "
        Try
            Call ExecuteSQL(sSQL, gsConnectionString)
        Catch ex As Exception
            MsgBox("Error trying to add column SortOrder to Table SimpleSetpoints:" & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The order matters: the table must have SortOrder before the query uses it, and the columns
    ''' must exist before the data is bound to them.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call FixTable()
        Call SetupGrid()
        Call LoadData()
    End Sub

    ''' <summary>
    ''' A new row gets the current server id so that the insert files it under the server this form
    ''' loaded. It also gets limits of -1000 to 1000 and a one-decimal format string, all of which
    ''' the user can then edit.
    ''' </summary>
    Private Sub _DefaultValuesNeeded(sender As Object, e As DataGridViewRowEventArgs) Handles oDataGridView.DefaultValuesNeeded
        e.Row.Cells("ServerId").Value = gnServerId
        e.Row.Cells("HighLimit").Value = 1000
        e.Row.Cells("LowLimit").Value = -1000
        e.Row.Cells("StringFormat").Value = "0.0"
    End Sub

    ''' <summary>
    ''' ListChanged also fires for events such as binding resets and sorting. The flag is raised
    ''' only when HasChanges is true, so moving between rows without editing triggers no write.
    ''' </summary>
    Private Sub oBS_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles oBindingSource.ListChanged
        If oDataSet.HasChanges Then bUpdatePending = True
    End Sub

    Private Sub _RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles oDataGridView.RowValidated
        ' Update sends every pending change in the table, not only the row just left. If it
        ' throws, the flag stays true, so the next validated row tries again.
        If bUpdatePending Then
            oSqlDataAdapter.Update(oDataSet, "SimpleSetpoints")
            ' AcceptChanges marks every row as unchanged, so the next Update only sends later
            ' edits.
            oDataSet.AcceptChanges()
            bUpdatePending = False
        End If
    End Sub

    ''' <summary>
    ''' The grid keeps equal left and right margins and a 10 pixel gap at the bottom. For example, a
    ''' form 800 wide with the grid at Left 12 gives a grid width of 800 - 24 = 776.
    ''' </summary>
    Private Sub _Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        oDataGridView.Width = Me.Width - 2 * oDataGridView.Left
        oDataGridView.Height = Me.Height - oDataGridView.Top - 10
    End Sub

    ''' <summary>
    ''' A removed row is written at once instead of waiting for RowValidated. The flag is cleared
    ''' because this Update also flushes any other unsaved edits in the table.
    ''' </summary>
    Private Sub _UserDeletedRow(sender As Object, e As DataGridViewRowEventArgs) Handles oDataGridView.UserDeletedRow
        oSqlDataAdapter.Update(oDataSet, "SimpleSetpoints")
        oDataSet.AcceptChanges()
        bUpdatePending = False
    End Sub
End Class
