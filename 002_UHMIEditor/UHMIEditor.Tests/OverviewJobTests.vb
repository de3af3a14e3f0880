Imports System.Reflection
Imports Crownwood.DotNetMagic.Menus
Imports UHMIEditor.UHMIEditorGlobal

''' <summary>
''' The Drive Overviews, Custom / Min-Max / Feedback Value Overviews and Permissives jobs of the
''' editor against the SQL Server stand-in, each on a database made from the editor's schema.
''' </summary>
<Collection("SQL")>
Public Class OverviewJobTests
    ''' <summary>
    ''' The shared SQL fixture for the "SQL" collection; each test hands it to StartOnNewDatabase
    ''' and works only through the connection string that comes back.
    ''' </summary>
    Private ReadOnly oSql As SqlStandIn

    Public Sub New(ByVal oSqlStandIn As SqlStandIn)
        oSql = oSqlStandIn
    End Sub

    ''' <summary>Raises a grid's own event, so the handlers the screen joins to it run.</summary>
    Private Shared Sub RaiseGridEvent(ByVal dgv As DataGridView, ByVal sEvent As String, ByVal oArgs As EventArgs)
        ' Finds the grid's protected On<Event> method by name and by the exact runtime type of
        ' oArgs, then calls it so every handler attached to that event runs. If the argument type
        ' does not match the method's parameter, GetMethod returns Nothing and the Invoke throws a
        ' NullReferenceException. For example, "CellEnter" needs a DataGridViewCellEventArgs.
        GetType(DataGridView).GetMethod("On" & sEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {oArgs.GetType()}, Nothing).Invoke(dgv, {oArgs})
        ' Lets any messages the handlers posted be processed before the caller goes on to assert
        ' against the database.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a row to a grid as its new-row line does: DefaultValuesNeeded fills the defaults, the
    ''' user's values go in (hidden keys too, where a filter would hide the row before its
    ''' defaults), and leaving the row raises RowValidated.
    ''' </summary>
    Private Shared Function AddRow(ByVal dgv As DataGridView, ByVal ParamArray oCells() As Object) As DataRow
        ' The grid must be bound through a BindingSource whose List is a DataView. The CType on
        ' the next line fails for any other source.
        Dim oBS As BindingSource = dgv.DataSource
        ' Mono's grid recurses and drops phantom rows on its own new-row line; the row goes in
        ' through the source as that line would put it.
        dgv.AllowUserToAddRows = False
        ' NewRow gives a detached row that carries only the table's column defaults.
        Dim oRow As DataRow = CType(oBS.List, DataView).Table.NewRow()
        ' oCells holds name/value pairs. For example, ("Name", "Stand 1", "SortOrder", 1.0) sets
        ' Name and then SortOrder. An odd count reads past the end of the array on its last step.
        Dim dSet As Action = Sub()
                                 For nIndex As Integer = 0 To oCells.Length - 1 Step 2
                                     oRow(CStr(oCells(nIndex))) = oCells(nIndex + 1)
                                 Next
                             End Sub
        ' Applied once before Rows.Add, so the row already has its keys when the view decides
        ' whether the row passes its filter.
        dSet()
        oRow.Table.Rows.Add(oRow)
        Application.DoEvents()
        ' Matches the grid row by reference to this DataRow. It is Nothing when the view hides the
        ' row, and then DefaultValuesNeeded is not raised.
        Dim oGridRow As DataGridViewRow = dgv.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(r) TypeOf r.DataBoundItem Is DataRowView AndAlso CType(r.DataBoundItem, DataRowView).Row Is oRow)
        If oGridRow IsNot Nothing Then RaiseGridEvent(dgv, "DefaultValuesNeeded", New DataGridViewRowEventArgs(oGridRow))
        ' Applied a second time, so defaults filled in by the screen's DefaultValuesNeeded handler
        ' cannot overwrite the caller's values.
        dSet()
        ' RowValidated is the event whose handlers write the row to the database, as the tests'
        ' Selects show. Row 0 is passed when no grid row was found.
        RaiseGridEvent(dgv, "RowValidated", New DataGridViewCellEventArgs(0, If(oGridRow Is Nothing, 0, oGridRow.Index)))
        ' Returns the DataRow so a test can edit or delete it and then raise RowValidated again to
        ' push the change.
        Return oRow
    End Function

    ''' <summary>
    ''' Leaves the grids with no current cell before the editor closes: Mono's grids raise CellEnter
    ''' on a row without cells, or recurse on the new-row line, while their sources are dropped.
    ''' </summary>
    Private Shared Sub LeaveGrids(ByVal ParamArray dgvs() As DataGridView)
        For Each dgv As DataGridView In dgvs
            ' The current cell is cleared before the source is dropped, so the grid has no cell
            ' left to enter while it unbinds.
            dgv.CurrentCell = Nothing
            dgv.DataSource = Nothing
        Next
        ' Processes the messages from unbinding before the Using block disposes the Ui.
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub LayoutAddsEditsAndDeletesScreensSectionsAndColumns()
        Using oUi As New Ui
            ' Each test gets its own new database, so the Count and scalar Selects below see only
            ' this test's rows.
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            ' The screen is seeded in SQL before the Layout job opens, so the job loads Mill as
            ' row 0 of dgvScreens.
            Ui.Sql(sConnection, "Insert OverviewScreens (ServerId, Name, SortOrder) Values (" & gnServerId & ", 'Mill', 1)")
            oUi.Click("Drive Overviews", "Layout")
            Dim frm = oUi.Screen(Of UHMIEditor.frmOverviews)("Overviews")
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From OverviewScreens Where Name = 'Mill' And ServerId = " & gnServerId))
            ' Only one screen exists, so this scalar Select needs no Where clause.
            Dim nScreen As Integer = Ui.Sql(sConnection, "Select Id From OverviewScreens")
            ' Entering row 0's Name cell makes Mill the current screen before any sections or
            ' columns are added. The child rows still carry ScreenId and ServerId explicitly, so
            ' they fall inside whatever filter the current screen applies.
            RaiseGridEvent(frm.dgvScreens, "CellEnter", New DataGridViewCellEventArgs(frm.dgvScreens.Columns("Name").Index, 0))
            Dim oSection As DataRow = AddRow(frm.dgvSections, "ScreenId", nScreen, "ServerId", gnServerId, "Name", "Stand 1", "SortOrder", 1.0)
            Dim oColumn As DataRow = AddRow(frm.dgvColumns, "ScreenId", nScreen, "ServerId", gnServerId, "Title", "Speed", "SortOrder", 1.0)
            AddRow(frm.dgvColumns, "ScreenId", nScreen, "ServerId", gnServerId, "Title", "Load", "SortOrder", 2.0)
            ' An edit made straight on the DataRow, followed by RowValidated, acts as a user edit.
            ' The assert then reads the new SortOrder back from OverviewSections.
            oSection("SortOrder") = 5.0
            RaiseGridEvent(frm.dgvSections, "RowValidated", New DataGridViewCellEventArgs(0, 0))
            Assert.Equal(5.0, Ui.Sql(sConnection, "Select SortOrder From OverviewSections Where Name = 'Stand 1'"))
            ' Once Speed is deleted and validated, Load is the only column row left, so a scalar
            ' Select of Title returns it.
            oColumn.Delete()
            RaiseGridEvent(frm.dgvColumns, "RowValidated", New DataGridViewCellEventArgs(0, 0))
            Assert.Equal("Load", Ui.Sql(sConnection, "Select Title From OverviewColumns"))
            ' These two checks show that saving kept the screen and server keys the rows were
            ' added with.
            Assert.Equal(nScreen, Ui.Sql(sConnection, "Select ScreenId From OverviewSections Where Name = 'Stand 1' And ServerId = " & gnServerId))
            Assert.Equal(nScreen, Ui.Sql(sConnection, "Select ScreenId From OverviewColumns Where Title = 'Load' And ServerId = " & gnServerId))
            ' A new screen row is added with only Name and SortOrder. A count of exactly 1 shows
            ' it was inserted once, with no duplicate from the second round of values.
            AddRow(frm.dgvScreens, "Name", "Second", "SortOrder", 2.0)
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From OverviewScreens Where Name = 'Second'"))
            ' An empty oMessages means the screen showed no message at any point during the test.
            Assert.Empty(oUi.oMessages)
            LeaveGrids(frm.dgvScreens, frm.dgvSections, frm.dgvColumns)
        End Using
    End Sub

    ''' <summary>A screen with two sections and two columns (by default Value Feedback, Caption PB Feedback); opens Drive Overviews / Tags on it.</summary>
    Private Shared Function OpenTags(ByVal oUi As Ui, ByVal sConnection As String, Optional ByVal nSecondType As Integer = 3, Optional ByVal nFirstType As Integer = 2) As UHMIEditor.frmOverviewTags
        ' Only one screen row exists in each test that calls this, so the (Select Id From
        ' OverviewScreens) subqueries below return a single value.
        Ui.Sql(sConnection, "Insert OverviewScreens (ServerId, Name, SortOrder) Values (" & gnServerId & ", 'Mill', 1)")
        For Each sSection As String In {"Stand 1", "Stand 2"}
            ' sSection.Last() puts the section's final character into the SQL as SortOrder. For
            ' example, "Stand 2" gives 2, so the sections sort in name order.
            Ui.Sql(sConnection, "Insert OverviewSections (ServerId, ScreenId, Name, SortOrder, ShowStatus) Values (" & gnServerId & ", (Select Id From OverviewScreens), '" & sSection & "', " & sSection.Last() & ", 1)")
        Next
        ' The column type numbers are traced by the tests' asserts: 1 Caption Feedback, 2 Value
        ' Feedback, 3 Caption PB Feedback, 4 Setpoint, 5 Sectional Control.
        Ui.Sql(sConnection, "Insert OverviewColumns (ServerId, ScreenId, OverviewColumnTypeId, Title, SortOrder, BargraphEnabled) Values (" & gnServerId & ", (Select Id From OverviewScreens), " & nFirstType & ", 'Speed', 1, 0)")
        Ui.Sql(sConnection, "Insert OverviewColumns (ServerId, ScreenId, OverviewColumnTypeId, Title, SortOrder, BargraphEnabled) Values (" & gnServerId & ", (Select Id From OverviewScreens), " & nSecondType & ", 'Drive', 2, 0)")
        oUi.Click("Drive Overviews", "Tags")
        Dim frm = oUi.Screen(Of UHMIEditor.frmOverviewTags)("Overview Tags")
        ' Every test starts from the Stand 1 / Speed cell: first section, first column.
        frm.btnSectionFirst.PerformClick()
        frm.btnColumnFirst.PerformClick()
        Application.DoEvents()
        Return frm
    End Function

    ''' <summary>The register boxes shown, by number.</summary>
    Private Shared Function ShownRegisters(ByVal frm As UHMIEditor.frmOverviewTags) As String
        ' Checks the boxes txtRegister1 to txtRegister30 inside gbStatusRegisters and joins the
        ' numbers of the visible ones. For example, GV 3000 gives "1,2,3,4,5,6,7,9,10". A missing
        ' box name would make Controls return Nothing and throw.
        Return String.Join(",", Enumerable.Range(1, 30).Where(Function(n) frm.gbStatusRegisters.Controls("txtRegister" & n).Visible))
    End Function

    <Fact>
    Public Sub TagsStoresACellAndShowsItBack()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            Dim frm = OpenTags(oUi, sConnection)
            ' Column type 2, from OpenTags' default nFirstType.
            Assert.Equal("Value Feedback", frm.cboColumnType.Text)
            frm.txtExpression.Text = "Line.Speed"
            frm.txtUnits.Text = "m/min"
            frm.txtFormatString.Text = "0.0"
            frm.chkBargraphEnabled.Checked = True
            frm.txtBargraphMax.Text = "1500"
            ' Moving to the next column saves the current cell. Units and the expression go to
            ' OverviewSectionVColumn, and the bargraph settings go to OverviewColumns, as the next
            ' two Selects show.
            frm.btnColumnNext.PerformClick()
            Assert.Equal("Caption PB Feedback", frm.cboColumnType.Text)
            Assert.Equal("m/min", Ui.Sql(sConnection, "Select Units From OverviewSectionVColumn Where Expression = 'Line.Speed'"))
            Assert.Equal(1500.0, Ui.Sql(sConnection, "Select BargraphMax From OverviewColumns Where Title = 'Speed' And BargraphEnabled = 1"))
            ' The status settings belong to the Stand 1 / Drive cell that is now shown.
            frm.cboStatusType.Text = "ACS800 - Standard"
            frm.txtRegister8.Text = "Drive.Fault"
            frm.btnSectionNext.PerformClick()
            ' Leaving the section saves "ACS800 - Standard" as FaultType 2 in OverviewDriveInfo.
            ' The empty register box that follows shows that Stand 2 has no stored values.
            Assert.Equal(2, Ui.Sql(sConnection, "Select FaultType From OverviewDriveInfo Where Register8 = 'Drive.Fault'"))
            Assert.Equal("", frm.txtRegister8.Text)
            ' Going back reloads the Stand 1 cell from the database, so the type and register text
            ' come back.
            frm.btnSectionPrevious.PerformClick()
            Assert.Equal("ACS800 - Standard", frm.cboStatusType.Text)
            Assert.Equal("Drive.Fault", frm.txtRegister8.Text)
            ' Returning to the Speed column brings back every field saved for it, including the
            ' bargraph max shown as the text "1500".
            frm.btnColumnPrevious.PerformClick()
            Assert.Equal("Line.Speed", frm.txtExpression.Text)
            Assert.Equal("0.0", frm.txtFormatString.Text)
            Assert.True(frm.chkBargraphEnabled.Checked)
            Assert.Equal("1500", frm.txtBargraphMax.Text)
            Assert.Empty(oUi.oMessages)
            LeaveGrids(frm.dgvStatuses, frm.dgvSCFeedbacks)
        End Using
    End Sub

    <Fact>
    Public Sub TagsRegistersFollowTheTypeAndNavigationStopsAtTheEnds()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            ' A user-defined diagnostics screen, Winder, with two words. Their SortOrder (Fault
            ' Word 1, Alarm Word 2) fixes the register labels checked later.
            Ui.Sql(sConnection, "Insert UserDefinedDriveDiagnosticsScreens (Name) Values ('Winder')")
            For Each sWord As String In {"Fault Word", "Alarm Word"}
                Ui.Sql(sConnection, "Insert UserDefinedDriveDiagnosticsScreenWords (UserDefinedDriveDiagnosticsScreenID, Name, Type, Visible, SortOrder) Values (1, '" & sWord & "', 1, 1, " & If(sWord = "Fault Word", 1, 2) & ")")
            Next
            Dim frm = OpenTags(oUi, sConnection)
            frm.btnColumnLast.PerformClick()
            ' Next on the last column stays on it, so the form still shows Drive.
            frm.btnColumnNext.PerformClick()
            Assert.Equal("Drive", frm.cboColumns.Text)
            frm.cboStatusType.Text = "GV 3000"
            ' Register visibility follows the status type. Box 8 is hidden for GV 3000.
            Assert.Equal("1,2,3,4,5,6,7,9,10", ShownRegisters(frm))
            ' ".Net Custom" shows three registers with generic labels.
            frm.cboStatusType.Text = ".Net Custom"
            Assert.Equal("1,2,3", ShownRegisters(frm))
            Assert.Equal("Register 3", frm.lblRegister3.Text)
            frm.txtRegister3.Text = "Custom.Word"
            frm.btnColumnFirst.PerformClick()
            ' Previous on the first column stays on Speed. Leaving Drive saved ".Net Custom" as
            ' FaultType 5.
            frm.btnColumnPrevious.PerformClick()
            Assert.Equal("Speed", frm.cboColumns.Text)
            Assert.Equal(5, Ui.Sql(sConnection, "Select FaultType From OverviewDriveInfo Where Register3 = 'Custom.Word'"))
            frm.btnSectionLast.PerformClick()
            ' Next on the last section stays on Stand 2.
            frm.btnSectionNext.PerformClick()
            Assert.Equal("Stand 2", frm.cboSections.Text)
            frm.btnColumnLast.PerformClick()
            frm.cboStatusType.Text = "PowerFlex 700VC"
            Assert.Equal("1,2,3,4,5,6", ShownRegisters(frm))
            frm.txtRegister6.Text = "PF.Word"
            frm.btnColumnFirst.PerformClick()
            ' PowerFlex 700VC is stored as FaultType 17, with registers 1 to 6.
            Assert.Equal(17, Ui.Sql(sConnection, "Select FaultType From OverviewDriveInfo Where Register6 = 'PF.Word'"))
            frm.btnColumnLast.PerformClick()
            ' A user-defined screen shows one register per word, labelled with the word's name in
            ' SortOrder. Here that gives two registers, with box 2 as "Alarm Word".
            frm.cboStatusType.Text = "Winder"
            Assert.Equal("1,2", ShownRegisters(frm))
            Assert.Equal("Alarm Word", frm.lblRegister2.Text)
            frm.txtRegister2.Text = "Winder.Faults"
            frm.btnColumnFirst.PerformClick()
            ' A user-defined type is stored as FaultType 32 together with the screen's name, not
            ' as a number of its own.
            Assert.Equal("Winder", Ui.Sql(sConnection, "Select UserDefinedDriveDiagnosticsScreenName From OverviewDriveInfo Where FaultType = 32 And Register2 = 'Winder.Faults'"))
            ' Coming back to the column reloads the Winder type and its register from the saved
            ' row.
            frm.btnColumnLast.PerformClick()
            Assert.Equal("Winder", frm.cboStatusType.Text)
            Assert.Equal("Winder.Faults", frm.txtRegister2.Text)
            frm.btnSectionFirst.PerformClick()
            ' Previous on the first section stays on Stand 1.
            frm.btnSectionPrevious.PerformClick()
            Assert.Equal("Stand 1", frm.cboSections.Text)
            Assert.Empty(oUi.oMessages)
            LeaveGrids(frm.dgvStatuses, frm.dgvSCFeedbacks)
        End Using
    End Sub

    <Fact>
    Public Sub TagsSetpointAndSectionalControlCellsShowBackAndPaste()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            ' Column types 4 then 5 make Speed a Setpoint column and Drive a Sectional Control
            ' column.
            Dim frm = OpenTags(oUi, sConnection, 5, 4)
            Assert.Equal("Setpoint", frm.cboColumnType.Text)
            frm.txtValueFromPLC.Text = "Line.SpeedFbk"
            frm.txtBitToPLC.Text = "Line.Download"
            frm.txtSetpointMax.Text = "1200"
            frm.btnColumnNext.PerformClick()
            Assert.Equal("Sectional Control", frm.cboColumnType.Text)
            ' The setpoint box is cleared when the form shows a column of another type.
            Assert.Equal("", frm.txtSetpointMax.Text)
            ' A setpoint cell is saved in OverviewDriveInfo as FaultType 10, with Bit to PLC in
            ' Register1 and the maximum as text in Register4. Value from PLC goes to
            ' OverviewSectionVColumn instead.
            Assert.Equal("1200", Ui.Sql(sConnection, "Select Register4 From OverviewDriveInfo Where FaultType = 10 And Register1 = 'Line.Download'"))
            Assert.Equal("Line.SpeedFbk", Ui.Sql(sConnection, "Select Expression From OverviewSectionVColumn Where ColumnId = 1"))
            frm.txtSCGroupName.Text = "Tension"
            frm.cboSCControlType.Text = "Inc / Dec"
            frm.btnColumnFirst.PerformClick()
            ' A Sectional Control cell is saved as FaultType 11, with the group name in Register1
            ' and the control type in Register6.
            Assert.Equal("Inc / Dec", Ui.Sql(sConnection, "Select Register6 From OverviewDriveInfo Where FaultType = 11 And Register1 = 'Tension'"))
            Assert.Equal("1200", frm.txtSetpointMax.Text)
            Assert.Equal("Line.SpeedFbk", frm.txtValueFromPLC.Text)
            frm.btnColumnLast.PerformClick()
            Assert.Equal("Tension", frm.txtSCGroupName.Text)
            Assert.Equal("Inc / Dec", frm.cboSCControlType.Text)
            ' Copy takes the Sectional Control cell of Stand 1. Paste then fills the empty Stand 2
            ' cell, and leaving it saves a second FaultType 11 row.
            frm.btnCopy.PerformClick()
            frm.btnSectionNext.PerformClick()
            Assert.Equal("", frm.txtSCGroupName.Text)
            frm.btnPaste.PerformClick()
            Assert.Equal("Tension", frm.txtSCGroupName.Text)
            frm.btnSectionPrevious.PerformClick()
            Assert.Equal(2, Ui.Sql(sConnection, "Select Count(*) From OverviewDriveInfo Where FaultType = 11 And Register1 = 'Tension'"))
            ' Only messages that mention an exception fail this test.
            Assert.DoesNotContain(oUi.oMessages, Function(m) m.Contains("Exception"))
            LeaveGrids(frm.dgvStatuses, frm.dgvSCFeedbacks)
        End Using
    End Sub

    <Fact>
    Public Sub TagsDroppedVariableIsVerified()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            ' One top-level variable, so the tag tree shows it as the first child of its first
            ' node.
            Ui.Sql(sConnection, "Insert Variables (ServerId, Type, Parent, Name, Description, DataTypeId, SortOrder) Values (" & gnServerId & ", 0, 0, 'Line1.Speed', 'Line speed', 5, 1)")
            Dim frm = OpenTags(oUi, sConnection)
            Dim oNode As TreeNode = frm.tvUHMITags.Nodes(0).Nodes(0)
            ' The drop carries the TreeNode itself in a DataObject. OnDragDrop is called through
            ' reflection so the text box's drop handler runs.
            Dim oDrop As New DragEventArgs(New DataObject(oNode), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
            GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm.txtExpression, {oDrop})
            Assert.Equal("Line1.Speed", frm.txtExpression.Text)
            ' Appends a name that matches no variable, so Verify has one missing tag to report.
            frm.txtExpression.Text &= " + Ghost"
            Dim sResults As String = Nothing
            ' Handles only the results dialog: it keeps the text, closes the dialog with OK and
            ' returns True. It returns False for any other form.
            oUi.oDialogs.Add(Function(f)
                                 Dim frmResults = TryCast(f, UHMIEditor.frmVerifyResults)
                                 If frmResults Is Nothing Then Return False
                                 sResults = frmResults.txtResults.Text
                                 f.DialogResult = DialogResult.OK
                                 Return True
                             End Function)
            frm.btnVerify.PerformClick()
            ' The report names the cell as section, column and part, and lists only the unknown
            ' name. The full expression was still saved.
            Assert.Contains("Stand 1,Speed (feedback) : Ghost does NOT exist", sResults)
            Assert.DoesNotContain("Line1.Speed does NOT", sResults)
            Assert.Equal("Line1.Speed + Ghost", Ui.Sql(sConnection, "Select Expression From OverviewSectionVColumn Where SectionId = 1 And ColumnId = 1"))
            LeaveGrids(frm.dgvStatuses, frm.dgvSCFeedbacks)
        End Using
    End Sub

    <Fact>
    Public Sub TagsStateMovedUpIsSavedAndCopiedStatesPaste()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            Dim frm As UHMIEditor.frmOverviewTags = Nothing
            ' Two states for section 1, column 2, with Index 0 Run and Index 1 Stop, where Stop is
            ' the Else state.
            Ui.Sql(sConnection, "Insert OverviewStatuses (ServerId, SectionId, ColumnId, [Index], Caption, ForegroundColor, BackgroundColor, Expression, [Else]) Values (" & gnServerId & ", 1, 2, 0, 'Run', 'Black', 'Green', 'Drive.Run', 0)")
            Ui.Sql(sConnection, "Insert OverviewStatuses (ServerId, SectionId, ColumnId, [Index], Caption, ForegroundColor, BackgroundColor, Expression, [Else]) Values (" & gnServerId & ", 1, 2, 1, 'Stop', 'Black', 'Red', '', 1)")
            ' nSecondType 1 makes the Drive column a Caption Feedback column, the type whose
            ' states this test edits.
            frm = OpenTags(oUi, sConnection, 1)
            frm.btnColumnLast.PerformClick()
            Assert.Equal("Caption Feedback", frm.cboColumnType.Text)
            ' Counts only rows with a caption, since the list may also hold a blank new row.
            Assert.Equal(2, frm.oBSStatuses.Cast(Of DataRowView)().Count(Function(r) Not IsDBNull(r("Caption"))))
            ' Lists the captions in the binding source's order and leaves out a pending new row.
            Dim fCaptions As Func(Of String) = Function() String.Join(",", frm.oBSStatuses.Cast(Of DataRowView)().Where(Function(r) Not r.IsNew).Select(Function(r) r("Caption")))
            ' Drops any pending new row, so Find and Position refer to saved rows only.
            frm.oBSStatuses.CancelEdit()
            frm.oBSStatuses.Position = frm.oBSStatuses.Find("Caption", "Stop")
            frm.btnMoveUp.PerformClick()
            Assert.Equal("Stop,Run", fCaptions())
            ' Move Up on the top row leaves the order unchanged.
            frm.btnMoveUp.PerformClick()
            Assert.Equal("Stop,Run", fCaptions())
            frm.btnCopy.PerformClick()
            frm.btnSectionNext.PerformClick()
            ' Leaving the section saved the new order as Index values: Stop 0, Run 1.
            Assert.Equal(0, Ui.Sql(sConnection, "Select [Index] From OverviewStatuses Where Caption = 'Stop' And SectionId = 1"))
            Assert.Equal(1, Ui.Sql(sConnection, "Select [Index] From OverviewStatuses Where Caption = 'Run' And SectionId = 1"))
            ' Pasting the copied states into Stand 2 and leaving it writes them with the same
            ' indexes. That gives four state rows in all.
            frm.btnPasteStates.PerformClick()
            frm.btnSectionPrevious.PerformClick()
            Assert.Equal("Stop,Run", String.Join(",", New Object() {Ui.Sql(sConnection, "Select Caption From OverviewStatuses Where SectionId = 2 And [Index] = 0"), Ui.Sql(sConnection, "Select Caption From OverviewStatuses Where SectionId = 2 And [Index] = 1")}))
            Assert.Equal(4, Ui.Sql(sConnection, "Select Count(*) From OverviewStatuses"))
            Assert.Empty(oUi.oMessages)
            LeaveGrids(frm.dgvStatuses, frm.dgvSCFeedbacks)
        End Using
    End Sub

    <Fact>
    Public Sub UserDefinedDriveDiagnosticsAddsAScreenWithAWord()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            Ui.Sql(sConnection, "Insert UserDefinedDriveDiagnosticsScreens (Name) Values ('Winder')")
            oUi.Click("Drive Overviews", "User Defined Drive Diagnostics")
            Dim frm = oUi.Screen(Of UHMIEditor.frmUserDefinedDriveDiagnostics)("User Defined Drive Diagnostics")
            ' The Winder screen was seeded, so its Id is known before the job opens.
            Dim nScreen As Integer = Ui.Sql(sConnection, "Select Id From UserDefinedDriveDiagnosticsScreens Where Name = 'Winder'")
            ' Makes Winder the current screen before a word is added.
            RaiseGridEvent(frm.dgvScreens, "CellEnter", New DataGridViewCellEventArgs(frm.dgvScreens.Columns("Name").Index, 0))
            AddRow(frm.dgvWords, "UserDefinedDriveDiagnosticsScreenID", nScreen, "Name", "Fault Word", "Type", 1, "SortOrder", 0)
            Assert.Equal("Fault Word", Ui.Sql(sConnection, "Select Name From UserDefinedDriveDiagnosticsScreenWords Where UserDefinedDriveDiagnosticsScreenID = " & nScreen))
            Dim nWord As Integer = Ui.Sql(sConnection, "Select Id From UserDefinedDriveDiagnosticsScreenWords")
            ' Layout rows hang off the word by its Id. This one places "Overload" at bit index 3.
            AddRow(frm.dgvWordLayout, "UserDefinedDriveDiagnosticsScreenWordID", nWord, "Index", 3, "ClientLabel", "Overload", "SetColor", "Red", "ClearColor", "Control")
            Assert.Equal("Overload", Ui.Sql(sConnection, "Select ClientLabel From UserDefinedDriveDiagnosticsWordLayout Where [Index] = 3 And UserDefinedDriveDiagnosticsScreenWordID = " & nWord))
            ' Preview builds one group box per word. Its text starts with the word's name, and its
            ' inner controls end with the layout labels.
            frm.btnPreview.PerformClick()
            Dim frmPreview = UHMIControls.DriveOverviewSupport.oUserDefinedPreview
            Assert.True(frmPreview.Visible)
            Dim oBox As GroupBox = frmPreview.oPanel.Controls.OfType(Of GroupBox)().Single()
            Assert.StartsWith("Fault Word", oBox.Text)
            Assert.Contains(oBox.Controls(0).Controls.Cast(Of Control)(), Function(c) c.Text.EndsWith("Overload"))
            frmPreview.Close()
            ' A screen row added with only a name is still inserted.
            AddRow(frm.dgvScreens, "Name", "Second")
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From UserDefinedDriveDiagnosticsScreens Where Name = 'Second'"))
            Assert.Empty(oUi.oMessages)
            LeaveGrids(frm.dgvScreens, frm.dgvWords, frm.dgvWordLayout)
        End Using
    End Sub

    <Fact>
    Public Sub CustomOverviewsAddsEditsAndDeletesAScreen()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            oUi.Click("Custom Overviews")
            Dim frm = oUi.Screen(Of UHMIEditor.frmCustomOverviews)("Custom Overviews")
            ' Each AddRow writes the screen through RowValidated, as the Select of Assembly
            ' confirms.
            Dim oRow As DataRow = AddRow(frm.dgvScreens, "Name", "Energy", "Assembly", "Energy.dll", "Module", "Main", "Routine", "Show", "SortOrder", 1.0)
            Assert.Equal("Energy.dll", Ui.Sql(sConnection, "Select Assembly From CustomOverviewScreens Where Name = 'Energy' And ServerId = " & gnServerId))
            oRow("Routine") = "ShowAll"
            RaiseGridEvent(frm.dgvScreens, "RowValidated", New DataGridViewCellEventArgs(0, 0))
            Assert.Equal("ShowAll", Ui.Sql(sConnection, "Select Routine From CustomOverviewScreens Where Name = 'Energy'"))
            ' Deleting the DataRow and validating removes the screen from CustomOverviewScreens.
            oRow.Delete()
            RaiseGridEvent(frm.dgvScreens, "RowValidated", New DataGridViewCellEventArgs(0, 0))
            Assert.Equal(0, Ui.Sql(sConnection, "Select Count(*) From CustomOverviewScreens"))
            Assert.Empty(oUi.oMessages)
            LeaveGrids(frm.dgvScreens)
        End Using
    End Sub

    <Fact>
    Public Sub MinMaxOverviewsAddsAndDeletesScreensWithItems()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            Ui.Sql(sConnection, "Insert MinMaxOverviewScreens (ServerId, Name, SortOrder) Values (" & gnServerId & ", 'Temperatures', 1)")
            oUi.Click("Min/Max Overviews")
            Dim frm = oUi.Screen(Of UHMIEditor.frmMinMaxOverviews)("Min/Max Overviews")
            Dim nScreen As Integer = Ui.Sql(sConnection, "Select Id From MinMaxOverviewScreens Where Name = 'Temperatures' And ServerId = " & gnServerId)
            RaiseGridEvent(frm.dgvScreens, "CellEnter", New DataGridViewCellEventArgs(frm.dgvScreens.Columns("Name").Index, 0))
            ' Items carry the screen Id and server Id of the seeded Temperatures screen.
            AddRow(frm.dgvItems, "MinMaxOverviewScreenId", nScreen, "ServerId", gnServerId, "Title", "Oil", "Expression", "Oil.Temp", "MinValue", "0", "MaxValue", "90", "SortOrder", 1.0)
            Assert.Equal("90", Ui.Sql(sConnection, "Select MaxValue From MinMaxOverviewScreenItems Where Title = 'Oil' And MinMaxOverviewScreenId = " & nScreen))
            AddRow(frm.dgvScreens, "Name", "Second", "SortOrder", 2.0)
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From MinMaxOverviewScreens Where Name = 'Second'"))
            ' UserDeletingRow is raised before the row is deleted, so the screen's handler sees
            ' the screen that is about to go.
            RaiseGridEvent(frm.dgvScreens, "UserDeletingRow", New DataGridViewRowCancelEventArgs(frm.dgvScreens.Rows(0)))
            CType(frm.dgvScreens.Rows(0).DataBoundItem, DataRowView).Row.Delete()
            RaiseGridEvent(frm.dgvScreens, "RowValidated", New DataGridViewCellEventArgs(0, 0))
            ' Validating both grids writes both the screen deletion and the item deletion.
            ' Afterwards no items remain and only Second is left.
            RaiseGridEvent(frm.dgvItems, "RowValidated", New DataGridViewCellEventArgs(0, 0))
            Assert.Equal(0, Ui.Sql(sConnection, "Select Count(*) From MinMaxOverviewScreenItems"))
            Assert.Equal("Second", Ui.Sql(sConnection, "Select Name From MinMaxOverviewScreens"))
            Assert.Empty(oUi.oMessages)
            LeaveGrids(frm.dgvScreens, frm.dgvItems)
        End Using
    End Sub

    <Fact>
    Public Sub FeedbackValueOverviewsAddsAndDeletesScreensWithItems()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            Ui.Sql(sConnection, "Insert FeedbackValuesOverviewScreens (ServerId, Name, SortOrder) Values (" & gnServerId & ", 'Speeds', 1)")
            oUi.Click("Feedback Value Overviews")
            Dim frm = oUi.Screen(Of UHMIEditor.frmFeedbackvaluesOverviews)("Feedback Values Overviews")
            Dim nScreen As Integer = Ui.Sql(sConnection, "Select Id From FeedbackValuesOverviewScreens Where Name = 'Speeds' And ServerId = " & gnServerId)
            RaiseGridEvent(frm.dgvScreens, "CellEnter", New DataGridViewCellEventArgs(frm.dgvScreens.Columns("Name").Index, 0))
            ' Same flow as Min/Max, against the FeedbackValuesOverview tables.
            AddRow(frm.dgvItems, "FeedbackValuesOverviewScreenId", nScreen, "ServerId", gnServerId, "Title", "Line", "Expression", "Line.Speed", "Units", "m/min", "SortOrder", 1.0)
            Assert.Equal("m/min", Ui.Sql(sConnection, "Select Units From FeedbackValuesOverviewScreenItems Where Title = 'Line' And FeedbackValuesOverviewScreenId = " & nScreen))
            AddRow(frm.dgvScreens, "Name", "Second", "SortOrder", 2.0)
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From FeedbackValuesOverviewScreens Where Name = 'Second'"))
            ' The deleting handler runs first; then the screen row is deleted and both grids are
            ' validated, which removes the Speeds screen and its items.
            RaiseGridEvent(frm.dgvScreens, "UserDeletingRow", New DataGridViewRowCancelEventArgs(frm.dgvScreens.Rows(0)))
            CType(frm.dgvScreens.Rows(0).DataBoundItem, DataRowView).Row.Delete()
            RaiseGridEvent(frm.dgvScreens, "RowValidated", New DataGridViewCellEventArgs(0, 0))
            RaiseGridEvent(frm.dgvItems, "RowValidated", New DataGridViewCellEventArgs(0, 0))
            Assert.Equal(0, Ui.Sql(sConnection, "Select Count(*) From FeedbackValuesOverviewScreenItems"))
            Assert.Equal("Second", Ui.Sql(sConnection, "Select Name From FeedbackValuesOverviewScreens"))
            Assert.Empty(oUi.oMessages)
            LeaveGrids(frm.dgvScreens, frm.dgvItems)
        End Using
    End Sub

    ''' <summary>Right-clicks a permissive tree node and picks a command of its popup menu.</summary>
    Private Shared Sub RightClick(ByVal frm As UHMIEditor.frmPermissives, ByVal oNode As TreeNode, ByVal sCommand As String)
        ' Ui.Raise runs the form's private tree click handler with a right button, which is meant
        ' to fill m_oPopupMenu for that node.
        Ui.Raise(frm, "oTreeView_NodeMouseClick", New TreeNodeMouseClickEventArgs(oNode, MouseButtons.Right, 1, 0, 0))
        Dim oPopup As PopupMenu = Ui.Field(frm, "m_oPopupMenu")
        ' Single requires exactly one command with that text; any other number throws.
        oPopup.MenuCommands.Cast(Of MenuCommand)().Single(Function(c) c.Text = sCommand).PerformClick()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub PermissivesAddsAScreenAPermissiveAndDeletesIt()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            oUi.Click("Permissives")
            Dim frm = oUi.Screen(Of UHMIEditor.frmPermissives)("Permissives")
            frm.btnAddScreen.PerformClick()
            Dim oScreen As TreeNode = frm.tvServers.Nodes(0)
            ' Add Screen saves a new screen straight away, under the name "New Screen ...".
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From PermissiveScreens Where Name = 'New Screen ...' And ServerId = " & gnServerId))
            RightClick(frm, oScreen, "Add Child")
            ' Clicking Permissives again leaves the old form disposed. The fresh form loads its
            ' tree from the database, which shows the child was saved.
            oUi.Click("Permissives")
            Assert.True(frm.IsDisposed)
            frm = oUi.Screen(Of UHMIEditor.frmPermissives)("Permissives")
            oScreen = frm.tvServers.Nodes(0)
            Dim oPermissive As TreeNode = oScreen.Nodes(0)
            ' A left click selects the permissive for editing. The next click, on the screen node,
            ' saves the edits.
            Ui.Raise(frm, "oTreeView_NodeMouseClick", New TreeNodeMouseClickEventArgs(oPermissive, MouseButtons.Left, 1, 0, 0))
            frm.txtPermissiveName.Text = "Guard"
            frm.txtUserHelp.Text = "Close the guard."
            frm.chkHeader.Checked = True
            Ui.Raise(frm, "oTreeView_NodeMouseClick", New TreeNodeMouseClickEventArgs(oScreen, MouseButtons.Left, 1, 0, 0))
            ' The saved row is a header with ParentId 0, holding the typed help text.
            Assert.Equal("Close the guard.", Ui.Sql(sConnection, "Select UserHelp From Permissives Where Name = 'Guard' And IsHeader = 1 And ParentId = 0"))
            RightClick(frm, oPermissive, "Delete")
            Assert.Equal(0, Ui.Sql(sConnection, "Select Count(*) From Permissives"))
            ' Only messages that mention an exception fail this test.
            Assert.Empty(oUi.oMessages.Where(Function(s) s.Contains("Exception")))
            LeaveGrids(frm.dgvStates)
        End Using
    End Sub

    <Fact>
    Public Sub PermissivesReorderCopyStatesAndDeleteAScreen()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            oUi.Click("Permissives")
            Dim frm = oUi.Screen(Of UHMIEditor.frmPermissives)("Permissives")
            frm.btnAddScreen.PerformClick()
            Dim oScreen As TreeNode = frm.tvServers.Nodes(0)
            RightClick(frm, oScreen, "Add Child")
            RightClick(frm, oScreen.Nodes(0), "Add Sibling")
            Dim nFirst As Integer = Ui.Sql(sConnection, "Select Id From Permissives Where Name = 'New Child ...'")
            Dim nSecond As Integer = Ui.Sql(sConnection, "Select Id From Permissives Where Name = 'New Sibling ...'")
            ' Move Down swaps the nodes in the tree and in SortOrder, so the sibling becomes first
            ' in both.
            RightClick(frm, oScreen.Nodes(0), "Move Down")
            Assert.Equal("New Sibling ...", oScreen.Nodes(0).Text)
            Assert.Equal(nSecond, Ui.Sql(sConnection, "Select Top 1 Id From Permissives Order By SortOrder"))
            ' Nodes(1) is now the first permissive. Its states grid gets one state added by
            ' AddRow, and Copy takes it.
            Ui.Raise(frm, "oTreeView_NodeMouseClick", New TreeNodeMouseClickEventArgs(oScreen.Nodes(1), MouseButtons.Left, 1, 0, 0))
            AddRow(frm.dgvStates, "PermissiveId", nFirst, "Index", 0, "Caption", "Ready", "Expression", "Guard.Closed", "Else", False)
            frm.btnCopy.PerformClick()
            ' Selecting the other node saves the copied permissive's state before the paste.
            Ui.Raise(frm, "oTreeView_NodeMouseClick", New TreeNodeMouseClickEventArgs(oScreen.Nodes(0), MouseButtons.Left, 1, 0, 0))
            Assert.Equal("Ready", Ui.Sql(sConnection, "Select Caption From PermissiveStates Where PermissiveId = " & nFirst))
            frm.btnPasteStates.PerformClick()
            frm.txtPermissiveName.Text = "Guard"
            ' Clicking the screen node saves the renamed permissive and its pasted state.
            Ui.Raise(frm, "oTreeView_NodeMouseClick", New TreeNodeMouseClickEventArgs(oScreen, MouseButtons.Left, 1, 0, 0))
            Assert.Equal("Guard.Closed", Ui.Sql(sConnection, "Select Expression From PermissiveStates Where PermissiveId = " & nSecond))
            LeaveGrids(frm.dgvStates)
            oUi.Click("Custom Overviews")
            ' The form sits inside a TabControl two parents up. Selecting tab 0 and closing the
            ' form leaves the editor before Permissives is opened again.
            CType(frm.Parent.Parent, TabControl).SelectedIndex = 0
            frm.Close()

            oUi.Click("Permissives")
            frm = oUi.Screen(Of UHMIEditor.frmPermissives)("Permissives")
            ' The reopened tree lists the permissives in saved SortOrder, with the rename in
            ' place.
            Assert.Equal("Guard,New Child ...", String.Join(",", frm.tvServers.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text)))
            RightClick(frm, frm.tvServers.Nodes(0), "Delete")
            ' Deleting a screen that has children shows a message containing "has children". The
            ' following asserts show that the screen, its permissives and their states are all
            ' gone from both the database and the tree.
            Assert.Contains("has children", oUi.oMessages.Last())
            Assert.Equal(0, Ui.Sql(sConnection, "Select (Select Count(*) From PermissiveScreens) + (Select Count(*) From Permissives) + (Select Count(*) From PermissiveStates)"))
            Assert.Equal(0, frm.tvServers.Nodes.Count)
            LeaveGrids(frm.dgvStates)
        End Using
    End Sub
End Class
