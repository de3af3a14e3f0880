' Runs the overview-tags editor form. On load it prepares the database tables, builds the
' variables tree, fills the choice lists and loads the screens, sections, columns and statuses for
' the current server. Picking a screen fills the section and column lists. Picking a section and
' column, from the lists or with the first/previous/next/last buttons, routes through
' ShowSectionVColumn, which loads that cell into the editing boxes. The fields nSectionId,
' nColumnId and oDataRowCurrentColumn, and the bInsert and bDirty flags, carry the chosen cell to
' the save code. UpdateColumn writes the column's own settings back through the columns adapter.
Imports FendaTo.UHMIControls

Imports FendaToCommon.CommonGlobal
Imports FendaToCommon.ADOSupport
Imports FendaToCommon.RegistryFunctions
Imports System.Data.SqlClient

Partial Public Class frmOverviewTags
	Inherits System.Windows.Forms.Form

#Region "Private Member Variables"

#End Region

#Region "Form"

	Private Sub frmOverviewTags_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Dim oTreeNode As TreeNode
		Dim nNodeIndex As Integer


		' The drive-diagnostics and drive-info tables are adjusted before any query below reads
		' them.
		UpdateUserDefinedDriveDiagnosticsDatabase()
		FixDriveInfoLengthColumn()

		Me.Panel1.Visible = True
		Me.MenuStrip1.BackColor = Me.Panel1.BackColor

		txtSearch.Text = Me.sInitialSearchText


		' The variables data set must be loaded before BuildTagList fills the tree from it.
		GetVariablesDataSet()

		oTreeNode = New TreeNode
		oTreeNode.Tag = TreeType.Variables
		oTreeNode.Text = "Variables"
		nNodeIndex = tvUHMITags.Nodes.Add(oTreeNode)
		BuildTagList(tvUHMITags.Nodes(nNodeIndex).Nodes, 0)
		tvUHMITags.SelectedNode = tvUHMITags.Nodes(nNodeIndex)
		' GetNodeCount(False) counts only the root nodes, so oTagArray holds the top-level nodes.
		' With just the "Variables" root it has one element.
		ReDim oTagArray(tvUHMITags.GetNodeCount(False) - 1)
		tvUHMITags.Nodes.CopyTo(oTagArray, 0)

		UpdateDriveInfoTable()

		Me.dgvStatuses.DefaultCellStyle.SelectionBackColor = Color.Wheat
		Me.dgvStatuses.DefaultCellStyle.SelectionForeColor = Color.Black
		Me.dgvSCFeedbacks.DefaultCellStyle.SelectionBackColor = Color.Wheat
		Me.dgvSCFeedbacks.DefaultCellStyle.SelectionForeColor = Color.Black

		GetSectionalControl()

		SetTextChangedEvents(Me.Controls)
		SetTextChangedEvents(Me.SplitContainer1.Panel1.Controls)
		SetTextChangedEvents(Me.SplitContainer1.Panel2.Controls)

		' Each item pairs an enum id with its display text. UpdateStatusType matches on the id and
		' UpdateStatusTypeByString matches on the text, so the display texts must stay distinct.
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.Event, "Events"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.None, "None - Don't display Pushbutton"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.Custom, ".Net Custom"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.GPP, "GPP 4 Card Set"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.SD3000ir, "SD3000 Non-Regenerative"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.SD3000ir3, "SD3000 Regenerative"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.SD3000, "SD3000 Plus Non-Regenerative"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.SD3000PlusRegen, "SD3000 Plus Regenerative"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.GV3000, "GV 3000"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.FP3000, "FP 3000"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.SA3000, "SA 3000"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.SA3000Parallel1, "SA 3000 Parallel 1"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.SA3000Parallel2, "SA 3000 Parallel 2"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.SA3000Parallel3, "SA 3000 Parallel 3"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.SB3000Parallel1, "SB 3000 Parallel 1"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.SB3000Parallel2, "SB 3000 Parallel 2"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.SB3000Parallel3, "SB 3000 Parallel 3"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.PF700S, "PowerFlex 700S"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.PF700SII, "PowerFlex 700SII"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.PF700VC, "PowerFlex 700VC"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.PF755, "PowerFlex 755"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.PowerFlexDigitalDrive, "PowerFlex Digital DC"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.SigmaCustom, "SIGMA Custom"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.Acs800, "ACS800 - Standard"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.Dcs800, "DCS800"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.Acs800System, "ACS800 - Systems"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.Acs800SystemWithCtl, "ACS800 - Systems With Control And Status Words"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.Acs800Supply, "ACS800 - Supply"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.LV7000Drive, "GE Vacon LV7000 Drive"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.LV7000Source, "GE Vacon LV7000 Source"))
		Me.cboStatusType.Items.Add(New ValueIdComboBoxItem(e_OverviewStatusTypes.PBNoScreenChange, "Set Bit PB / Don't Change Screens"))

		' User-defined diagnostics are added after the built-in status types, so they appear at
		' the end of the list.
		AddUserDefinedDriveDiagnostics()

		Me.cboColumnType.Items.Add(New ValueIdComboBoxItem(e_OverviewColumnTypes.CaptionFeedback, "Caption Feedback"))
		Me.cboColumnType.Items.Add(New ValueIdComboBoxItem(e_OverviewColumnTypes.ValueFeedback, "Value Feedback"))
		Me.cboColumnType.Items.Add(New ValueIdComboBoxItem(e_OverviewColumnTypes.CaptionPushbutton, "Caption PB Feedback"))
		Me.cboColumnType.Items.Add(New ValueIdComboBoxItem(e_OverviewColumnTypes.Setpoint, "Setpoint"))
		Me.cboColumnType.Items.Add(New ValueIdComboBoxItem(e_OverviewColumnTypes.SectionControl, "Sectional Control"))

		' LookupControlType matches these display texts against register 6 of a sectional-control
		' cell, so renaming one would stop saved cells from matching.
		Me.cboSCControlType.Items.Add(New ValueIdComboBoxItem(e_SCControlType.None, "None"))
		Me.cboSCControlType.Items.Add(New ValueIdComboBoxItem(e_SCControlType.Slide, "Slider"))
		Me.cboSCControlType.Items.Add(New ValueIdComboBoxItem(e_SCControlType.IncDec, "Inc / Dec"))

		' The status, setpoint and sectional-control group boxes are stacked at the feedback box's
		' position, so they occupy one shared area.
		Me.gbStatus.Left = Me.gbFeedback.Left
		Me.gbSetpoint.Top = Me.gbFeedback.Top
		Me.gbSectionalControl.Top = Me.gbFeedback.Top
		Me.gbSectionalControl.Left = Me.gbFeedback.Left

		' Screens and sections are filtered by the current server id.
		' cboScreens_SelectedIndexChanged later filters these cached tables by screen.
		dsScreens = GetDataSet("Select * From OverviewScreens Where ServerId=" & gnServerId, "Screens", gsConnectionString)
		dsSections = GetDataSet("Select * From OverviewSections Where ServerId=" & gnServerId, "Sections", gsConnectionString)
		' Columns are loaded into dsColumns, which both the screen change and ShowSectionVColumn
		' read.
		LoadColumns()
		Call SetupStatusesGrid()
		Call SetupFeedbacksGrid()

		Call LoadStatuses()

		' DisplayMember and ValueMember are set before DataSource so that SelectedValue is already
		' the Id when binding fires the first SelectedIndexChanged.
		Me.cboScreens.DisplayMember = "Name"
		Me.cboScreens.ValueMember = "Id"

		Me.cboScreens.DataSource = dsScreens.Tables("Screens")

		' Drag-and-drop is hooked last, after all target boxes and grids are set up.
		HookDragDropHandlers()

		Try
			' The splitter position is stored as a fraction of the width. For example, with width
			' 1000 and a stored 0.3, the distance becomes 300. Any failure, such as a value the
			' splitter rejects, is swallowed and the designer position is kept.
			SplitContainer1.SplitterDistance = SplitContainer1.Width * GetUserRegistryValue("UHMI\Editor\OverviewTags", "SplitterDistance", SplitContainer1.SplitterDistance / SplitContainer1.Width, False)
		Catch ex As Exception

		End Try

	End Sub

	''' <summary>
	''' Lets a text box accept drops and routes its drag events to txt_DragDrop and txt_DragOver.
	''' </summary>
	Public Sub HookHandlers(ByVal oTextBox As TextBox)

		oTextBox.AllowDrop = True
		AddHandler oTextBox.DragDrop, AddressOf txt_DragDrop
		AddHandler oTextBox.DragOver, AddressOf txt_DragOver

	End Sub

	''' <summary>
	''' Routes a grid's drag events to the grid handlers. This overload does not touch AllowDrop.
	''' </summary>
	Public Sub HookHandlers(ByVal oDGV As DataGridView)

		AddHandler oDGV.DragDrop, AddressOf oDGV_DragDrop
		AddHandler oDGV.DragOver, AddressOf oDGV_DragOver

	End Sub

	Public Sub HookDragDropHandlers()

		Dim oTextBox As TextBox
		Dim nIndex As Integer


		' gbStatusRegisters must contain text boxes named txtRegister1 through txtRegister30. The
		' same names are used when ShowSectionVColumn fills them.
		For nIndex = 1 To 30
			oTextBox = CType(gbStatusRegisters.Controls.Item("txtRegister" & nIndex), TextBox)
			Call HookHandlers(oTextBox)
		Next

		Call HookHandlers(txtExpression)
		Call HookHandlers(txtSetpointExpression)
		Call HookHandlers(txtValueFromPLC)
		Call HookHandlers(txtValueToPLC)
		Call HookHandlers(txtBitToPLC)
		Call HookHandlers(txtBitFromPLC)
		Call HookHandlers(txtLargeIncrement)
		Call HookHandlers(txtSmallIncrement)
		Call HookHandlers(txtSmallDecrement)
		Call HookHandlers(txtLargeDecrement)
		Call HookHandlers(txtSCSetpoint)
		Call HookHandlers(txtSCDownloadBit)
		Call HookHandlers(txtSCSetpointFeedback)
		Call HookHandlers(txtSCFeedbackVariable)
		Call HookHandlers(txtSCIncrease)
		Call HookHandlers(txtSCDecrease)
		Call HookHandlers(txtControllerValue)
		Call HookHandlers(txtSCPushbuttonVariable0)
		Call HookHandlers(txtSCPushbuttonVariable1)
		Call HookHandlers(txtSCPushbuttonVariable2)
		Call HookHandlers(txtSCPushbuttonVariable3)
		Call HookHandlers(txtSCPushbuttonVariable4)
		Call HookHandlers(dgvStatuses)
		Call HookHandlers(dgvSCFeedbacks)

	End Sub

