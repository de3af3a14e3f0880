' Lets a user view, add, change and delete the custom event records of the current server, which
' are held in the CustomEvents table. On load the form fills its lookup lists, builds the
' adapter's insert, update and delete commands, and reads every CustomEvents row for gnServerId
' into oDataSet. Picking an event in cboEvents copies that row into the editing controls, and Save
' copies the controls back into the row. Insert, Delete and Save each edit oDataSet first, then
' push the change to the database through the shared adapter and call AcceptChanges. The
' event-class column is read and written only when chkEventClass was enabled during load.
Imports FendaToCommon
Imports FendaToCustomControls

Public Class frmCustomEvents
    'Custom Events
    Dim oSqlDataAdapter As New SqlClient.SqlDataAdapter("Select * From CustomEvents Where ServerId=" & gnServerId & "", gsConnectionString)
    ''' <summary>
    ''' Holds the in-memory "CustomEvents" table that every handler reads and edits; rows are
    ''' matched to cboEvents items by their Id.
    ''' </summary>
    Dim oDataSet As New DataSet
    'SetVariables
    Dim oVarDataSet As DataSet = Nothing

    Private Sub SetExpression(ByVal bFlag As Boolean)
        lblExpression.Enabled = bFlag
        txtExpression.Enabled = bFlag
        btnExpression.Enabled = bFlag
    End Sub
    Private Sub SetTimeOfDay(ByVal bFlag As Boolean)
        lstTimes.Enabled = bFlag
        btnAddTime.Enabled = bFlag
        btnRemoveTime.Enabled = bFlag
    End Sub
    Private Sub SetInterval(ByVal bFlag As Boolean)
        lblEvery.Enabled = bFlag
        txtInterval.Enabled = bFlag
        cboInterval.Enabled = bFlag
    End Sub

    ''' <summary>
    ''' When its radio button is checked, each of the three CheckedChanged handlers enables its own
    ''' group of controls and disables the other two groups.
    ''' </summary>
    Private Sub rdoExpression_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoExpression.CheckedChanged
        SetExpression(rdoExpression.Checked)
        SetTimeOfDay(Not rdoExpression.Checked)
        SetInterval(Not rdoExpression.Checked)
    End Sub

    Private Sub rdoTimeOfDay_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoTimeOfDay.CheckedChanged
        SetExpression(Not rdoTimeOfDay.Checked)
        SetTimeOfDay(rdoTimeOfDay.Checked)
        SetInterval(Not rdoTimeOfDay.Checked)
    End Sub

    Private Sub rdoInterval_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoInterval.CheckedChanged
        SetExpression(Not rdoInterval.Checked)
        SetTimeOfDay(Not rdoInterval.Checked)
        SetInterval(rdoInterval.Checked)
    End Sub
    ''' <summary>
    ''' Must run after chkEventClass.Enabled has been set in the Load handler, because that flag
    ''' decides whether EventClassMask is part of the update and insert statements.
    ''' </summary>
    Private Sub LoadCustomEvents()
        Dim oSqlParameter As SqlClient.SqlParameter, sSQL As String

        If chkEventClass.Enabled Then
            sSQL = "Update CustomEvents Set RecordType=@RecordType,Name=@Name,Description=@Description,TriggerCategoryId=@TriggerCategoryId,Expression=@Expression,TimeOfDay=@TimeOfDay,IntervalCount=@IntervalCount,Interval=@Interval,Flags=@Flags,EventText=@EventText,EventClassMask=@EventClassMask Where Id=@Id"
        Else
            sSQL = "Update CustomEvents Set RecordType=@RecordType,Name=@Name,Description=@Description,TriggerCategoryId=@TriggerCategoryId,Expression=@Expression,TimeOfDay=@TimeOfDay,IntervalCount=@IntervalCount,Interval=@Interval,Flags=@Flags,EventText=@EventText Where Id=@Id"
        End If
        ' Each parameter is bound to the DataRow column of the same name, so the adapter copies
        ' that column's value from every changed row when Update runs.
        oSqlDataAdapter.UpdateCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@RecordType", SqlDbType.Int, 0, "RecordType")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Description", SqlDbType.VarChar, 0, "Description")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@TriggerCategoryId", SqlDbType.Int, 0, "TriggerCategoryId")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Expression", SqlDbType.VarChar, 0, "Expression")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@TimeOfDay", SqlDbType.VarChar, 0, "TimeOfDay")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@IntervalCount", SqlDbType.Int, 0, "IntervalCount")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Interval", SqlDbType.Int, 0, "Interval")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Flags", SqlDbType.Int, 0, "Flags")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@EventText", SqlDbType.VarChar, 0, "EventText")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        If chkEventClass.Enabled Then
            oSqlDataAdapter.UpdateCommand.Parameters.Add("@EventClassMask", SqlDbType.Int, 0, "EventClassMask")
        End If

        ' Rows removed with DataRow.Delete are sent through this command, keyed only by Id.
        sSQL = "Delete CustomEvents Where Id=@Id"
        oSqlDataAdapter.DeleteCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        If chkEventClass.Enabled Then
            sSQL = "Insert CustomEvents (ServerId,RecordType,Name,Description,TriggerCategoryId,Expression,TimeOfDay,IntervalCount,Interval,Flags,EventText,EventClassMask)"
            sSQL = sSQL & " Values (@ServerId,@RecordType,@Name,@Description,@TriggerCategoryId,@Expression,@TimeOfDay,@IntervalCount,@Interval,@Flags,@EventText,@EventClassMask)"
            ' The trailing select puts the new identity value into @Id; because @Id is an output
            ' parameter bound to the Id column, Update writes that value back into the new
            ' DataRow.
            sSQL = sSQL & "; Select @Id=SCOPE_IDENTITY();"
        Else
            sSQL = "Insert CustomEvents (ServerId,RecordType,Name,Description,TriggerCategoryId,Expression,TimeOfDay,IntervalCount,Interval,Flags,EventText)"
            sSQL = sSQL & " Values (@ServerId,@RecordType,@Name,@Description,@TriggerCategoryId,@Expression,@TimeOfDay,@IntervalCount,@Interval,@Flags,@EventText)"
            sSQL = sSQL & "; Select @Id=SCOPE_IDENTITY();"
        End If
        oSqlDataAdapter.InsertCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@RecordType", SqlDbType.Int, 0, "RecordType")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Description", SqlDbType.VarChar, 0, "Description")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@TriggerCategoryId", SqlDbType.Int, 0, "TriggerCategoryId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Expression", SqlDbType.VarChar, 0, "Expression")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@TimeOfDay", SqlDbType.VarChar, 0, "TimeOfDay")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@IntervalCount", SqlDbType.Int, 0, "IntervalCount")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Interval", SqlDbType.Int, 0, "Interval")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Flags", SqlDbType.Int, 0, "Flags")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@EventText", SqlDbType.VarChar, 0, "EventText")
        If chkEventClass.Enabled Then
            oSqlDataAdapter.InsertCommand.Parameters.Add("@EventClassMask", SqlDbType.Int, 0, "EventClassMask")
        End If
        oSqlParameter = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oSqlParameter.Direction = ParameterDirection.Output

        ' Fills the table only after the commands exist, so any later Update call has a command
        ' ready for every row state.
        oSqlDataAdapter.Fill(oDataSet, "CustomEvents")
    End Sub
    Private Sub LoadTriggerCategories()
        Dim oReader As SqlClient.SqlDataReader

        ' Each category becomes a combo item that shows Name and carries Id, which
        ' SetSelectedIndex later compares with the row's TriggerCategoryId.
        oReader = ADOSupport.ExecuteSQLWithReturn("Select * From EventCategories Where ServerId=" & gnServerId, gsConnectionString, 30)
        While oReader.Read
            cboTriggerCategory.Items.Add(New ListItemWithId(CStr(oReader("Name")), CInt(oReader("Id"))))
        End While
        oReader.Close()
    End Sub
    ''' <summary>
    ''' The ItemData values 1, 2 and 3 are the values stored in the Interval column, so a row whose
    ''' Interval is 2 selects "Minutes".
    ''' </summary>
    Private Sub LoadIntervals()
        cboInterval.Items.Add(New ListItemWithId("Seconds", 1))
        cboInterval.Items.Add(New ListItemWithId("Minutes", 2))
        cboInterval.Items.Add(New ListItemWithId("Hours", 3))
    End Sub
    ''' <summary>
    ''' Each class becomes a checkbox item whose Id is later used as a bit position in
    ''' EventClassMask.
    ''' </summary>
    Private Sub FillEventClassCheckbox()
        Dim oReader As SqlClient.SqlDataReader = Nothing

        ' Any error is ignored, so a failed query leaves the list empty or partly filled; the
        ' reader is closed in Finally whether or not an error occurred.
        Try
            oReader = ADOSupport.ExecuteSQLWithReturn("Select * From EventClasses Where ServerId=" & gnServerId, gsConnectionString, 30)
            While oReader.Read
                chkEventClass.Items.Add(New CommonGlobal.ValueIdComboBoxItem(ADOSupport.GetCleanIDValue(oReader("BitNumber")), ADOSupport.GetCleanValue(oReader("Name"))))
            End While
        Catch Ex As Exception
            ' Swallow any errors
        Finally
            If oReader IsNot Nothing AndAlso Not oReader.IsClosed Then
                oReader.Close()
            End If
        End Try
    End Sub

    Private Sub frmCustomEvents_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Checking the expression mode here raises its handler, so only the expression controls
        ' are enabled before any event is chosen.
        rdoExpression.Checked = True
        If EventClassesAvailable() Then
            chkEventClass.Enabled = True
            lblEventClass.Enabled = True
            FillEventClassCheckbox()
        End If

        LoadTriggerCategories()
        LoadIntervals()
        LoadCustomEvents()
        ' Lists every loaded event by Name with its Id, so later handlers can locate the matching
        ' DataRow from the selected item.
        For Each oRow As DataRow In oDataSet.Tables("CustomEvents").Rows
            cboEvents.Items.Add(New ListItemWithId(CStr(oRow.Item("Name")), CInt(oRow.Item("Id"))))
        Next
    End Sub

    ''' <summary>
    ''' Selects the first item whose ItemData equals nId; when nothing matches, for example nId of
    ''' -1 for a null column, the first item is selected instead, and an empty list is left
    ''' unchanged.
    ''' </summary>
    Public Sub SetSelectedIndex(ByVal cboControl As ComboBox, ByVal nId As Integer)
        Dim nIndex As Integer

        For nIndex = 0 To cboControl.Items.Count - 1
            If nId = CType(cboControl.Items.Item(nIndex), FendaToCommon.ListItemWithId).ItemData Then
                cboControl.SelectedIndex = nIndex
                Exit Sub
            End If
        Next nIndex
        If cboControl.Items.Count > 0 Then cboControl.SelectedIndex = 0
    End Sub

    Private Sub cboEvents_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboEvents.SelectedIndexChanged
        Dim oItem As ListItemWithId, sWhere As String, oRows() As DataRow, oTimes As Object, sTime As String, dTime As Date,
            nEventClassMask As Integer

        ' Finds the DataRow for the chosen event by its Id and copies every column into the form;
        ' nothing changes if no row matches.
        If cboEvents.SelectedItem Is Nothing Then Exit Sub
        oItem = CType(cboEvents.SelectedItem, FendaToCommon.ListItemWithId)
        sWhere = "[id]=" & oItem.ItemData & ""
        oRows = oDataSet.Tables("CustomEvents").Select(sWhere)
        If oRows.Length > 0 Then
            txtName.Text = ADOSupport.GetCleanValue(oRows(0).Item("Name"))
            txtDescription.Text = ADOSupport.GetCleanValue(oRows(0).Item("Description"))
            txtEventText.Text = ADOSupport.GetCleanValue(oRows(0).Item("EventText"))
            ' RecordType 1, 2 and 3 select the expression, time of day and interval modes; any
            ' other value leaves the current mode checked.
            Select Case ADOSupport.GetCleanIntegerValue(oRows(0).Item("RecordType"))
                Case 1
                    rdoExpression.Checked = True
                Case 2
                    rdoTimeOfDay.Checked = True
                Case 3
                    rdoInterval.Checked = True
            End Select
            If IsDBNull(oRows(0).Item("Flags")) Then
                chkDisplay.Checked = False
                chkSQLEvent.Checked = False
            Else
                ' Tests one bit of Flags per checkbox, e.g. a bit number of 3 tests the value 8,
                ' so Flags 10 (binary 1010) turns that checkbox on.
                chkDisplay.Checked = (oRows(0).Item("Flags") And 2 ^ nVisibleBitNumber) > 0
                chkSQLEvent.Checked = (oRows(0).Item("Flags") And 2 ^ nSQLEventBitNumber) > 0
            End If
            ' A null category is passed as -1, which normally matches no item, so the first
            ' category is shown.
            SetSelectedIndex(cboTriggerCategory, CType(IIf(IsDBNull(oRows(0).Item("TriggerCategoryId")), -1, oRows(0).Item("TriggerCategoryId")), Integer))
            txtExpression.Text = ADOSupport.GetCleanValue(oRows(0).Item("Expression"))
            lstTimes.Items.Clear()
            ' TimeOfDay is a comma-joined list such as "08:00:00,17:30:00"; empty entries and
            ' entries that are not dates are skipped, and the rest are shown in 24-hour HH:mm:ss
            ' form.
            oTimes = Split((ADOSupport.GetCleanValue(oRows(0).Item("TimeOfDay"))), ",")
            For Each sTime In oTimes
                If sTime <> "" Then
                    If IsDate(sTime) Then
                        dTime = CType(sTime, Date)
                        lstTimes.Items.Add(dTime.ToString("HH:mm:ss"))
                    End If
                End If
            Next
            txtInterval.Text = CStr(ADOSupport.GetCleanIntegerValue(oRows(0).Item("IntervalCount")))
            SetSelectedIndex(cboInterval, CType(IIf(IsDBNull(oRows(0).Item("Interval")), -1, oRows(0).Item("Interval")), Integer))
            ' Each class item is checked when its bit is set in EventClassMask, e.g. a mask of 5
            ' checks the items with Id 0 and Id 2.
            If chkEventClass.Enabled Then
                nEventClassMask = ADOSupport.GetCleanIntegerValue(oRows(0).Item("EventClassMask"))
                For nIndex As Integer = 0 To chkEventClass.Items.Count - 1
                    Dim oValueIdItem As CommonGlobal.ValueIdComboBoxItem = CType(chkEventClass.Items(nIndex), CommonGlobal.ValueIdComboBoxItem)

                    If (nEventClassMask And 2 ^ oValueIdItem.Id) > 0 Then
                        chkEventClass.SetItemChecked(nIndex, True)
                    Else
                        chkEventClass.SetItemChecked(nIndex, False)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' A new row is given only a default name, the server and expression mode; it is saved at once
    ''' so the database assigns its Id before the combo item is created.
    ''' </summary>
    Private Sub btnInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInsert.Click
        Dim oRow As DataRow, nIndex As Integer

        oRow = oDataSet.Tables("CustomEvents").NewRow
        oRow("Name") = "New Event"
        oRow("ServerId") = gnServerId
        oRow("RecordType") = 1
        oDataSet.Tables("CustomEvents").Rows.Add(oRow)
        ' Update runs the insert command, which writes the new identity back into oRow("Id"); the
        ' combo item below reads that Id, so this call must come first.
        oSqlDataAdapter.Update(oDataSet, "CustomEvents")
        oDataSet.AcceptChanges()
        'Move the active pointer to the end of the list and display the new item.
        nIndex = cboEvents.Items.Add(New ListItemWithId(CStr(oRow.Item("Name")), CInt(oRow.Item("Id"))))
        cboEvents.SelectedIndex = nIndex

    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim oItem As ListItemWithId, sWhere As String, oRows() As DataRow

        If cboEvents.SelectedItem Is Nothing Then Exit Sub
        oItem = CType(cboEvents.SelectedItem, FendaToCommon.ListItemWithId)
        sWhere = "[id]=" & oItem.ItemData & ""
        oRows = oDataSet.Tables("CustomEvents").Select(sWhere)
        If oRows.Length > 0 Then
            If MsgBox("Are you sure?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' The combo item is removed before the row, then Update runs the delete command
                ' for the row marked deleted.
                cboEvents.Items.RemoveAt(cboEvents.SelectedIndex)
                oRows(0).Delete()
                oSqlDataAdapter.Update(oDataSet, "CustomEvents")
                oDataSet.AcceptChanges()
                ' After the deletion the first remaining event is selected; with none left, the
                ' text boxes, mode and flag checkboxes are reset instead.
                If cboEvents.Items.Count > 0 Then
                    cboEvents.SelectedIndex = 0
                Else
                    txtName.Text = ""
                    txtDescription.Text = ""
                    txtEventText.Text = ""
                    rdoExpression.Checked = True
                    chkDisplay.Checked = False
                    chkSQLEvent.Checked = False
                End If

            End If
        End If

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim oItem As ListItemWithId, sWhere As String, oRows() As DataRow, nIndex As Integer, oCurTrigger As ListItemWithId, sTimes As String, sTime As String,
            oCurInterval As ListItemWithId, nEventClassMask As Integer

        ' Only the input needed by the checked mode is checked; the other modes' fields are saved
        ' as they stand.
        If rdoExpression.Checked And txtExpression.Text = "" Then
            MsgBox("For tag based event, you must supply and Expression.")
            Exit Sub
        End If
        If rdoTimeOfDay.Checked And lstTimes.Items.Count = 0 Then
            MsgBox("For a time of day based event, you must supply at least 1 time.")
            Exit Sub
        End If
        If rdoInterval.Checked And ((Not IsNumeric(txtInterval.Text)) Or txtInterval.Text = "") Then
            MsgBox("For an interval based event, you must supply a numeric interval count.")
            Exit Sub
        End If
        ' A blank or non-numeric interval count is stored as 0 so the IntervalCount column
        ' receives a number.
        If Not IsNumeric(txtInterval.Text) Then txtInterval.Text = CStr(0)
        If cboEvents.SelectedItem Is Nothing Then Exit Sub
        oItem = CType(cboEvents.SelectedItem, FendaToCommon.ListItemWithId)
        sWhere = "[id]=" & oItem.ItemData & ""
        oRows = oDataSet.Tables("CustomEvents").Select(sWhere)
        If oRows.Length > 0 Then
            oRows(0).Item("Name") = txtName.Text
            oRows(0).Item("Description") = txtDescription.Text
            oRows(0).Item("EventText") = txtEventText.Text
            If rdoExpression.Checked Then
                oRows(0).Item("RecordType") = 1
            End If
            If rdoTimeOfDay.Checked Then
                oRows(0).Item("RecordType") = 2
            End If
            If rdoInterval.Checked Then
                oRows(0).Item("RecordType") = 3
            End If
            oCurTrigger = CType(cboTriggerCategory.SelectedItem, FendaToCommon.ListItemWithId)
            oRows(0).Item("TriggerCategoryId") = oCurTrigger.ItemData
            oRows(0).Item("Expression") = txtExpression.Text
            sTimes = ""
            ' Joins the listed times with commas, e.g. two entries give "08:00:00,17:30:00", the
            ' format the selection handler splits apart.
            For Each sTime In lstTimes.Items
                If sTimes <> "" Then sTimes = sTimes & ","
                sTimes = sTimes & sTime
            Next
            oRows(0).Item("TimeOfDay") = sTimes
            oRows(0).Item("IntervalCount") = txtInterval.Text
            oCurInterval = CType(cboInterval.SelectedItem, FendaToCommon.ListItemWithId)
            oRows(0).Item("Interval") = oCurInterval.ItemData
            ' A null Flags is rebuilt from 0 by adding the power of two for each checked box;
            ' otherwise the stored value is passed through CommonGlobal.SetBit or ClearBit for
            ' each of the two bit numbers, according to its checkbox.
            If IsDBNull(oRows(0).Item("Flags")) Then
                oRows(0).Item("Flags") = 0
                If chkDisplay.Checked Then oRows(0).Item("Flags") += 2 ^ nVisibleBitNumber
                If chkSQLEvent.Checked Then oRows(0).Item("Flags") += 2 ^ nSQLEventBitNumber
            Else
                If chkDisplay.Checked Then
                    oRows(0).Item("Flags") = CommonGlobal.SetBit(CInt(oRows(0).Item("Flags")), nVisibleBitNumber)
                Else
                    oRows(0).Item("Flags") = CommonGlobal.ClearBit(CInt(oRows(0).Item("Flags")), nVisibleBitNumber)
                End If
                If chkSQLEvent.Checked Then
                    oRows(0).Item("Flags") = CommonGlobal.SetBit(CInt(oRows(0).Item("Flags")), nSQLEventBitNumber)
                Else
                    oRows(0).Item("Flags") = CommonGlobal.ClearBit(CInt(oRows(0).Item("Flags")), nSQLEventBitNumber)
                End If
            End If
            ' The mask is the sum of 2 raised to each checked item's Id, e.g. checked Ids 1 and 3
            ' give 2 + 8 = 10.
            If chkEventClass.Enabled Then
                nEventClassMask = 0
                For Each oCheckedItem As CommonGlobal.ValueIdComboBoxItem In chkEventClass.CheckedItems
                    nEventClassMask += 2 ^ oCheckedItem.Id
                Next
                oRows(0).Item("EventClassMask") = nEventClassMask
            End If
        End If
        ' The item is removed and put back at the same index so the combo box shows the changed
        ' name; resetting SelectedIndex reloads the form from the edited row.
        oItem.Name = txtName.Text
        nIndex = cboEvents.SelectedIndex
        cboEvents.Items.Remove(oItem)
        cboEvents.Items.Insert(nIndex, oItem)
        cboEvents.SelectedIndex = nIndex
        ' Update sends the edited row through the update command built in LoadCustomEvents, and
        ' AcceptChanges marks it unchanged afterwards.
        oSqlDataAdapter.Update(oDataSet, "CustomEvents")
        oDataSet.AcceptChanges()
    End Sub

    Private Sub btnRemoveTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveTime.Click
        If lstTimes.SelectedIndex = -1 Then Exit Sub
        lstTimes.Items.RemoveAt(lstTimes.SelectedIndex)
    End Sub

    Private Sub btnAddTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddTime.Click
        Dim oForm As frmDateTime

        oForm = New frmDateTime
        If oForm.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Only the time part of the picked value is kept, in the same HH:mm:ss form used when
            ' the list is loaded and saved.
            lstTimes.Items.Add(oForm.DateTimePicker1.Value.ToString("HH:mm:ss"))
        End If
        oForm.Dispose()
    End Sub

    Private Sub btnExpression_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpression.Click
        Dim oFrmExpression As frmAddTagv2

        If oVarDataSet Is Nothing Then
            ' Only variables of Type 1 or with a TrendId are offered to the dialog, for the
            ' current server, ordered by Type descending, then SortOrder and Name.
            oVarDataSet = GetDataSet("Select * From Variables Where ((Type = 1) Or (TrendId Is Not Null)) And ServerId=" & gnServerId & " Order By Type Desc, SortOrder, Name", "Variables", gsConnectionString)
        End If
        ' The dialog starts from the current expression text, with its column-name controls hidden
        ' and its operator list shown; its text is copied back only when it closes with OK.
        oFrmExpression = New frmAddTagv2
        oFrmExpression.oDataSet = oVarDataSet
        oFrmExpression.txtExpression.Text = txtExpression.Text
        oFrmExpression.txtColumnName.Visible = False
        oFrmExpression.lblColumnName.Visible = False
        oFrmExpression.lblExpression.Text = "Expression"
        oFrmExpression.lblOperators.Visible = True
        oFrmExpression.lstOperators.Visible = True
        If oFrmExpression.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtExpression.Text = oFrmExpression.txtExpression.Text
        End If
    End Sub
End Class
