Imports UHMIEditor.UHMIEditorGlobal

''' <summary>
''' The screens of the Objects menu against the SQL Server stand-in, each on a database made from
''' the editor's schema: rows added, changed and removed through the screen, read back.
''' </summary>
<Collection("SQL")>
Public Class ObjectsMenuTests
    ''' <summary>
    ''' The collection fixture that xUnit passes through the constructor; each test hands it to
    ''' StartOnNewDatabase to get a new database and its connection string.
    ''' </summary>
    Private ReadOnly oSql As SqlStandIn

    Public Sub New(ByVal oSqlStandIn As SqlStandIn)
        oSql = oSqlStandIn
    End Sub

    ''' <summary>
    ''' Adds a row to the screen's grid as a user does (nRow -1, Ui.AddGridRow) or changes row nRow,
    ''' then leaves the row, which its RowValidated handler saves.
    ''' </summary>
    Private Shared Sub EditRow(ByVal frm As Form, ByVal nRow As Integer, ByVal ParamArray oCells() As Object)
        ' Ui.Field reads the screen's private fields by name, so EditRow and DeleteRow work on any
        ' grid screen whose binding source and grid are named _oBindingSource and _oDataGridView.
        Dim oBindingSource As BindingSource = Ui.Field(frm, "_oBindingSource")
        Dim dgv As DataGridView = Ui.Field(frm, "_oDataGridView")
        ' nRow -1 means a new row; Ui.AddGridRow then takes oCells as they are, and the steps
        ' below are not run.
        If nRow = -1 Then
            ' The handler names are looked up for each screen because each screen's handlers carry
            ' their own prefix.
            Ui.AddGridRow(frm, dgv, oBindingSource, Handler(frm, "DefaultValuesNeeded"), Handler(frm, "RowValidated"), oCells)
            Exit Sub
        End If
        ' The row is taken from the DataView's table by index, so nRow counts rows in table order;
        ' in GridJob, 0 is the row just added to the new database.
        Dim oRow As DataRow = CType(oBindingSource.List, DataView).Table.Rows(nRow)
        ' oCells holds column names and values in turn: {"Name", "Slow"} sets the Name cell to
        ' "Slow". An odd count would read past the end of the array.
        For nCell As Integer = 0 To oCells.Length - 1 Step 2
            oRow(CStr(oCells(nCell))) = oCells(nCell + 1)
        Next
        ' Raising RowValidated for column 0 of row nRow makes the screen store the changed row,
        ' just as when the user leaves it.
        Ui.Raise(frm, Handler(frm, "RowValidated"), New DataGridViewCellEventArgs(0, nRow))
    End Sub

    ''' <summary>Deletes a row of the screen's grid; the screen's UserDeletedRow handler saves it.</summary>
    Private Shared Sub DeleteRow(ByVal frm As Form, ByVal nRow As Integer)
        Dim oBindingSource As BindingSource = Ui.Field(frm, "_oBindingSource")
        Dim dgv As DataGridView = Ui.Field(frm, "_oDataGridView")
        ' The grid row is captured before RemoveAt takes it out of the list, so the UserDeletedRow
        ' handler still gets the row the user deleted.
        Dim oRow As DataGridViewRow = dgv.Rows(nRow)
        oBindingSource.RemoveAt(nRow)
        Ui.Raise(frm, Handler(frm, "UserDeletedRow"), New DataGridViewRowEventArgs(oRow))
    End Sub

    ''' <summary>The name of the screen's handler of a grid event.</summary>
    Private Shared Function Handler(ByVal frm As Form, ByVal sEvent As String) As String
        ' Takes the first non-public instance method whose name ends in "_" followed by the event.
        ' For "RowValidated" this matches a method such as dgv_RowValidated. First throws if the
        ' screen has no such method.
        Return frm.GetType().GetMethods(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).First(Function(m) m.Name.EndsWith("_" & sEvent)).Name
    End Function

    ''' <summary>Opens a grid screen from the Objects menu, adds a row, changes it, loads it again and deletes it.</summary>
    Private Sub GridJob(ByVal oUi As Ui, ByVal sConnection As String, ByVal sMenu As String, ByVal sTable As String, ByVal sColumn As String, ByVal oFirst As Object, ByVal oSecond As Object, ByVal ParamArray oCells() As Object)
        ' The menu caption is also the title that Screen looks for.
        oUi.Click("Objects", sMenu)
        Dim frm As Form = oUi.Screen(Of Form)(sMenu)
        ' The key column and its first value go first among the pairs, followed by the other cells
        ' the screen needs.
        EditRow(frm, -1, {sColumn, oFirst}.Concat(oCells).ToArray())
        ' Ui.Sql returns the query's single value. The check shows that the row was stored under
        ' this server's id.
        Assert.Equal(oFirst, Ui.Sql(sConnection, "Select " & sColumn & " From " & sTable & " Where ServerId = " & gnServerId))
        ' Row 0 is the only row, because the database is new.
        EditRow(frm, 0, sColumn, oSecond)
        ' A second copy of the screen loads what the first stored (closing a tab upsets Mono's tab painting).
        Using frmAgain As Form = Activator.CreateInstance(frm.GetType())
            ' Show runs the form's load, and DoEvents lets queued messages run so the grid is
            ' filled before it is read.
            frmAgain.Show()
            Application.DoEvents()
            Dim dgv As DataGridView = Ui.Field(frmAgain, "_oDataGridView")
            Assert.Equal(oSecond, dgv.Rows(0).Cells(sColumn).Value)
            ' The count is over the whole table, so 0 proves the delete only because this job's
            ' row was the only one.
            DeleteRow(frmAgain, 0)
            Assert.Equal(0, CInt(Ui.Sql(sConnection, "Select Count(*) From " & sTable)))
        End Using
    End Sub

    ''' <summary>
    ''' All six jobs share one database; each job leaves its table empty, so the next job's checks
    ''' on row 0 and on the count are not disturbed.
    ''' </summary>
    <Fact>
    Public Sub GridScreensAddChangeDelete()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            GridJob(oUi, sConnection, "Trends", "Trends", "Name", "Fast", "Slow", "RawHours", 48D)
            GridJob(oUi, sConnection, "Event Categories", "EventCategories", "Name", "Alarm", "Warning", "ForeColor", "Red", "SortOrder", 1.0)
            GridJob(oUi, sConnection, "Event Classes", "EventClasses", "Name", "Process", "Drive", "BitNumber", 3)
            GridJob(oUi, sConnection, "Data Type Tag Abbreviations", "DataTypeTagAbbreviations", "Long", "Speed", "Velocity", "Short", "Spd")
            GridJob(oUi, sConnection, "Connection Strings", "ConnectionStrings", "Name", "Plant", "Mill", "Value", "Data Source=x")
            ' Action rows name a custom event and a connection string. 'Plant' is inserted again
            ' because the Connection Strings job above deleted its own row.
            Ui.Sql(sConnection, "Insert CustomEvents (ServerId, Name) Values (" & gnServerId & ", 'Shift End')")
            Ui.Sql(sConnection, "Insert ConnectionStrings (ServerId, Name) Values (" & gnServerId & ", 'Plant')")
            GridJob(oUi, sConnection, "Custom Event Actions", "CustomEventActions", "Statement", "Update A Set B = 1", "Update A Set B = 2", "CustomEventName", "Shift End", "ConnectionStringName", "Plant")
        End Using
    End Sub

    <Fact>
    Public Sub CustomEventActionsOfferTheServersEventsAndConnections()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            Ui.Sql(sConnection, "Insert CustomEvents (ServerId, Name) Values (" & gnServerId & ", 'Shift End')")
            ' Inserting an event under gnServerId + 1 lets the assertion below show that the combo
            ' offers only the current server's events.
            Ui.Sql(sConnection, "Insert CustomEvents (ServerId, Name) Values (" & gnServerId + 1 & ", 'Elsewhere')")
            Ui.Sql(sConnection, "Insert ConnectionStrings (ServerId, Name) Values (" & gnServerId & ", 'Plant')")
            oUi.Click("Objects", "Custom Event Actions")
            Dim frm = oUi.Screen(Of UHMIEditor.frmCustomEventActions)("Custom Event Actions")
            Dim dgv As DataGridView = frm.oDataGridView
            ' Each combo column's DataSource is read as a List(Of String) of names and compared in
            ' full.
            Assert.Equal({"Shift End"}, CType(CType(dgv.Columns("CustomEventName"), DataGridViewComboBoxColumn).DataSource, List(Of String)))
            Assert.Equal({"Plant"}, CType(CType(dgv.Columns("ConnectionStringName"), DataGridViewComboBoxColumn).DataSource, List(Of String)))
        End Using
    End Sub

    ''' <summary>Right-clicks a node of the Variables tree and picks a command of its popup menu.</summary>
    Private Shared Sub TreeCommand(ByVal frm As UHMIEditor.frmVariablesNew, ByVal oNode As TreeNode, ByVal sCommand As String)
        ' Right-clicking builds the popup for that node. The popup is then read from the private
        ' field and its command is clicked by caption. Single needs exactly one command with that
        ' caption.
        Ui.Raise(frm, "oTreeView_NodeMouseClick", New TreeNodeMouseClickEventArgs(oNode, MouseButtons.Right, 1, 0, 0))
        Dim oPopup As Crownwood.DotNetMagic.Menus.PopupMenu = Ui.Field(frm, "m_oPopupMenu")
        oPopup.MenuCommands.Cast(Of Crownwood.DotNetMagic.Menus.MenuCommand)().Single(Function(c) c.Text = sCommand).PerformClick()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub VariablesTreeAddsGroupsAndTagsEditsAndDeletes()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            Ui.Sql(sConnection, "Insert EventCategories (ServerId, Name) Values (" & gnServerId & ", 'Alarm')")
            Ui.Sql(sConnection, "Insert Trends (ServerId, Name) Values (" & gnServerId & ", 'Fast')")
            Ui.Sql(sConnection, "Insert Messages (ServerId, RecordType, Name, InputSize, OutputSize) Values (" & gnServerId & ", 3, 'Talker', 500, 0)")
            oUi.Click("Objects", "Variables")
            Dim frm = oUi.Screen(Of UHMIEditor.frmVariablesNew)("Variables")
            ' Nodes(0) is the root, and new top-level groups are added under it.
            Dim oRoot As TreeNode = frm.tvUHMITags.Nodes(0)
            TreeCommand(frm, oRoot, "Add Variable Group")
            Dim oGroup As TreeNode = oRoot.Nodes(0)
            ' Raising AfterLabelEdit stores the name. The node's Text is set by hand because only
            ' the handler runs here, so the tree does not apply the label itself.
            Ui.Raise(frm, "oTreeView_AfterLabelEdit", New NodeLabelEditEventArgs(oGroup, "Pumps"))
            oGroup.Text = "Pumps"
            ' In these queries, Type 1 marks a group and Type 0 a tag, and Parent holds the
            ' group's Id, or 0 at the top level.
            Dim nGroupId As Integer = Ui.Sql(sConnection, "Select Id From Variables Where Name = 'Pumps' And Type = 1 And Parent = 0 And ServerId = " & gnServerId)

            TreeCommand(frm, oGroup, "Add Variable")
            Dim oTag As TreeNode = oGroup.Nodes(0)
            ' The new tag is stored as soon as it is added, with DataTypeId 1, before any field is
            ' edited.
            Assert.Equal(1, CInt(Ui.Sql(sConnection, "Select DataTypeId From Variables Where Type = 0 And Parent = " & nGroupId)))
            frm.tvUHMITags.SelectedNode = oTag
            frm.txtVariableName.Text = "Speed"
            frm.txtUnits.Text = "rpm"
            frm.txtScaleFactor.Text = "0.5"
            ' Each of the three tables holds one row, and the combos select it at index 1. The
            ' assertions below compare the stored ids with those rows.
            frm.cboEventCategory.SelectedIndex = 1
            frm.cboTrend.SelectedIndex = 1
            frm.cboMessage.SelectedIndex = 1
            frm.cboDataType.SelectedIndex = 5
            ' Swap bytes sets bit nSwapBytesBitNumber in Flags and display sets bit
            ' nVisibleBitNumber in EventFlags. Since nothing else is set, each column equals one
            ' power of two.
            frm.chkSwapBytes.Checked = True
            frm.chkDisplay.Checked = True
            frm.btnSave.PerformClick()
            ' || joins the columns, so one query checks three values.
            Assert.Equal("Speed|rpm|0.5", Ui.Sql(sConnection, "Select Name || '|' || Units || '|' || ScaleFactor From Variables Where Type = 0 And Parent = " & nGroupId))
            Assert.Equal(CInt(2 ^ nSwapBytesBitNumber) & "|" & CInt(2 ^ nVisibleBitNumber), Ui.Sql(sConnection, "Select Flags || '|' || EventFlags From Variables Where Name = 'Speed'"))
            Assert.Equal(Ui.Sql(sConnection, "Select (Select Id From EventCategories) || '|' || (Select Id From Trends) || '|' || (Select Id From Messages) || '|5'"),
                         Ui.Sql(sConnection, "Select EventCategoryId || '|' || TrendId || '|' || MessageId || '|' || DataTypeId From Variables Where Name = 'Speed'"))

            ' The search for "spe" finds "Speed", and the result shows it under root, then group.
            ' btnClear then brings back the full tree for the steps below.
            frm.txtSearch.Text = "spe"
            Ui.Raise(frm, "btnSearch_Click")
            Assert.Equal("Speed", frm.tvUHMITags.Nodes(0).Nodes(0).Nodes(0).Text)
            Ui.Raise(frm, "btnClear_Click")

            ' A second group, named "NewGroup", is added after Pumps. Move Up on it swaps the two
            ' both in SortOrder and in the tree.
            TreeCommand(frm, frm.tvUHMITags.Nodes(0), "Add Variable Group")
            TreeCommand(frm, frm.tvUHMITags.Nodes(0).Nodes(1), "Move Up")
            Assert.Equal("NewGroup|Pumps", Ui.Sql(sConnection, "Select Group_Concat(Name, '|') From (Select Name From Variables Where Type = 1 Order By SortOrder)"))
            Assert.Equal("Pumps", frm.tvUHMITags.Nodes(0).Nodes(1).Text)
            ' The first Delete removes the empty NewGroup. The second targets Pumps, which still
            ' holds Speed; the screen warns that it "has children", and the count of 0 shows the
            ' group and its tag were both removed.
            TreeCommand(frm, frm.tvUHMITags.Nodes(0).Nodes(0), "Delete")
            TreeCommand(frm, frm.tvUHMITags.Nodes(0).Nodes(0), "Delete")
            Assert.Contains("has children", oUi.oMessages.Last())
            Assert.Equal(0, CInt(Ui.Sql(sConnection, "Select Count(*) From Variables")))
        End Using
    End Sub

    <Fact>
    Public Sub EventTrendConfigAddsAndRemovesExpressions()
        Using oUi As New Ui
            ' The Event Trend Config screen is reached only with this machine registry value set
            ' to 1. The Finally sets it back to 0 even when an assertion fails.
            Ui.SetMachineRegistryValue("IncludeEventTrend", 1)
            Try
                Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
                ' Motor Trip has an event category and Speed has a trend; these rows fill the
                ' event tree and the trend tree that the test selects from.
                Ui.Sql(sConnection, "Insert Variables (ServerId, Type, Parent, Name, EventCategoryId) Values (" & gnServerId & ", 0, 0, 'Motor Trip', 1)")
                Ui.Sql(sConnection, "Insert Variables (ServerId, Type, Parent, Name, TrendId) Values (" & gnServerId & ", 0, 0, 'Speed', 1)")
                oUi.Click("Objects", "Event Trend Config")
                Dim frm = oUi.Screen(Of UHMIEditor.frmEventTrendConfig)("EventTrendConfig")
                ' The root, selected on load, is no event: nothing is stored for it.
                frm.txtExpression.Text = "Speed*3"
                frm.btnAdd.PerformClick()
                ' Ui.Sql's value is compared as returned, with no CInt as in the other counts.
                Assert.Equal(0, Ui.Sql(sConnection, "Select Count(*) From EventTrendConfig"))
                frm.tvUHMITags.SelectedNode = frm.tvUHMITags.Nodes(0).Nodes(0)
                frm.txtExpression.Text = "Max(Speed,2)"
                frm.btnAdd.PerformClick()
                ' Expressions are stored joined by commas in TrendExpressions (see "Speed*2,Speed"
                ' below), so a comma inside one expression is refused and nothing is stored.
                Assert.Equal("An expression can't hold a comma.", oUi.oMessages.Last())
                frm.txtExpression.Text = "Speed*2"
                frm.btnAdd.PerformClick()
                frm.tvTrendTags.SelectedNode = frm.tvTrendTags.Nodes(0).Nodes(0)
                ' btnAdd2 adds the selected trend tag's name, Speed, as a second expression of
                ' Motor Trip.
                frm.btnAdd2.PerformClick()
                Assert.Equal("Speed*2,Speed", Ui.Sql(sConnection, "Select TrendExpressions From EventTrendConfig Where EventName = 'Motor Trip' And ServerId = " & gnServerId))
                frm.lstExpressions.SelectedIndex = 0
                ' Removing index 0 drops Speed*2, and the stored list is rewritten to "Speed".
                frm.btnRemove.PerformClick()
                Assert.Equal("Speed", Ui.Sql(sConnection, "Select TrendExpressions From EventTrendConfig"))
                Assert.Equal({"Speed"}, frm.lstExpressions.Items.Cast(Of String)().ToArray())
            Finally
                Ui.SetMachineRegistryValue("IncludeEventTrend", 0)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MessagesPackTheInfoBlobByInterfacesXmlAndReadItBack()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            oUi.Click("Objects", "Messages")
            Dim frm = oUi.Screen(Of UHMIEditor.frmMessages)("Messages")
            ' The combo offers nine message types. After index 2 is chosen, the test works with
            ' oInterfaces(3), whose DataTable is named "3" and whose rows are stored with
            ' RecordType 3.
            Assert.Equal(9, frm.cboMessageType.Items.Count)
            frm.cboMessageType.SelectedIndex = 2
            ' oInterface is typed Object, so dgvGrid and oDataSet are resolved late, at run time.
            Dim oInterface As Object = CType(Ui.Field(frm, "oInterfaces"), Object)(3)
            Dim dgv As DataGridView = oInterface.dgvGrid
            Dim oTable As DataTable = CType(oInterface.oDataSet, DataSet).Tables("3")
            ' Unlike Handler above, oHandler finds a private method by its exact name.
            Dim oHandler = Function(sName As String) frm.GetType().GetMethod(sName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

            ' The new row: the grid's defaults (a scratch row stands for Mono's new row), then the user's cells.
            Dim dgvNew As New DataGridView
            dgvNew.Columns.AddRange(dgv.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) CType(c.Clone(), DataGridViewColumn)).ToArray())
            Dim oNewRow As DataGridViewRow = dgvNew.Rows(dgvNew.Rows.Add())
            ' DefaultValuesNeeded fills the scratch row's cells. Copying the cells that are not
            ' Nothing, by DataPropertyName, into a new DataRow gives the defaults the user would
            ' see, such as File Number 7.0.
            oHandler("dgvGeneric_DefaultValuesNeeded").Invoke(frm, {dgv, New DataGridViewRowEventArgs(oNewRow)})
            Dim oRow As DataRow = oTable.NewRow()
            For Each oColumn As DataGridViewColumn In dgvNew.Columns
                If oNewRow.Cells(oColumn.Index).Value IsNot Nothing Then oRow(oColumn.DataPropertyName) = oNewRow.Cells(oColumn.Index).Value
            Next
            dgvNew.Dispose()
            Assert.Equal(7.0, oRow("File Number"))
            oRow("Name") = "Talker"
            oRow("Node") = 5
            oRow("File Number") = 300
            oTable.Rows.Add(oRow)
            ' The grid row is found by the reference to the DataRow it is bound to, not by
            ' position.
            Dim nGridRow As Integer = dgv.Rows.Cast(Of DataGridViewRow)().First(Function(r) TypeOf r.DataBoundItem Is DataRowView AndAlso CType(r.DataBoundItem, DataRowView).Row Is oRow).Index
            ' RowValidated stores the row; the expected Info bytes are checked as a whole array.
            oHandler("dgvGeneric_RowValidated").Invoke(frm, {dgv, New DataGridViewCellEventArgs(0, nGridRow)})
            Assert.Equal(New Byte() {5, 44, 1}, Ui.Sql(sConnection, "Select Info From Messages Where Name = 'Talker' And RecordType = 3 And ServerId = " & gnServerId))

            Using frmAgain As New UHMIEditor.frmMessages
                frmAgain.Show()
                ' A new form reads the stored Info back into the Name, Node and File Number
                ' columns of its own table "3".
                Dim oTableAgain As DataTable = CType(CType(Ui.Field(frmAgain, "oInterfaces"), Object)(3).oDataSet, DataSet).Tables("3")
                Assert.Equal("Talker|5|300", oTableAgain.Rows(0)("Name") & "|" & oTableAgain.Rows(0)("Node") & "|" & oTableAgain.Rows(0)("File Number"))
            End Using

            ' Deleting a message that tags use asks twice and clears the tags' message.
            Ui.Sql(sConnection, "Insert Variables (ServerId, Type, Parent, Name, MessageId) Values (" & gnServerId & ", 0, 0, 'Speed', " & oRow("Id") & ")")
            Dim oDeleting As New DataGridViewRowCancelEventArgs(dgv.Rows(nGridRow))
            ' UserDeletingRow asks twice and resets the tags that use the message. Cancel stays
            ' False, so the delete goes on.
            oHandler("dgvGeneric_UserDeletingRow").Invoke(frm, {dgv, oDeleting})
            Assert.False(oDeleting.Cancel)
            Assert.Contains("Are you sure you want to delete message 'Talker'?", oUi.oMessages)
            Assert.Equal("1 tags reset.", oUi.oMessages.Last())
            Dim oDeletedRow As DataGridViewRow = dgv.Rows(nGridRow)
            ' oRow.Delete marks the DataRow deleted before the UserDeletedRow handler runs, in the
            ' order the grid itself uses.
            oRow.Delete()
            oHandler("dgvGeneric_UserDeletedRow").Invoke(frm, {dgv, New DataGridViewRowEventArgs(oDeletedRow)})
            ' One query checks both results: no messages are left, and one tag has a MessageId of
            ' Null.
            Assert.Equal("0|1", Ui.Sql(sConnection, "Select (Select Count(*) From Messages) || '|' || (Select Count(*) From Variables Where MessageId Is Null)"))
        End Using
    End Sub

    <Fact>
    Public Sub CustomEventsInsertEditWithTheirDialogsAndDelete()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            Ui.Sql(sConnection, "Insert EventCategories (ServerId, Name) Values (" & gnServerId & ", 'Alarm')")
            Ui.Sql(sConnection, "Insert EventClasses (ServerId, Name, BitNumber) Values (" & gnServerId & ", 'Process', 2)")
            Ui.Sql(sConnection, "Insert Variables (ServerId, Type, Parent, Name, TrendId) Values (" & gnServerId & ", 0, 0, 'Speed', 1)")
            ' Each callback in oDialogs is offered the dialogs the screen opens. A callback
            ' returns False for a form of another type, leaving it to the other callbacks.
            oUi.oDialogs.Add(Function(f)
                                 Dim frmTag = TryCast(f, UHMIEditor.frmAddTagv2)
                                 If frmTag Is Nothing Then Return False
                                 ' Selects the first tag under the root, Speed. The double-click
                                 ' puts it into the expression, and OK closes the dialog.
                                 frmTag.tvTags.SelectedNode = frmTag.tvTags.Nodes(0).Nodes(0)
                                 Ui.Raise(frmTag, "tvTags_DoubleClick")
                                 Ui.Raise(frmTag, "btnOK_Click")
                                 Return True
                             End Function)
            oUi.oDialogs.Add(Function(f)
                                 Dim frmTime = TryCast(f, UHMIEditor.frmDateTime)
                                 If frmTime Is Nothing Then Return False
                                 ' Today plus 17.5 hours is 17:30, which is read back below as
                                 ' "17:30:00".
                                 frmTime.DateTimePicker1.Value = Today.AddHours(17.5)
                                 frmTime.DialogResult = DialogResult.OK
                                 Return True
                             End Function)
            oUi.Click("Objects", "Custom Events")
            Dim frm = oUi.Screen(Of UHMIEditor.frmCustomEvents)("Custom Events")
            ' Insert stores a row named "New Event" at once. The save after it is refused because
            ' the event is tag based and has no expression yet.
            frm.btnInsert.PerformClick()
            Assert.Equal("New Event", Ui.Sql(sConnection, "Select Name From CustomEvents Where ServerId = " & gnServerId))
            frm.btnSave.PerformClick()
            Assert.Equal("For tag based event, you must supply and Expression.", oUi.oMessages.Last())

            frm.btnExpression.PerformClick()
            Assert.Equal("Speed", frm.txtExpression.Text)
            frm.txtName.Text = "Shift End"
            ' Checking the only class, whose BitNumber is 2, gives EventClassMask 4, which is 2 ^
            ' 2.
            frm.chkEventClass.SetItemChecked(0, True)
            frm.chkDisplay.Checked = True
            frm.btnSave.PerformClick()
            ' Per these assertions, a tag-based event is stored with RecordType 1 and a
            ' time-of-day event with 2. Flags holds only the visible bit.
            Assert.Equal("Shift End|Speed|1|4|" & CInt(2 ^ nVisibleBitNumber), Ui.Sql(sConnection, "Select Name || '|' || Expression || '|' || RecordType || '|' || EventClassMask || '|' || Flags From CustomEvents"))
            ' TriggerCategoryId takes the Id of the only event category.
            Assert.Equal(Ui.Sql(sConnection, "Select Id From EventCategories"), Ui.Sql(sConnection, "Select TriggerCategoryId From CustomEvents"))

            frm.rdoTimeOfDay.Checked = True
            frm.btnSave.PerformClick()
            Assert.Equal("For a time of day based event, you must supply at least 1 time.", oUi.oMessages.Last())
            ' btnAddTime opens frmDateTime, which the second callback answers with 17:30, so the
            ' next save passes.
            frm.btnAddTime.PerformClick()
            frm.btnSave.PerformClick()
            Assert.Equal("2|17:30:00", Ui.Sql(sConnection, "Select RecordType || '|' || TimeOfDay From CustomEvents"))
            frm.rdoInterval.Checked = True
            frm.txtInterval.Text = "often"
            ' "often" is not a number, so the save is refused and the stored row keeps its
            ' time-of-day settings, which the second screen checks.
            frm.btnSave.PerformClick()
            Assert.Equal("For an interval based event, you must supply a numeric interval count.", oUi.oMessages.Last())

            Using frmAgain As New UHMIEditor.frmCustomEvents
                frmAgain.Show()
                ' Selecting index 0 loads the only event into the second screen's fields.
                frmAgain.cboEvents.SelectedIndex = 0
                Assert.Equal("Shift End", frmAgain.txtName.Text)
                Assert.True(frmAgain.rdoTimeOfDay.Checked)
                Assert.Equal({"17:30:00"}, frmAgain.lstTimes.Items.Cast(Of String)().ToArray())
                Assert.True(frmAgain.chkEventClass.GetItemChecked(0))
            End Using
            frm.btnDelete.PerformClick()
            Assert.Equal(0, CInt(Ui.Sql(sConnection, "Select Count(*) From CustomEvents")))
        End Using
    End Sub

    <Fact>
    Public Sub EventClassesCreateTheirTableWhenMissing()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            ' With the table dropped, the screen shows btnCreateTable instead of the grid.
            Ui.Sql(sConnection, "Drop Table EventClasses")
            oUi.Click("Objects", "Event Classes")
            Dim frm = oUi.Screen(Of UHMIEditor.frmEventClasses)("Event Classes")
            Assert.True(frm.btnCreateTable.Visible)
            Assert.False(frm.oDataGridView.Visible)
            frm.btnCreateTable.PerformClick()
            Assert.Equal(0, CInt(Ui.Sql(sConnection, "Select Count(*) From EventClasses")))
            Assert.Empty(oUi.oMessages)
            ' CBool turns the column count into True when BitNumber exists.
            Assert.True(CBool(Ui.Sql(sConnection, "Select Count(*) From INFORMATION_SCHEMA.columns Where Table_Name = 'EventClasses' And Column_Name = 'BitNumber'")))
            Using frmAgain As New UHMIEditor.frmEventClasses
                frmAgain.Show()
                Assert.False(frmAgain.btnCreateTable.Visible)
                ' The created table's columns appear in the reloaded grid in this order.
                Assert.Equal({"Id", "ServerId", "Name", "BitNumber", "Flags"}, frmAgain.oDataGridView.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.Name).ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub VariablesMovePanelMovesCheckedTagsAndRefusesLoops()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            ' The batch returns the new Id through SCOPE_IDENTITY. Drives is then made a group
            ' inside Line.
            Dim nA As Integer = Ui.Sql(sConnection, "Insert Variables (ServerId, Type, Parent, Name, SortOrder) Values (" & gnServerId & ", 1, 0, 'Line', 0); Select SCOPE_IDENTITY()")
            Dim nB As Integer = Ui.Sql(sConnection, "Insert Variables (ServerId, Type, Parent, Name, SortOrder) Values (" & gnServerId & ", 1, " & nA & ", 'Drives', 0); Select SCOPE_IDENTITY()")
            Ui.Sql(sConnection, "Insert Variables (ServerId, Type, Parent, Name, DataTypeId) Values (" & gnServerId & ", 0, 0, 'Speed', 1)")
            oUi.Click("Objects", "Variables")
            Dim frm = oUi.Screen(Of UHMIEditor.frmVariablesNew)("Variables")
            ' Move mode puts check boxes on the tag tree; tvGroups is used to choose the
            ' destination.
            Ui.Raise(frm, "btnMoveTagsGroups_Click")
            Assert.True(frm.tvUHMITags.CheckBoxes)
            Ui.Raise(frm, "btnMove_Click")
            Assert.Equal("You must select a destination Group for the Tags/Groups to move into.", oUi.oMessages.Last())

            Dim oRoot As TreeNode = frm.tvUHMITags.Nodes(0)
            ' Checks Line and picks Drives, which sits under Line, as the destination, so the move
            ' would put Line inside itself.
            oRoot.Nodes(0).Checked = True
            frm.tvGroups.SelectedNode = frm.tvGroups.Nodes(0).Nodes(0).Nodes(0)
            Ui.Raise(frm, "btnMove_Click")
            Assert.Equal("You can't move a group into a subgroup of itself.", oUi.oMessages.Last())
            ' The refused move leaves Drives under Line.
            Assert.Equal(nA, CInt(Ui.Sql(sConnection, "Select Parent From Variables Where Name = 'Drives'")))

            oRoot.Nodes(0).Checked = False
            ' Root Nodes(1) is the top-level tag Speed, which is moved into Drives.
            oRoot.Nodes(1).Checked = True
            frm.tvGroups.SelectedNode = frm.tvGroups.Nodes(0).Nodes(0).Nodes(0)
            Ui.Raise(frm, "btnMove_Click")
            Assert.Equal(nB, CInt(Ui.Sql(sConnection, "Select Parent From Variables Where Name = 'Speed'")))
            ' The tag tree is rebuilt after the move, so Speed now appears under root, then Line,
            ' then Drives.
            Assert.Equal("Speed", oRoot.Nodes(0).Nodes(0).Nodes(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub VariablesGridEditsTheTagsOfTheSelectedGroup()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            Dim nGroup As Integer = Ui.Sql(sConnection, "Insert Variables (ServerId, Type, Parent, Name, SortOrder) Values (" & gnServerId & ", 1, 0, 'Line', 0); Select SCOPE_IDENTITY()")
            Ui.Sql(sConnection, "Insert Variables (ServerId, Type, Parent, Name, DataTypeId) Values (" & gnServerId & ", 0, " & nGroup & ", 'Flow', 1)")
            oUi.Click("Objects", "Variables")
            Dim frm = oUi.Screen(Of UHMIEditor.frmVariablesNew)("Variables")
            Dim oGroup As TreeNode = frm.tvUHMITags.Nodes(0).Nodes(0)
            ' Selecting a group fills dgvUHMITags with its tags. The row is then found by the Name
            ' of its bound DataRow.
            frm.tvUHMITags.SelectedNode = oGroup
            Dim dgv As DataGridView = frm.dgvUHMITags
            Dim oGridRow As DataGridViewRow = dgv.Rows.Cast(Of DataGridViewRow)().First(Function(r) TypeOf r.DataBoundItem Is DataRowView AndAlso CType(r.DataBoundItem, DataRowView)("Name") = "Flow")
            Assert.Equal("Flow", oGridRow.Cells("Name").Value)
            oGridRow.Cells("Name").Value = "Flow In"
            oGridRow.Cells("Description").Value = "Inlet flow"
            ' Raising RowValidated stores both edited cells and renames the tag's node in the
            ' tree.
            Ui.Raise(frm, "dgvDataGrid_RowValidated", New DataGridViewCellEventArgs(0, oGridRow.Index))
            Assert.Equal("Flow In", oGroup.Nodes(0).Text)
            Assert.Equal("Flow In|Inlet flow", Ui.Sql(sConnection, "Select Name || '|' || Description From Variables Where Type = 0 And Parent = " & nGroup))
        End Using
    End Sub
End Class
