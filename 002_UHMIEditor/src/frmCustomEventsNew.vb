' Lets the user view and edit the CustomEvents rows for the current server in a DataGridView and
' writes each change back to SQL Server. On load, the form first reads whether event classes are
' available, then builds the columns, then configures the adapter's commands and fills the data,
' because that flag decides both the extra column and the extra SQL parameter. Edits flow from the
' grid through the binding source into the DataSet. ListChanged marks an update as pending, and
' RowValidated or UserDeletedRow sends it to the database. RowPrePaint greys out the cells that
' don't apply to each row's record type, and the Flags, EventClassMask and TimeOfDay cells are
' edited through modal popups whose results are written back later with BeginInvoke.
Imports System.Data.SqlClient
Imports FendaToCommon.RegistryFunctions

Public Class frmCustomEventsNew
    ''' <summary>
    ''' The server id is concatenated into the select when the form is constructed, so the grid only
    ''' ever holds rows for the gnServerId value at that moment. The update, delete and insert
    ''' commands built in LoadData reuse this select command's connection.
    ''' </summary>
    Private oSqlDataAdapter As New SqlDataAdapter("Select * From CustomEvents Where ServerId=" & gnServerId, gsConnectionString)
    ''' <summary>
    ''' Holds the single "CustomEvents" table that the binding source, the grid and every
    ''' Update/AcceptChanges call share.
    ''' </summary>
    Private oDataSet As New DataSet()

    Dim bEventClassesAvailable As Boolean = False

    ''' <summary>
    ''' Raised by ListChanged only when the DataSet really has changes, and cleared after each save,
    ''' so that RowValidated skips the database round trip for rows the user merely passed through.
    ''' </summary>
    Dim bUpdatePending As Boolean = False

    ''' <summary>
    ''' Matches DataGridEndEditInteger so it can be queued with BeginInvoke; X of the Point is the
    ''' column index and Y is the row index.
    ''' </summary>
    Delegate Sub dDataGridEndEditInteger(ByVal oRowAndColumnIndexes As Point, ByVal nValue As Integer)

    ''' <summary>
    ''' Matches DataGridEndEditString, with the same Point convention as the integer delegate.
    ''' </summary>
    Delegate Sub dDataGridEndEditString(ByVal oRowAndColumnIndexes As Point, ByVal sValue As String)

    ''' <summary>
    ''' Builds every column by hand, because AutoGenerateColumns is off, so only these columns
    ''' appear, in this order. The other handlers find cells by these Name values, so renaming a
    ''' column breaks them.
    ''' </summary>
    Private Sub SetupGrid()
        Dim oColumnStyle As DataGridViewTextBoxColumn

        oDataGridView.AutoGenerateColumns = False

        ' Id and ServerId are read-only here: Id comes back from the insert's output parameter,
        ' and ServerId is filled in by DefaultValuesNeeded.
        oColumnStyle = New DataGridViewTextBoxColumn()
        oColumnStyle.ReadOnly = True
        oColumnStyle.Visible = True
        oColumnStyle.Name = "Id"
        oColumnStyle.HeaderText = "Id"
        oColumnStyle.DataPropertyName = "Id"
        oDataGridView.Columns.Add(oColumnStyle)

        oColumnStyle = New DataGridViewTextBoxColumn()
        oColumnStyle.ReadOnly = True
        oColumnStyle.Visible = True
        oColumnStyle.Name = "ServerId"
        oColumnStyle.HeaderText = "ServerId"
        oColumnStyle.DataPropertyName = "ServerId"
        oDataGridView.Columns.Add(oColumnStyle)

        oColumnStyle = New DataGridViewTextBoxColumn()
        oColumnStyle.Name = "Name"
        oColumnStyle.HeaderText = "Name"
        oColumnStyle.DataPropertyName = "Name"
        oDataGridView.Columns.Add(oColumnStyle)

        oColumnStyle = New DataGridViewTextBoxColumn()
        oColumnStyle.Name = "Description"
        oColumnStyle.HeaderText = "Description"
        oColumnStyle.DataPropertyName = "Description"
        oDataGridView.Columns.Add(oColumnStyle)

        Dim oCategoryDS As New DataSet
        Dim oCategoryStyle As DataGridViewComboBoxColumn
        ' The category list comes from EventCategories for this server. An extra "<None>" row with
        ' a DBNull Id lets the user pick no category, which binds NULL to TriggerCategoryId. That
        ' row is added only to this in-memory lookup table and is never saved.
        oCategoryDS = GetDataSet("Select * From EventCategories Where ServerId = " & gnServerId, "EventCategories", gsConnectionString)
        Dim oNewRow As DataRow = oCategoryDS.Tables("EventCategories").NewRow
        oNewRow("Name") = "<None>"
        oNewRow("Id") = DBNull.Value
        oCategoryDS.Tables("EventCategories").Rows.Add(oNewRow)
        oCategoryStyle = New DataGridViewComboBoxColumn()
        oCategoryStyle.SortMode = DataGridViewColumnSortMode.Automatic
        oCategoryStyle.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        oCategoryStyle.DataSource = oCategoryDS.Tables("EventCategories")
        oCategoryStyle.DisplayMember = "Name"
        oCategoryStyle.ValueMember = "Id"
        oCategoryStyle.Name = "TriggerCategoryId"
        oCategoryStyle.HeaderText = "Event"
        oCategoryStyle.DataPropertyName = "TriggerCategoryId"
        oDataGridView.Columns.Add(oCategoryStyle)

        'Record Type
        Dim oRecordTypeDS As New DataSet
        ' The record types are fixed in code: 1 Tags, 2 Time of Day, 3 Interval. These ids are
        ' what RowPrePaint tests and what DefaultValuesNeeded assigns.
        Dim oTable As DataTable = New DataTable("RecordTypes")
        oTable.Columns.Add("Name", GetType(String))
        oTable.Columns.Add("Id", GetType(Integer))
        oRecordTypeDS.Tables.Add(oTable)
        Dim oRow As DataRow = oRecordTypeDS.Tables("RecordTypes").NewRow
        oRow("Name") = "Tags"
        oRow("Id") = 1
        oRecordTypeDS.Tables("RecordTypes").Rows.Add(oRow)
        oRow = oRecordTypeDS.Tables("RecordTypes").NewRow
        oRow("Name") = "Time of Day"
        oRow("Id") = 2
        oRecordTypeDS.Tables("RecordTypes").Rows.Add(oRow)
        oRow = oRecordTypeDS.Tables("RecordTypes").NewRow
        oRow("Name") = "Interval"
        oRow("Id") = 3
        oRecordTypeDS.Tables("RecordTypes").Rows.Add(oRow)
        Dim oRecordTypeStyle As DataGridViewComboBoxColumn
        oRecordTypeStyle = New DataGridViewComboBoxColumn()
        oRecordTypeStyle.SortMode = DataGridViewColumnSortMode.Automatic
        oRecordTypeStyle.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        oRecordTypeStyle.DataSource = oRecordTypeDS.Tables("RecordTypes")
        oRecordTypeStyle.DisplayMember = "Name"
        oRecordTypeStyle.ValueMember = "Id"
        oRecordTypeStyle.Name = "RecordType"
        oRecordTypeStyle.HeaderText = "Record Type"
        oRecordTypeStyle.DataPropertyName = "RecordType"
        oDataGridView.Columns.Add(oRecordTypeStyle)

        oColumnStyle = New DataGridViewTextBoxColumn()
        oColumnStyle.Name = "Expression"
        oColumnStyle.HeaderText = "Expression"
        oColumnStyle.DataPropertyName = "Expression"
        oDataGridView.Columns.Add(oColumnStyle)

        oColumnStyle = New DataGridViewTextBoxColumn()
        oColumnStyle.Name = "TimeOfDay"
        oColumnStyle.HeaderText = "Time(s) Of Day"
        oColumnStyle.DataPropertyName = "TimeOfDay"
        oDataGridView.Columns.Add(oColumnStyle)

        oColumnStyle = New DataGridViewTextBoxColumn()
        oColumnStyle.Name = "IntervalCount"
        oColumnStyle.HeaderText = "Interval Count"
        oColumnStyle.DataPropertyName = "IntervalCount"
        oDataGridView.Columns.Add(oColumnStyle)

        ' Lookup for the Interval column: 1 Seconds, 2 Minutes, 3 Hours. It is paired with
        ' IntervalCount, so a count of 40 with Interval 1 shows as 40 and Seconds.
        Dim oIntervalDS As New DataSet
        Dim oIntervalTable As DataTable = New DataTable("Interval")
        oIntervalTable.Columns.Add("Name", GetType(String))
        oIntervalTable.Columns.Add("Id", GetType(Integer))
        oIntervalDS.Tables.Add(oIntervalTable)
        oRow = oIntervalDS.Tables("Interval").NewRow
        oRow("Name") = "Seconds"
        oRow("Id") = 1
        oIntervalDS.Tables("Interval").Rows.Add(oRow)
        oRow = oIntervalDS.Tables("Interval").NewRow
        oRow("Name") = "Minutes"
        oRow("Id") = 2
        oIntervalDS.Tables("Interval").Rows.Add(oRow)
        oRow = oIntervalDS.Tables("Interval").NewRow
        oRow("Name") = "Hours"
        oRow("Id") = 3
        oIntervalDS.Tables("Interval").Rows.Add(oRow)
        Dim oIntervalStyle As DataGridViewComboBoxColumn
        oIntervalStyle = New DataGridViewComboBoxColumn()
        oIntervalStyle.SortMode = DataGridViewColumnSortMode.Automatic
        oIntervalStyle.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        oIntervalStyle.DataSource = oIntervalDS.Tables("Interval")
        oIntervalStyle.DisplayMember = "Name"
        oIntervalStyle.ValueMember = "Id"
        oIntervalStyle.Name = "Interval"
        oIntervalStyle.HeaderText = "Interval"
        oIntervalStyle.DataPropertyName = "Interval"
        oDataGridView.Columns.Add(oIntervalStyle)

        oColumnStyle = New DataGridViewTextBoxColumn()
        oColumnStyle.Name = "Flags"
        oColumnStyle.HeaderText = "Flags"
        oColumnStyle.DataPropertyName = "Flags"
        oDataGridView.Columns.Add(oColumnStyle)

        oColumnStyle = New DataGridViewTextBoxColumn()
        oColumnStyle.Name = "EventText"
        oColumnStyle.HeaderText = "Event Text"
        oColumnStyle.DataPropertyName = "EventText"
        oDataGridView.Columns.Add(oColumnStyle)

        ' This column is added only when event classes are available, so the grid has 12 columns
        ' without it and 13 with it.
        If bEventClassesAvailable = True Then
            oColumnStyle = New DataGridViewTextBoxColumn()
            oColumnStyle.Name = "EventClassMask"
            oColumnStyle.HeaderText = "Event Class Mask"
            oColumnStyle.DataPropertyName = "EventClassMask"
            oDataGridView.Columns.Add(oColumnStyle)
        End If

        ' Each width is read from the user registry under a key built from the column's position,
        ' for example "CustomEvents0" for Id, falling back to the current width. Because the keys
        ' are positional, inserting a column shifts the saved widths onto different columns.
        Dim nCount As Integer
        For nCount = 0 To oDataGridView.Columns.Count - 1
            oDataGridView.Columns(nCount).Width = CInt(GetUserRegistryValue("UHMI\Editor\CustomEvents", "CustomEvents" & nCount, oDataGridView.Columns(nCount).Width, False))
        Next
    End Sub

    ''' <summary>
    ''' Replaces the adapter's commands with explicit parameterized SQL, then fills the DataSet and
    ''' binds it. It must run after SetupGrid so the prebuilt columns bind by DataPropertyName.
    ''' </summary>
    Private Sub LoadData()
        Dim oCB As New SqlCommandBuilder(oSqlDataAdapter)
        Dim sUpdateCommand As String
        Dim oParameter As SqlParameter
        ' The two statements differ only by EventClassMask, which is kept in step with the column
        ' added in SetupGrid.
        If bEventClassesAvailable = True Then
            sUpdateCommand = "Update CustomEvents Set RecordType=@RecordType,Name=@Name,Description=@Description,Expression=@Expression,TriggerCategoryId=@TriggerCategoryId,TimeOfDay=@TimeOfDay,IntervalCount=@IntervalCount,Interval=@Interval,Flags=@Flags,EventText=@EventText,EventClassMask=@EventClassMask Where Id=@Id"
        Else
            sUpdateCommand = "Update CustomEvents Set RecordType=@RecordType,Name=@Name,Description=@Description,Expression=@Expression,TriggerCategoryId=@TriggerCategoryId,TimeOfDay=@TimeOfDay,IntervalCount=@IntervalCount,Interval=@Interval,Flags=@Flags,EventText=@EventText Where Id=@Id"
        End If
        oSqlDataAdapter.UpdateCommand = New SqlCommand(sUpdateCommand, oSqlDataAdapter.SelectCommand.Connection)
        ' Each parameter names its source column with size 0. At Update time the adapter takes the
        ' value for each changed row from that column, and @Id feeds the WHERE clause.
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@RecordType", SqlDbType.Int, 0, "RecordType")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Description", SqlDbType.VarChar, 0, "Description")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Expression", SqlDbType.VarChar, 0, "Expression")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@TriggerCategoryId", SqlDbType.Int, 0, "TriggerCategoryId")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@TimeOfDay", SqlDbType.VarChar, 0, "TimeOfDay")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@IntervalCount", SqlDbType.Int, 0, "IntervalCount")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Interval", SqlDbType.Int, 0, "Interval")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Flags", SqlDbType.Int, 0, "Flags")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@EventText", SqlDbType.VarChar, 0, "EventText")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        If bEventClassesAvailable = True Then
            oSqlDataAdapter.UpdateCommand.Parameters.Add("@EventClassMask", SqlDbType.Int, 0, "EventClassMask")
        End If

        Dim sDeleteCommand As String
        ' A delete matches on Id alone.
        sDeleteCommand = "Delete CustomEvents Where Id=@Id"
        oSqlDataAdapter.DeleteCommand = New SqlCommand(sDeleteCommand, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        Dim sInsertCommand As String
        ' The insert ends by selecting SCOPE_IDENTITY() into @Id, so the new row's identity is
        ' returned in the same batch.
        If bEventClassesAvailable = True Then
            sInsertCommand = "Insert CustomEvents (ServerId,RecordType,Name,Description,Expression,TriggerCategoryId,TimeOfDay,IntervalCount,Interval,Flags,EventText,EventClassMask)"
            sInsertCommand = sInsertCommand & " Values (@ServerId,@RecordType,@Name,@Description,@Expression,@TriggerCategoryId,@TimeOfDay,@IntervalCount,@Interval,@Flags,@EventText,@EventClassMask)"
            sInsertCommand = sInsertCommand & "; Select @Id=SCOPE_IDENTITY();"
        Else
            sInsertCommand = "Insert CustomEvents (ServerId,RecordType,Name,Description,Expression,TriggerCategoryId,TimeOfDay,IntervalCount,Interval,Flags,EventText)"
            sInsertCommand = sInsertCommand & " Values (@ServerId,@RecordType,@Name,@Description,@Expression,@TriggerCategoryId,@TimeOfDay,@IntervalCount,@Interval,@Flags,@EventText)"
            sInsertCommand = sInsertCommand & "; Select @Id=SCOPE_IDENTITY();"
        End If
        oSqlDataAdapter.InsertCommand = New SqlCommand(sInsertCommand, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@RecordType", SqlDbType.Int, 0, "RecordType")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Description", SqlDbType.VarChar, 0, "Description")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Expression", SqlDbType.VarChar, 0, "Expression")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@TriggerCategoryId", SqlDbType.Int, 0, "TriggerCategoryId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@TimeOfDay", SqlDbType.VarChar, 0, "TimeOfDay")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@IntervalCount", SqlDbType.Int, 0, "IntervalCount")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Interval", SqlDbType.Int, 0, "Interval")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Flags", SqlDbType.Int, 0, "Flags")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@EventText", SqlDbType.VarChar, 0, "EventText")
        If bEventClassesAvailable = True Then
            oSqlDataAdapter.InsertCommand.Parameters.Add("@EventClassMask", SqlDbType.Int, 0, "EventClassMask")
        End If
        ' Because @Id is an output parameter mapped to the Id column, the adapter writes the new
        ' identity back into the inserted DataRow. Later updates or deletes of that row then
        ' target the right record.
        oParameter = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oParameter.Direction = ParameterDirection.Output

        ' The table is filled only after all commands are configured; Fill opens and closes the
        ' connection itself if it is closed.
        oSqlDataAdapter.Fill(oDataSet, "CustomEvents")

        ' The binding source sits between the DataSet and the grid so that its ListChanged event
        ' can track pending changes.
        oBindingSource.DataSource = oDataSet
        oBindingSource.DataMember = "CustomEvents"
        oDataGridView.DataSource = oBindingSource

    End Sub

    ''' <summary>
    ''' Saves each column's width under the same positional keys that SetupGrid reads, so widths
    ''' survive between sessions.
    ''' </summary>
    Private Sub _HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        Dim nCount As Integer
        For nCount = 0 To oDataGridView.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\CustomEvents", "CustomEvents" & nCount, oDataGridView.Columns(nCount).Width)
        Next
    End Sub

    ''' <summary>
    ''' The order matters: the flag first, then the columns that depend on it, then the commands and
    ''' data that depend on both.
    ''' </summary>
    Private Sub _Load(sender As Object, e As EventArgs) Handles MyBase.Load
        bEventClassesAvailable = EventClassesAvailable()
        SetupGrid()
        LoadData()
    End Sub

    ''' <summary>
    ''' For the RecordType combo the change is committed as soon as the cell becomes dirty. The
    ''' row's value then changes at once and RowPrePaint re-greys the dependent cells without
    ''' waiting for the user to leave the cell.
    ''' </summary>
    Private Sub oDataGridView_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles oDataGridView.CurrentCellDirtyStateChanged
        If oDataGridView.Columns(oDataGridView.CurrentCell.ColumnIndex).Name = "RecordType" Then
            oDataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' A new row gets the current server id, which the user can't edit because that column is
    ''' read-only. It also gets RecordType 1, so it starts as Tags, with only Expression editable.
    ''' </summary>
    Private Sub _DefaultValuesNeeded(sender As Object, e As DataGridViewRowEventArgs) Handles oDataGridView.DefaultValuesNeeded
        e.Row.Cells("ServerId").Value = gnServerId
        e.Row.Cells("RecordType").Value = 1 'default to Tags
    End Sub

    ''' <summary>
    ''' ListChanged fires for many kinds of list change, so the flag is raised only when the DataSet
    ''' really holds unsaved changes.
    ''' </summary>
    Private Sub oBS_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBindingSource.ListChanged
        If oDataSet.HasChanges() = True Then
            bUpdatePending = True
        End If
    End Sub

    ''' <summary>
    ''' Once the user leaves a row, the whole table is sent in one Update, which inserts, updates or
    ''' deletes each row according to its state. AcceptChanges then marks every row unchanged. If
    ''' Update throws, the last two lines are skipped, so the flag stays set and the row states are
    ''' kept.
    ''' </summary>
    Private Sub _RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles oDataGridView.RowValidated
        If bUpdatePending Then
            oSqlDataAdapter.Update(oDataSet, "CustomEvents")
            oDataSet.AcceptChanges()
            bUpdatePending = False
        End If
    End Sub

    ''' <summary>
    ''' Stretches the grid to the form, with equal margins left and right and 10 px below it. For
    ''' example, a form 800 wide with the grid at Left 12 gives a grid width of 776.
    ''' </summary>
    Private Sub _Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        oDataGridView.Width = Me.Width - 2 * oDataGridView.Left
        oDataGridView.Height = Me.Height - oDataGridView.Top - 10
    End Sub

    Private Sub _UserDeletedRow(sender As Object, e As DataGridViewRowEventArgs) Handles oDataGridView.UserDeletedRow
        'As soon as the user deletes a row - save the change
        oSqlDataAdapter.Update(oDataSet, "CustomEvents")
        ' Every pending change, including edits in other rows, goes out in the same Update, so
        ' clearing the flag here matches what was saved.
        oDataSet.AcceptChanges()
        bUpdatePending = False
    End Sub

    ''' <summary>
    ''' Runs before each row is painted, so each cell's ReadOnly state and colours always follow
    ''' that row's current RecordType. Type 1, or no value yet, enables only Expression; type 2
    ''' enables only TimeOfDay; type 3 enables Interval and IntervalCount. Disabled cells get the
    ''' Control back colour and LightGray text, and re-enabled cells take back their column's
    ''' default colours. Any other value leaves the cells as they were last set.
    ''' </summary>
    Private Sub oDataGridView_RowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs) Handles oDataGridView.RowPrePaint
        'Make the columns that do not apply to the row's record type read only and grey them out
        If oDataGridView(oDataGridView.Columns("RecordType").DisplayIndex, e.RowIndex).Value = 1 OrElse oDataGridView(oDataGridView.Columns("RecordType").DisplayIndex, e.RowIndex).Value Is Nothing Then
            'tags
            'Expression
            oDataGridView(oDataGridView.Columns("Expression").DisplayIndex, e.RowIndex).ReadOnly = False
            oDataGridView(oDataGridView.Columns("Expression").DisplayIndex, e.RowIndex).Style.BackColor = oDataGridView(oDataGridView.Columns("Expression").DisplayIndex, e.RowIndex).OwningColumn.DefaultCellStyle.BackColor
            oDataGridView(oDataGridView.Columns("Expression").DisplayIndex, e.RowIndex).Style.ForeColor = oDataGridView(oDataGridView.Columns("Expression").DisplayIndex, e.RowIndex).OwningColumn.DefaultCellStyle.ForeColor
            'Time Of Day
            oDataGridView(oDataGridView.Columns("TimeOfDay").DisplayIndex, e.RowIndex).ReadOnly = True
            oDataGridView(oDataGridView.Columns("TimeOfDay").DisplayIndex, e.RowIndex).Style.BackColor = System.Drawing.SystemColors.Control
            oDataGridView(oDataGridView.Columns("TimeOfDay").DisplayIndex, e.RowIndex).Style.ForeColor = System.Drawing.Color.LightGray
            'Interval
            oDataGridView(oDataGridView.Columns("Interval").DisplayIndex, e.RowIndex).ReadOnly = True
            oDataGridView(oDataGridView.Columns("Interval").DisplayIndex, e.RowIndex).Style.BackColor = System.Drawing.SystemColors.Control
            oDataGridView(oDataGridView.Columns("Interval").DisplayIndex, e.RowIndex).Style.ForeColor = System.Drawing.Color.LightGray
            'Interval Count
            oDataGridView(oDataGridView.Columns("IntervalCount").DisplayIndex, e.RowIndex).ReadOnly = True
            oDataGridView(oDataGridView.Columns("IntervalCount").DisplayIndex, e.RowIndex).Style.BackColor = System.Drawing.SystemColors.Control
            oDataGridView(oDataGridView.Columns("IntervalCount").DisplayIndex, e.RowIndex).Style.ForeColor = System.Drawing.Color.LightGray
        ElseIf oDataGridView(oDataGridView.Columns("RecordType").DisplayIndex, e.RowIndex).Value = 2 Then
            'time of day
            'Expression
            oDataGridView(oDataGridView.Columns("Expression").DisplayIndex, e.RowIndex).ReadOnly = True
            oDataGridView(oDataGridView.Columns("Expression").DisplayIndex, e.RowIndex).Style.BackColor = System.Drawing.SystemColors.Control
            oDataGridView(oDataGridView.Columns("Expression").DisplayIndex, e.RowIndex).Style.ForeColor = System.Drawing.Color.LightGray
            'Time Of Day
            oDataGridView(oDataGridView.Columns("TimeOfDay").DisplayIndex, e.RowIndex).ReadOnly = False
            oDataGridView(oDataGridView.Columns("TimeOfDay").DisplayIndex, e.RowIndex).Style.BackColor = oDataGridView(oDataGridView.Columns("TimeOfDay").DisplayIndex, e.RowIndex).OwningColumn.DefaultCellStyle.BackColor
            oDataGridView(oDataGridView.Columns("TimeOfDay").DisplayIndex, e.RowIndex).Style.ForeColor = oDataGridView(oDataGridView.Columns("TimeOfDay").DisplayIndex, e.RowIndex).OwningColumn.DefaultCellStyle.ForeColor
            'Interval
            oDataGridView(oDataGridView.Columns("Interval").DisplayIndex, e.RowIndex).ReadOnly = True
            oDataGridView(oDataGridView.Columns("Interval").DisplayIndex, e.RowIndex).Style.BackColor = System.Drawing.SystemColors.Control
            oDataGridView(oDataGridView.Columns("Interval").DisplayIndex, e.RowIndex).Style.ForeColor = System.Drawing.Color.LightGray
            'Interval Count
            oDataGridView(oDataGridView.Columns("IntervalCount").DisplayIndex, e.RowIndex).ReadOnly = True
            oDataGridView(oDataGridView.Columns("IntervalCount").DisplayIndex, e.RowIndex).Style.BackColor = System.Drawing.SystemColors.Control
            oDataGridView(oDataGridView.Columns("IntervalCount").DisplayIndex, e.RowIndex).Style.ForeColor = System.Drawing.Color.LightGray
        ElseIf oDataGridView(oDataGridView.Columns("RecordType").DisplayIndex, e.RowIndex).Value = 3 Then
            'Time interval(e.g.every 2 hours / every 40 seconds)
            'Expression
            oDataGridView(oDataGridView.Columns("Expression").DisplayIndex, e.RowIndex).ReadOnly = True
            oDataGridView(oDataGridView.Columns("Expression").DisplayIndex, e.RowIndex).Style.BackColor = System.Drawing.SystemColors.Control
            oDataGridView(oDataGridView.Columns("Expression").DisplayIndex, e.RowIndex).Style.ForeColor = System.Drawing.Color.LightGray
            'Time Of Day
            oDataGridView(oDataGridView.Columns("TimeOfDay").DisplayIndex, e.RowIndex).ReadOnly = True
            oDataGridView(oDataGridView.Columns("TimeOfDay").DisplayIndex, e.RowIndex).Style.BackColor = System.Drawing.SystemColors.Control
            oDataGridView(oDataGridView.Columns("TimeOfDay").DisplayIndex, e.RowIndex).Style.ForeColor = System.Drawing.Color.LightGray
            'Interval
            oDataGridView(oDataGridView.Columns("Interval").DisplayIndex, e.RowIndex).ReadOnly = False
            oDataGridView(oDataGridView.Columns("Interval").DisplayIndex, e.RowIndex).Style.BackColor = oDataGridView(oDataGridView.Columns("Interval").DisplayIndex, e.RowIndex).OwningColumn.DefaultCellStyle.BackColor
            oDataGridView(oDataGridView.Columns("Interval").DisplayIndex, e.RowIndex).Style.ForeColor = oDataGridView(oDataGridView.Columns("Interval").DisplayIndex, e.RowIndex).OwningColumn.DefaultCellStyle.ForeColor
            'Interval Count
            oDataGridView(oDataGridView.Columns("IntervalCount").DisplayIndex, e.RowIndex).ReadOnly = False
            oDataGridView(oDataGridView.Columns("IntervalCount").DisplayIndex, e.RowIndex).Style.BackColor = oDataGridView(oDataGridView.Columns("IntervalCount").DisplayIndex, e.RowIndex).OwningColumn.DefaultCellStyle.BackColor
            oDataGridView(oDataGridView.Columns("IntervalCount").DisplayIndex, e.RowIndex).Style.ForeColor = oDataGridView(oDataGridView.Columns("IntervalCount").DisplayIndex, e.RowIndex).OwningColumn.DefaultCellStyle.ForeColor
        End If
    End Sub

    ''' <summary>
    ''' Called later through BeginInvoke once the popup has closed. Ending the in-cell edit first
    ''' keeps the editing control from writing its own text over the popup's value. Setting the cell
    ''' value then pushes it into the bound DataRow.
    ''' </summary>
    Private Sub DataGridEndEditString(ByVal oRowAndColumnIndexes As Point, ByVal sValue As String)
        oDataGridView.EndEdit()
        oDataGridView(oRowAndColumnIndexes.X, oRowAndColumnIndexes.Y).Value = sValue
    End Sub

    ''' <summary>
    ''' The integer counterpart, used for the Flags and EventClassMask popups.
    ''' </summary>
    Private Sub DataGridEndEditInteger(ByVal oRowAndColumnIndexes As Point, ByVal nValue As Integer)
        oDataGridView.EndEdit()
        oDataGridView(oRowAndColumnIndexes.X, oRowAndColumnIndexes.Y).Value = nValue
    End Sub

    ''' <summary>
    ''' For the Flags, EventClassMask and TimeOfDay columns, the cell is edited through a modal
    ''' popup instead of the usual in-cell text box. The current cell address gives the column (X)
    ''' and row (Y).
    ''' </summary>
    Private Sub oDataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles oDataGridView.EditingControlShowing
        Dim oPoint As Point

        oPoint = oDataGridView.CurrentCellAddress

        Select Case oDataGridView.Columns(oPoint.X).Name
            Case "EventClassMask"
                ' The popup's top-left corner is set at the cell's corner in screen coordinates.
                ' If its right edge plus 20 px would pass the screen's working area, the popup
                ' moves left so that it ends 20 px inside. For example, with the cell at screen X
                ' 1700, a popup 300 wide and the right edge at 1920, the check gives 2020 > 1920,
                ' so X moves left by (2000 - 1920) + 20 = 100, to 1600.
                Dim oRectangle As Rectangle = oDataGridView.GetCellDisplayRectangle(oPoint.X, oPoint.Y, True)
                Dim oEventClassMaskPopup As New frmEventClassMaskPopup
                ' Val reads the leading number of the cell's displayed text, so an empty cell
                ' starts the popup at 0.
                oEventClassMaskPopup.nEventClassMask = CInt(Val(oDataGridView(oPoint.X, oPoint.Y).FormattedValue.ToString()))
                Dim oScreen As Screen = Screen.FromControl(Me)
                Dim oLocation As Point = New Point(oRectangle.X, oRectangle.Y)
                If oDataGridView.PointToScreen(oLocation).X + oEventClassMaskPopup.Width + 20 > oScreen.WorkingArea.Right Then
                    oLocation.X = oLocation.X - ((oDataGridView.PointToScreen(oLocation).X + oEventClassMaskPopup.Width) - oScreen.WorkingArea.Right + 20)
                End If
                oEventClassMaskPopup.oLocation = oDataGridView.PointToScreen(oLocation)
                oEventClassMaskPopup.ShowDialog()
                ' The popup's value is read before Dispose. The dialog result is not checked, so
                ' whatever value the popup holds is written back. BeginInvoke delays the write
                ' until this event has returned and the grid has finished showing its editing
                ' control.
                Dim EndEditParameters(1) As Object
                EndEditParameters(0) = oPoint
                EndEditParameters(1) = oEventClassMaskPopup.nEventClassMask
                oEventClassMaskPopup.Dispose()
                Dim oDelegate As New dDataGridEndEditInteger(AddressOf DataGridEndEditInteger)
                oDataGridView.BeginInvoke(oDelegate, EndEditParameters)
            ' The Flags popup works the same way as the mask popup, using nFlags.
            Case "Flags"
                Dim oRectangle As Rectangle = oDataGridView.GetCellDisplayRectangle(oPoint.X, oPoint.Y, True)
                Dim oFlagsPopup As New frmFlagsPopup
                oFlagsPopup.nFlags = CInt(Val(oDataGridView(oPoint.X, oPoint.Y).FormattedValue.ToString()))
                Dim oScreen As Screen = Screen.FromControl(Me)
                Dim oLocation As Point = New Point(oRectangle.X, oRectangle.Y)
                If oDataGridView.PointToScreen(oLocation).X + oFlagsPopup.Width + 20 > oScreen.WorkingArea.Right Then
                    oLocation.X = oLocation.X - ((oDataGridView.PointToScreen(oLocation).X + oFlagsPopup.Width) - oScreen.WorkingArea.Right + 20)
                End If
                oFlagsPopup.oLocation = oDataGridView.PointToScreen(oLocation)
                oFlagsPopup.ShowDialog()
                Dim EndEditParameters(1) As Object
                EndEditParameters(0) = oPoint
                EndEditParameters(1) = oFlagsPopup.nFlags
                oFlagsPopup.Dispose()
                Dim oDelegate As New dDataGridEndEditInteger(AddressOf DataGridEndEditInteger)
                oDataGridView.BeginInvoke(oDelegate, EndEditParameters)
            ' TimeOfDay passes the cell's displayed text straight through as a string, and writes
            ' it back with the string delegate.
            Case "TimeOfDay"
                Dim oRectangle As Rectangle = oDataGridView.GetCellDisplayRectangle(oPoint.X, oPoint.Y, True)
                Dim oTimeOfDayPopup As New frmTimeOfDayPopup
                oTimeOfDayPopup.sTime = oDataGridView(oPoint.X, oPoint.Y).FormattedValue.ToString()
                Dim oScreen As Screen = Screen.FromControl(Me)
                Dim oLocation As Point = New Point(oRectangle.X, oRectangle.Y)
                If oDataGridView.PointToScreen(oLocation).X + oTimeOfDayPopup.Width + 20 > oScreen.WorkingArea.Right Then
                    oLocation.X = oLocation.X - ((oDataGridView.PointToScreen(oLocation).X + oTimeOfDayPopup.Width) - oScreen.WorkingArea.Right + 20)
                End If
                oTimeOfDayPopup.oLocation = oDataGridView.PointToScreen(oLocation)
                oTimeOfDayPopup.ShowDialog()
                Dim EndEditParameters(1) As Object
                EndEditParameters(0) = oPoint
                EndEditParameters(1) = oTimeOfDayPopup.sTime
                oTimeOfDayPopup.Dispose()
                Dim oDelegate As New dDataGridEndEditString(AddressOf DataGridEndEditString)
                oDataGridView.BeginInvoke(oDelegate, EndEditParameters)
            ' Every other column keeps the grid's normal in-cell editing.
            Case Else
        End Select
    End Sub

End Class