#End Region

#Region "Screen"

	''' <summary>
	''' Repopulates the section and column lists with the rows of the chosen screen, each in
	''' SortOrder. Clearing the lists drops any selection, so no cell stays chosen until the user
	''' picks again.
	''' </summary>
	Private Sub cboScreens_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboScreens.SelectedIndexChanged

		Dim sFilter As String
		Dim oRowsSections() As DataRow
		Dim oRowsColumns() As DataRow
		Dim oRow As DataRow

		cboSections.Enabled = True
		cboSections.Items.Clear()
		cboColumns.Enabled = True
		cboColumns.Items.Clear()

		' The filter is built from the screen's Id, for example "[screenid]=4", and the same
		' filter is applied to both tables.
		sFilter = "[screenid]=" & CStr(cboScreens.SelectedValue)

		oRowsSections = dsSections.Tables("Sections").Select(sFilter, "SortOrder")
		oRowsColumns = dsColumns.Tables("Columns").Select(sFilter, "SortOrder")

		For Each oRow In oRowsSections
			' Each item keeps the row Id for ShowSectionVColumn and shows the Name (or the Title,
			' for columns).
			cboSections.Items.Add(New ValueIdComboBoxItem(CInt(oRow("Id")), GetCleanValue(oRow("Name"))))
		Next

		For Each oRow In oRowsColumns
			cboColumns.Items.Add(New ValueIdComboBoxItem(CInt(oRow("Id")), GetCleanValue(oRow("Title"))))
		Next

	End Sub

	''' <summary>
	''' Selects the first section; does nothing on an empty list.
	''' </summary>
	Private Sub btnSectionFirst_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSectionFirst.Click

		If cboSections.Items.Count > 0 Then
			cboSections.SelectedIndex = 0
		End If

	End Sub

	' The other navigation buttons move as btnSectionFirst does and stop at the ends of the list.
	Private Sub btnSectionPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSectionPrevious.Click

		If cboSections.SelectedIndex > 0 Then
			cboSections.SelectedIndex -= 1
		End If

	End Sub

	Private Sub btnSectionNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSectionNext.Click

		' With nothing selected (index -1) and items present, -1 is below Count-1, so Next selects
		' the first item. With Count 3 and index 2, nothing changes.
		If cboSections.SelectedIndex < cboSections.Items.Count - 1 Then
			cboSections.SelectedIndex += 1
		End If

	End Sub

	Private Sub btnSectionLast_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSectionLast.Click

		If cboSections.Items.Count > 0 Then
			cboSections.SelectedIndex = cboSections.Items.Count - 1
		End If

	End Sub

	Private Sub btnColumnFirst_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnColumnFirst.Click

		If cboColumns.Items.Count > 0 Then
			cboColumns.SelectedIndex = 0
		End If

	End Sub

	Private Sub btnColumnPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnColumnPrevious.Click

		If cboColumns.SelectedIndex > 0 Then
			cboColumns.SelectedIndex -= 1
		End If

	End Sub

	Private Sub btnColumnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnColumnNext.Click

		If cboColumns.SelectedIndex < cboColumns.Items.Count - 1 Then
			cboColumns.SelectedIndex += 1
		End If

	End Sub

	Private Sub btnColumnLast_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnColumnLast.Click

		If cboColumns.Items.Count > 0 Then
			cboColumns.SelectedIndex = cboColumns.Items.Count - 1
		End If

	End Sub

	''' <summary>
	''' Both list changes lead to the same reload, so changing either the section or the column
	''' switches the cell.
	''' </summary>
	Private Sub cboSections_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSections.SelectedIndexChanged
		ShowSectionVColumn()
	End Sub

	Private Sub cboColumns_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboColumns.SelectedIndexChanged
		ShowSectionVColumn()
	End Sub

	''' <summary>
	''' Saves the cell left behind, then shows the chosen section and column: the column's type and
	''' bargraph, its OverviewSectionVColumn and OverviewDriveInfo rows (whose absence makes the next
	''' save an Insert) and its statuses. Without both a section and a column the ids are -1.
	''' </summary>
	Private Sub ShowSectionVColumn()

		Dim oRow As DataRow
		Dim sRegisters(30) As String
		Dim nFaultType As Integer = -1
		Dim nIndex As Integer

		' This must run before nSectionId and nColumnId are overwritten, because it still needs
		' the ids of the cell being left.
		CheckForUpdates()

		If cboSections.SelectedItem Is Nothing Or cboColumns.SelectedItem Is Nothing Then
			nSectionId = -1
			nColumnId = -1
			Exit Sub
		End If
		nSectionId = CType(cboSections.SelectedItem, ValueIdComboBoxItem).Id
		nColumnId = CType(cboColumns.SelectedItem, ValueIdComboBoxItem).Id
		' The column id must exist in dsColumns. Select returns an empty array otherwise, and (0)
		' would throw.
		oDataRowCurrentColumn = dsColumns.Tables("Columns").Select("[id]=" & nColumnId)(0)

		' Stays True while the boxes are filled from stored values. At the end it is cleared
		' together with bUpdateColumn and bDirty, so a freshly loaded cell starts unchanged.
		bChangedViaCode = True
		UpdateColumnType(GetCleanIntegerValue(oDataRowCurrentColumn("OverviewColumnTypeId")))
		chkBargraphEnabled.Checked = GetCleanBooleanValue(oDataRowCurrentColumn("BargraphEnabled"))
		txtBargraphMin.Text = GetCleanValue(oDataRowCurrentColumn("BargraphMin"))
		txtBargraphMax.Text = GetCleanValue(oDataRowCurrentColumn("BargraphMax"))

		' Value Feedback, Setpoint and Sectional Control keep their texts in the same four columns.
		oRow = GetSectionVColumnRow("OverviewSectionVColumn")
		' No row means this cell has no stored feedback yet.
		bInsertFeedback = oRow Is Nothing
		txtExpression.Text = GetRowValue(oRow, "Expression")
		txtUnits.Text = GetRowValue(oRow, "Units")
		txtFormatString.Text = GetRowValue(oRow, "FormatString")
		txtSetpointExpression.Text = GetRowValue(oRow, "SetpointExpression")
		' Each group's boxes mirror the same four stored values.
		txtValueFromPLC.Text = txtExpression.Text
		txtSetpointUnits.Text = txtUnits.Text
		txtSetpointFormatString.Text = txtFormatString.Text
		txtValueToPLC.Text = txtSetpointExpression.Text
		txtSCUnits.Text = txtUnits.Text
		txtSCFormatString.Text = txtFormatString.Text

		' With no drive-info row, nFaultType stays -1 and every register box becomes "".
		oRow = GetSectionVColumnRow("OverviewDriveInfo")
		bInsertDriveInfo = oRow Is Nothing
		If Not oRow Is Nothing Then
			nFaultType = GetCleanIntegerValue(oRow("FaultType"))
		End If
		' sRegisters is indexed 1 to 30 to match the register column names; element 0 is unused.
		For nIndex = 1 To 30
			sRegisters(nIndex) = GetRowValue(oRow, "Register" & nIndex)
			gbStatusRegisters.Controls("txtRegister" & nIndex).Text = sRegisters(nIndex)
		Next
		' User-defined diagnostics are matched by their stored screen name. Every other fault type
		' is matched by id, and -1 clears the selection unless an item has that id.
		Select Case nFaultType
			Case DriveType.DriveTypeEnum.DTE_UserDefined
				UpdateStatusTypeByString(GetRowValue(oRow, "UserDefinedDriveDiagnosticsScreenName"))
			Case Else
				UpdateStatusType(nFaultType)
		End Select

		' Setpoint (FaultType 10) and Sectional Control (11) keep their fields in the registers, in
		' the order the save writes them; other cells leave these boxes empty.
		Dim sSetpoint() As String = IIf(nFaultType = 10, sRegisters, New String(30) {})
		' IIf evaluates both branches, so a fresh 31-element array is always built. A cell of
		' another type gets Nothing entries, which show as empty boxes and leave the database
		' check unchecked. For example, with FaultType 10, Register7 lands in txtLargeIncrement.
		Dim sSectional() As String = IIf(nFaultType = 11, sRegisters, New String(30) {})
		txtBitToPLC.Text = sSetpoint(1)
		txtBitFromPLC.Text = sSetpoint(2)
		txtSetpointMin.Text = sSetpoint(3)
		txtSetpointMax.Text = sSetpoint(4)
		txtTextLine1.Text = sSetpoint(5)
		txtTextLine2.Text = sSetpoint(6)
		txtLargeIncrement.Text = sSetpoint(7)
		txtSmallIncrement.Text = sSetpoint(8)
		txtSmallDecrement.Text = sSetpoint(9)
		txtLargeDecrement.Text = sSetpoint(10)
		txtControllerValue.Text = sSetpoint(11)
		chkDatabaseStorageEnabled.Checked = (sSetpoint(12) = "1")
		cpForegroundColor.Color = DeSerializeColor(sSetpoint(13))
		cpBackgroundColor.Color = DeSerializeColor(sSetpoint(14))
		txtSCGroupName.Text = sSectional(1)
		txtSCSetpoint.Text = sSectional(2)
		txtSCDownloadBit.Text = sSectional(3)
		txtSCMin.Text = sSectional(4)
		txtSCMax.Text = sSectional(5)
		' Register 6 holds the control type's display text rather than its id.
		LookupControlType(sSectional(6))
		txtSCIncrease.Text = sSectional(7)
		txtSCDecrease.Text = sSectional(8)
		txtSCPushbuttonVariable0.Text = sSectional(9)
		txtSCPushbuttonVariable1.Text = sSectional(10)
		txtSCPushbuttonVariable2.Text = sSectional(11)
		txtSCPushbuttonVariable3.Text = sSectional(12)
		txtSCPushbuttonVariable4.Text = sSectional(13)
		txtSCFeedbackVariable.Text = sSectional(14)
		txtSCSetpointFeedback.Text = sSectional(15)

		' Shows only the statuses of this section and column in the bound grid.
		oBSStatuses.Filter = "[sectionid]=" & nSectionId & " and [columnid]=" & nColumnId
		If cboColumnType.Text = "Sectional Control" Then
			' Setting index 0 raises cboSCControlPbs_SelectedIndexChanged. If an index is already
			' set, assigning it again would not raise the event, so the handler is called directly
			' to refresh the pushbutton fields.
			If cboSCControlPbs.SelectedIndex = -1 Then
				cboSCControlPbs.SelectedIndex = 0
			Else
				cboSCControlPbs_SelectedIndexChanged(cboSCControlPbs, EventArgs.Empty)
			End If
		End If

		bChangedViaCode = False
		bUpdateColumn = False
		bDirty = False

	End Sub

	''' <summary>The row of sTable for the current section and column; Nothing when there is none.</summary>
	Private Function GetSectionVColumnRow(ByVal sTable As String) As DataRow

		' Only constant table names are concatenated into the query. nSectionId and nColumnId go
		' in as @p0 and @p1. If several rows match, the first one is used.
		Dim oTable As DataTable = GetTable("Select * From " & sTable & " Where SectionId=@p0 And ColumnId=@p1", gsConnectionString, nSectionId, nColumnId)
		If oTable.Rows.Count = 0 Then
			Return Nothing
		End If
		Return oTable.Rows(0)

	End Function

	''' <summary>The text of a column of oRow; "" when there is no row.</summary>
	Private Function GetRowValue(ByVal oRow As DataRow, ByVal sColumn As String) As String

		' Lets callers read fields without checking for a missing row, which is how empty cells
		' fill their boxes with "".
		If oRow Is Nothing Then
			Return ""
		End If
		Return GetCleanValue(oRow(sColumn))

	End Function

#End Region

	''' <summary>
	''' Selects the sectional-control type whose display text equals sValue. When nothing matches,
	''' including an empty value, the selection is cleared.
	''' </summary>
	Private Sub LookupControlType(ByVal sValue As String)

		Dim oItem As ValueIdComboBoxItem
		Dim nIndex As Integer

		For nIndex = 0 To Me.cboSCControlType.Items.Count - 1
			oItem = CType(Me.cboSCControlType.Items(nIndex), ValueIdComboBoxItem)
			If oItem.DisplayValue = sValue Then
				Me.cboSCControlType.SelectedIndex = nIndex
				Exit Sub
			End If
		Next

		Me.cboSCControlType.SelectedIndex = -1

	End Sub

#Region "Statuses"

	''' <summary>
	''' Matches on display text, because user-defined diagnostics are stored by name. An unknown
	''' name is reported to the user and the selection is cleared.
	''' </summary>
	Private Sub UpdateStatusTypeByString(ByVal sValue As String)

		Dim oItem As ValueIdComboBoxItem
		Dim nIndex As Integer

		For nIndex = 0 To Me.cboStatusType.Items.Count - 1
			oItem = CType(Me.cboStatusType.Items(nIndex), ValueIdComboBoxItem)
			If oItem.DisplayValue = sValue Then
				Me.cboStatusType.SelectedIndex = nIndex
				Exit Sub
			End If
		Next

		MsgBox("Can't find that Drive Diagnostic Status Type '" & sValue & "' in the database. Resetting to blank.")
		Me.cboStatusType.SelectedIndex = -1

	End Sub

	''' <summary>
	''' Matches on the item's Id. Unlike the by-name lookup, a missing id clears the selection
	''' silently.
	''' </summary>
	Private Sub UpdateStatusType(ByVal nId As Integer)

		Dim oComboBoxItem As ValueIdComboBoxItem
		Dim nIndex As Integer

		For nIndex = 0 To Me.cboStatusType.Items.Count - 1
			oComboBoxItem = CType(Me.cboStatusType.Items(nIndex), ValueIdComboBoxItem)
			If oComboBoxItem.Id = nId Then
				Me.cboStatusType.SelectedIndex = nIndex
				Exit Sub
			End If
		Next

		Me.cboStatusType.SelectedIndex = -1

	End Sub

#End Region

#Region "Columns"

	''' <summary>
	''' Selects the column type whose Id equals nId; an unknown id clears the selection.
	''' </summary>
	Private Sub UpdateColumnType(ByVal nId As Integer)

		Dim oComboBoxItem As ValueIdComboBoxItem
		Dim nIndex As Integer

		For nIndex = 0 To Me.cboColumnType.Items.Count - 1
			oComboBoxItem = CType(Me.cboColumnType.Items(nIndex), ValueIdComboBoxItem)
			If oComboBoxItem.Id = nId Then
				Me.cboColumnType.SelectedIndex = nIndex
				Exit Sub
			End If
		Next

		Me.cboColumnType.SelectedIndex = -1

	End Sub

	''' <summary>
	''' Writes the chosen column type into oDataRowCurrentColumn, which ShowSectionVColumn must
	''' already have set, and then saves dsColumns.
	''' </summary>
	Private Sub UpdateColumn()

		Dim oValueItem As ValueIdComboBoxItem

		Try

			If Not Me.cboColumnType.SelectedItem Is Nothing Then
				oValueItem = CType(Me.cboColumnType.SelectedItem, ValueIdComboBoxItem)
				Me.oDataRowCurrentColumn("OverviewColumnTypeId") = oValueItem.Id
				' Bargraph settings are written only for Value Feedback. For other types, the
				' stored bargraph values are left as they were.
				Select Case Me.cboColumnType.Text
					Case "Value Feedback"
						Me.oDataRowCurrentColumn("BargraphEnabled") = Me.chkBargraphEnabled.Checked
						' Val reads the leading number, so "12abc" saves as 12 and an empty box
						' saves as 0.
						Me.oDataRowCurrentColumn("BargraphMin") = Val(Me.txtBargraphMin.Text)
						Me.oDataRowCurrentColumn("BargraphMax") = Val(Me.txtBargraphMax.Text)
				End Select
			Else
				' With no type chosen, the column's type is stored as null.
				Me.oDataRowCurrentColumn("OverviewColumnTypeId") = DBNull.Value
			End If

			' The adapter pushes every pending change in the Columns table, not just the current
			' row.
			oSqlDataAdapterColumns.Update(dsColumns, "Columns")
		Catch ex As Exception
			' Any error is shown to the user and not rethrown, so the caller carries on.
			MsgBox(ex.ToString)
		End Try

	End Sub

#End Region

End Class
