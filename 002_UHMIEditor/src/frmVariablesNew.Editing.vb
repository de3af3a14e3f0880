' Edits the Variables records of the current server (gnServerId) as a tree of groups and
' variables. Selecting a group shows its child variables in a grid filtered through oBSUHMITags,
' and selecting a variable shows its fields in a detail panel. Before another node's values are
' loaded into the panel, the previously current node is saved back into its DataRow. Renames and
' deletions made in the grid are mirrored onto the matching tree nodes. Renames made in the tree
' are written to the database at once through oSqlDataAdapter, while btnSave pushes all other
' pending changes. The combo boxes are filled once in the constructor, and each item carries an id
' that SetSelectedIndex matches against the values in a row.
Imports FendaToCommon
Imports FendaToCommon.ADOSupport
Imports FendaToCommon.CommonGlobal
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Public Class frmVariablesNew
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When True, the tree shows search-result nodes, so renames and deletions are also applied to
    ''' each node's oOriginalTreeNode.
    ''' </summary>
    Private bSearchActive As Boolean = False
    Private dsUHMITags As New DataSet
    Private oDSTrends As New DataSet
    Private oDSMessages As New DataSet
    Private m_bIncludesEventClassMask As Boolean = False
    ''' <summary>
    ''' Gates whether the EventFlags column is read into chkDisplay and chkSQLEvent when a variable
    ''' is selected.
    ''' </summary>
    Private m_bIncludesEventFlags As Boolean = False
    ''' <summary>
    ''' Keyed by data type id. GetSizeFromDataTypeId reads BitUsage from it.
    ''' </summary>
    Private oDataTypeInfoList As New Dictionary(Of Integer, DataTypeInfo)
    Private oMessageInfoList As New Dictionary(Of Integer, MessageInfo)
    ''' <summary>
    ''' Set after a tree rename has been committed to the database.
    ''' </summary>
    Private bDatabaseChanged As Boolean = False
    ''' <summary>
    ''' The query text, including gnServerId, is built once when the form is created, so gnServerId
    ''' must already hold the target server. Rows are sorted by Type descending, then SortOrder,
    ''' then Name.
    ''' </summary>
    Private oSqlDataAdapter As New SqlDataAdapter("Select * From Variables Where ServerId=" & gnServerId & " Order By Type Desc, SortOrder, Name", gsConnectionString)
    ''' <summary>
    ''' While txtSearch still shows this placeholder, no name condition is added to the grid filter.
    ''' </summary>
    Private sInitialSearchText As String = "Search Tag List ..."
    ''' <summary>
    ''' Id of the selected tree node. It is used both in the grid filter and as the Parent value of
    ''' new grid rows, and it stays -1 until a node is selected.
    ''' </summary>
    Private m_nParent As Integer = -1
    ''' <summary>
    ''' Cached id of the "Int16" data type, where -1 means it has not been looked up yet.
    ''' </summary>
    Private nDefaultDataTypeId As Integer = -1
    Private oGroupList As New List(Of GroupListItem)
    ''' <summary>
    ''' Cleared after a variable's values have been loaded into the panel.
    ''' </summary>
    Private bDirty As Boolean = False
    ''' <summary>
    ''' Set by oBS_ListChanged once the dataset has changes; nothing here clears it.
    ''' </summary>
    Private bUpdatePending As Boolean = False
    Private m_bReadOnly As Boolean = False
    Private nVariablesNodeInTreeView As Integer = -1
    Private m_bDontClearSearch As Boolean = False

    ''' <summary>
    ''' Builds a DataView filter for the grid, then switches between the grid and the detail panel.
    ''' For parent 5 and a search for ab'c, the filter is "[type]=0 and [parent]=5 and name like
    ''' '%ab''c%'". Doubling the quote keeps the filter expression parseable.
    ''' </summary>
    Private Sub tvUHMITags_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvUHMITags.AfterSelect
        Dim oTreeNodeVariable As TreeNodeVariable = e.Node
        m_nParent = oTreeNodeVariable.nId

        Dim sFilter As String = "[type]=0 and [parent]=" & m_nParent
        If txtSearch.Text <> sInitialSearchText Then
            sFilter &= " and name like '%" & Replace(txtSearch.Text, "'", "''") & "%'"
        End If
        oBSUHMITags.Filter = sFilter

        ' The old node is saved before it is replaced, so values still in the panel reach the old
        ' node's row before they are overwritten with the new node's values.
        If oTreeNodeVariableCurrent IsNot Nothing Then oTreeNodeVariableCurrent.Save()
        oTreeNodeVariableCurrent = oTreeNodeVariable

        ' Only a Variable node uses the detail panel. Group and root nodes show the filtered grid
        ' of their children instead.
        If oTreeNodeVariableCurrent.eType = VariableRecordType.Variable Then
            dgvUHMITags.Visible = False
            pnlInfo.Visible = True

            txtVariableName.Text = oTreeNodeVariableCurrent.Text
            txtDescription.Text = GetCleanValue(oTreeNodeVariableCurrent.oDataRow("Description"))
            txtUnits.Text = GetCleanValue(oTreeNodeVariableCurrent.oDataRow("Units"))
            ' If a stored id is not among a combo's items, SetSelectedIndex selects item 0. For
            ' the lookup lists this is "<None>", and for cboInputOutput it is "Input".
            SetSelectedIndex(cboDataType, GetCleanIntegerValue(oTreeNodeVariableCurrent.oDataRow("DataTypeId")))
            SetSelectedIndex(cboTrend, GetCleanIntegerValue(oTreeNodeVariableCurrent.oDataRow("TrendId")))
            SetSelectedIndex(cboMessage, GetCleanIntegerValue(oTreeNodeVariableCurrent.oDataRow("MessageId")))
            SetSelectedIndex(cboEventCategory, GetCleanIntegerValue(oTreeNodeVariableCurrent.oDataRow("EventCategoryId")))
            SetSelectedIndex(cboInputOutput, GetCleanIntegerValue(oTreeNodeVariableCurrent.oDataRow("InputOutput")))
            txtScaleFactor.Text = GetCleanDoubleValue(oTreeNodeVariableCurrent.oDataRow("ScaleFactor"))
            txtScaleOffset.Text = GetCleanDoubleValue(oTreeNodeVariableCurrent.oDataRow("ScaleOffset"))
            txtUserItem1.Text = GetCleanValue(oTreeNodeVariableCurrent.oDataRow("UserItem1"))
            txtUserItem2.Text = GetCleanValue(oTreeNodeVariableCurrent.oDataRow("UserItem2"))
            txtEventText.Text = GetCleanValue(oTreeNodeVariableCurrent.oDataRow("EventText"))

            If m_bIncludesEventFlags Then
                Dim nFlags As Integer = GetCleanIntegerValue(oTreeNodeVariableCurrent.oDataRow("EventFlags"))
                ' Each check box tests one bit of the flags. For example, a bit number of 3 gives
                ' a mask of 2^3 = 8, so a flags value of 12 checks the box and a value of 4 does
                ' not.
                chkDisplay.Checked = (nFlags And 2 ^ nVisibleBitNumber) > 0
                chkSQLEvent.Checked = (nFlags And 2 ^ nSQLEventBitNumber) > 0
            End If
            Dim nVariableFlags As Integer = GetCleanIntegerValue(oTreeNodeVariableCurrent.oDataRow("Flags"))
            chkSwapBytes.Checked = (nVariableFlags And 2 ^ nSwapBytesBitNumber) > 0
            chkSwapWords.Checked = (nVariableFlags And 2 ^ nSwapWordsBitNumber) > 0
            chkSwapLongWords.Checked = (nVariableFlags And 2 ^ nSwapLongWordsBitNumber) > 0
            txtAlias.Text = GetCleanValue(oTreeNodeVariableCurrent.oDataRow("Alias"))
            txtByteOffset.Text = GetCleanIntegerValue(oTreeNodeVariableCurrent.oDataRow("ByteOffset"))
            txtBitOffset.Text = GetCleanIntegerValue(oTreeNodeVariableCurrent.oDataRow("BitOffset"))

            ' Each item's Id is a bit position in EventClassMask. A mask of 5 checks the items
            ' whose Id is 0 or 2 and unchecks all the others.
            If chkEventClass.Enabled Then

                Dim nValue As Integer = GetCleanIntegerValue(oTreeNodeVariableCurrent.oDataRow("EventClassMask"))
                For nCtr As Integer = 0 To chkEventClass.Items.Count - 1
                    Dim oVI As ValueIdComboBoxItem = chkEventClass.Items(nCtr)
                    If (nValue And 2 ^ oVI.Id) > 0 Then
                        chkEventClass.SetItemChecked(nCtr, True)
                    Else
                        chkEventClass.SetItemChecked(nCtr, False)
                    End If
                Next
            End If

        Else
            dgvUHMITags.Visible = True
            pnlInfo.Visible = False
        End If

        ' Reset only after every control has been filled, so the values just loaded count as
        ' unchanged.
        bDirty = False

    End Sub

    ''' <summary>
    ''' oMe is set to this form because other handlers read state through it. The combo boxes are
    ''' filled here, before any node is selected, because the AfterSelect handler and
    ''' dgvUHMITags_DefaultValuesNeeded search their items.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        oMe = Me

        PopulateEventCategories(cboEventCategory)
        PopulateTrends(cboTrend)
        PopulateMessages(cboMessage)
        PopulateDataTypes(cboDataType)
        PopulateInputOutput(cboInputOutput)


    End Sub

    ''' <summary>
    ''' The current node is saved into its row first, so the panel's values are included. The
    ''' adapter then writes the inserted, changed and deleted rows of the "Variables" table, and
    ''' AcceptChanges marks them unchanged. If Update throws, AcceptChanges is not reached and the
    ''' changes stay pending.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        If oTreeNodeVariableCurrent IsNot Nothing Then oTreeNodeVariableCurrent.Save()

        oSqlDataAdapter.Update(dsUHMITags, "Variables")
        dsUHMITags.AcceptChanges()

    End Sub

    ''' <summary>
    ''' A new grid row becomes a Variable under the selected node (m_nParent) for the current
    ''' server.
    ''' </summary>
    Private Sub dgvUHMITags_DefaultValuesNeeded(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvUHMITags.DefaultValuesNeeded

        ' Set the default values
        e.Row.Cells("Parent").Value = m_nParent
        e.Row.Cells("Type").Value = CInt(VariableRecordType.Variable)
        e.Row.Cells("ServerId").Value = gnServerId

        ' Get the default data type Id to use
        If nDefaultDataTypeId = -1 Then
            ' The lookup is done lazily by item name. If no "Int16" item exists, the id stays -1,
            ' the search repeats for the next new row, and the row receives -1.
            For nDataTypeId As Integer = 0 To cboDataType.Items.Count - 1
                If CType(cboDataType.Items(nDataTypeId), ListItemWithId).Name = "Int16" Then
                    nDefaultDataTypeId = CType(cboDataType.Items(nDataTypeId), ListItemWithId).ItemData
                    Exit For
                End If
            Next
        End If

        e.Row.Cells("DataTypeId").Value = nDefaultDataTypeId
        ' A scale factor of 1 with an offset of 0 leaves values unscaled.
        e.Row.Cells("ScaleFactor").Value = 1
        e.Row.Cells("ScaleOffset").Value = 0
        e.Row.Cells("Unresolved").Value = 0
        e.Row.Cells("InputOutput").Value = 0


    End Sub

    ''' <summary>
    ''' Returns the bit width of a data type. An id that is not in oDataTypeInfoList gives 32.
    ''' </summary>
    Private Function GetSizeFromDataTypeId(ByVal nId As Integer) As Integer

        If oDataTypeInfoList.ContainsKey(nId) Then
            Return oDataTypeInfoList(nId).BitUsage
        Else
            Return 32
        End If

    End Function

    Private Sub dgvUHMITags_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvUHMITags.CellValueChanged

        ' A change to InputOutput, MessageId or DataTypeId repaints the offset and message cells
        ' of the same row, so they are redrawn against the new values.
        If dgvUHMITags.Columns(e.ColumnIndex).Name = "InputOutput" Or dgvUHMITags.Columns(e.ColumnIndex).Name = "MessageId" Or dgvUHMITags.Columns(e.ColumnIndex).Name = "DataTypeId" Then
            dgvUHMITags.InvalidateCell(dgvUHMITags.Columns("ByteOffset").Index, e.RowIndex)
            dgvUHMITags.InvalidateCell(dgvUHMITags.Columns("BitOffset").Index, e.RowIndex)
            dgvUHMITags.InvalidateCell(dgvUHMITags.Columns("MessageId").Index, e.RowIndex)
        ElseIf dgvUHMITags.Columns(e.ColumnIndex).Name = "Name" Then

            ' A change to Name is copied onto the matching child of the current tree node.
            Dim row As DataGridViewRow = dgvUHMITags.Rows(e.RowIndex)

            Dim rowView As DataRowView = row.DataBoundItem
            ' A row with no bound item has nothing to match, so the handler stops.
            If rowView Is Nothing Then Exit Sub

            Dim oDataRow As DataRow = rowView.Row

            If oDataRow Is Nothing Then Exit Sub

            If oTreeNodeVariableCurrent IsNot Nothing Then
                UpdateName(oTreeNodeVariableCurrent.Nodes, oDataRow)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Searches only the direct children in oNodes, not deeper levels. A node matches when it holds
    ''' the very same DataRow object, and only the first match is renamed.
    ''' </summary>
    Private Sub UpdateName(ByVal oNodes As TreeNodeCollection, ByVal oDataRow As DataRow)

        For Each oTreeNodeVariable As TreeNodeVariable In oNodes

            If oTreeNodeVariable.oDataRow Is oDataRow Then
                oTreeNodeVariable.Text = oDataRow("Name")
                If bSearchActive Then
                    oTreeNodeVariable.oOriginalTreeNode.Text = oTreeNodeVariable.Text
                End If
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Matches by DataRow reference in the same way as UpdateName. The node is removed from the
    ''' visible tree and, during a search, from the original tree as well.
    ''' </summary>
    Private Sub DeleteTreeNode(ByVal oNodes As TreeNodeCollection, ByVal oDataRow As DataRow)

        For Each oTreeNodeVariable As TreeNodeVariable In oNodes

            If oTreeNodeVariable.oDataRow Is oDataRow Then

                oTreeNodeVariable.Remove()
                If bSearchActive Then
                    oTreeNodeVariable.oOriginalTreeNode.Remove()
                End If
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' This event fires before the grid removes the row, so the row's DataBoundItem still gives the
    ''' DataRow whose tree node must be removed.
    ''' </summary>
    Private Sub dgvUHMITags_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles dgvUHMITags.UserDeletingRow

        Dim row As DataGridViewRow = e.Row

        Dim rowView As DataRowView = row.DataBoundItem
        Dim oDataRow As DataRow = rowView.Row

        If oTreeNodeVariableCurrent IsNot Nothing Then DeleteTreeNode(oTreeNodeVariableCurrent.Nodes, oDataRow)

    End Sub

    ''' <summary>
    ''' Adds one command for each group except the node's own parent and the node itself. Each
    ''' command's Tag holds the target GroupListItem, and a click calls oTNV.MoveTo.
    ''' </summary>
    Private Sub BuildMoveToMenu(ByVal oMC As Crownwood.DotNetMagic.Menus.MenuCommand, ByVal oGL As List(Of GroupListItem), ByVal oTNV As TreeNodeVariable)

        For Each oGLI As GroupListItem In oGL
            If oTNV.nParent <> oGLI.Id AndAlso oTNV.nId <> oGLI.Id Then
                Dim sCaption As String = ""
                Dim nId As Integer = oGLI.Id
                ' Group 0 uses its full path as the caption. For other groups the "Variables\"
                ' prefix is cut off, so "Variables\Pumps\Inlet" becomes "Pumps\Inlet".
                If nId = 0 Then
                    sCaption = oGLI.oTreeNode.FullPath
                Else
                    sCaption = Strings.Right(oGLI.oTreeNode.FullPath, Len(oGLI.oTreeNode.FullPath) - Len("Variables\"))
                End If

                Dim oMC2 As New Crownwood.DotNetMagic.Menus.MenuCommand(sCaption)
                oMC2.Tag = oGLI
                AddHandler oMC2.Click, AddressOf oTNV.MoveTo
                oMC.MenuCommands.Add(oMC2)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds the single shared popup menu for the clicked node, so that menu's commands are
    ''' bound to that node's methods. In read-only mode nothing is built.
    ''' </summary>
    Private Sub BuildRightClickMenu(ByVal oTreeNodeVariable As TreeNodeVariable)

        If oMe.m_bReadOnly Then Exit Sub

        If m_oPopupMenu Is Nothing Then
            m_oPopupMenu = New Crownwood.DotNetMagic.Menus.PopupMenu
            m_oPopupMenu.Style = Crownwood.DotNetMagic.Common.VisualStyle.IDE
        End If
        m_oPopupMenu.MenuCommands.Clear()

        Dim oMenuAddVariable As Crownwood.DotNetMagic.Menus.MenuCommand = Nothing
        Dim oMenuAddGroup As Crownwood.DotNetMagic.Menus.MenuCommand = Nothing
        Dim oMenuDelete As Crownwood.DotNetMagic.Menus.MenuCommand = Nothing
        Dim oMenuMoveUp As Crownwood.DotNetMagic.Menus.MenuCommand = Nothing

        Dim oMC5 As Crownwood.DotNetMagic.Menus.MenuCommand = Nothing
        Dim oMenuMoveDown As Crownwood.DotNetMagic.Menus.MenuCommand = Nothing
        Dim oMenuRename As Crownwood.DotNetMagic.Menus.MenuCommand = Nothing

        ' A Variable gets only Delete. A VariableGroup gets add, move, delete and rename commands.
        ' The root gets only the two add commands.
        Select Case oTreeNodeVariable.eType
            Case VariableRecordType.Variable
                oMenuDelete = New Crownwood.DotNetMagic.Menus.MenuCommand("Delete")
                AddHandler oMenuDelete.Click, AddressOf oTreeNodeVariable.Delete
                If oMC5 IsNot Nothing Then
                    m_oPopupMenu.MenuCommands.Add(oMC5)
                End If
                m_oPopupMenu.MenuCommands.AddRange(New Crownwood.DotNetMagic.Menus.MenuCommand() {oMenuDelete})
            Case VariableRecordType.VariableGroup
                oMenuAddVariable = New Crownwood.DotNetMagic.Menus.MenuCommand("Add Variable")
                AddHandler oMenuAddVariable.Click, AddressOf oTreeNodeVariable.AddVariable
                oMenuAddGroup = New Crownwood.DotNetMagic.Menus.MenuCommand("Add Variable Group")
                AddHandler oMenuAddGroup.Click, AddressOf oTreeNodeVariable.AddVariableGroup
                Dim oPrev As TreeNodeVariable = oTreeNodeVariable.PrevNode
                ' Move Up and Move Down are offered only when the adjacent sibling is also a
                ' group, so a group never swaps places with a variable.
                If oPrev IsNot Nothing Then
                    If oPrev.eType = VariableRecordType.VariableGroup Then
                        oMenuMoveUp = New Crownwood.DotNetMagic.Menus.MenuCommand("Move Up")
                        AddHandler oMenuMoveUp.Click, AddressOf oTreeNodeVariable.MoveUp
                    End If
                End If

                Dim oNext As TreeNodeVariable = oTreeNodeVariable.NextNode
                If oNext IsNot Nothing Then
                    If oNext.eType = VariableRecordType.VariableGroup Then
                        oMenuMoveDown = New Crownwood.DotNetMagic.Menus.MenuCommand("Move Down")
                        AddHandler oMenuMoveDown.Click, AddressOf oTreeNodeVariable.MoveDown

                    End If
                End If

                oMenuDelete = New Crownwood.DotNetMagic.Menus.MenuCommand("Delete")
                AddHandler oMenuDelete.Click, AddressOf oTreeNodeVariable.Delete
                oMenuRename = New Crownwood.DotNetMagic.Menus.MenuCommand("Rename")
                AddHandler oMenuRename.Click, AddressOf oTreeNodeVariable.Rename

                m_oPopupMenu.MenuCommands.Add(oMenuAddVariable)
                m_oPopupMenu.MenuCommands.Add(oMenuAddGroup)
                If oMenuMoveUp IsNot Nothing Then
                    m_oPopupMenu.MenuCommands.Add(oMenuMoveUp)
                End If

                If oMenuMoveDown IsNot Nothing Then
                    m_oPopupMenu.MenuCommands.Add(oMenuMoveDown)
                End If

                If oMC5 IsNot Nothing Then
                    m_oPopupMenu.MenuCommands.Add(oMC5)
                End If


                m_oPopupMenu.MenuCommands.Add(oMenuDelete)
                m_oPopupMenu.MenuCommands.Add(oMenuRename)
            Case VariableRecordType.VariableRoot
                oMenuAddVariable = New Crownwood.DotNetMagic.Menus.MenuCommand("Add Variable")
                AddHandler oMenuAddVariable.Click, AddressOf oTreeNodeVariable.AddVariable
                oMenuAddGroup = New Crownwood.DotNetMagic.Menus.MenuCommand("Add Variable Group")
                AddHandler oMenuAddGroup.Click, AddressOf oTreeNodeVariable.AddVariableGroup

                m_oPopupMenu.MenuCommands.AddRange(New Crownwood.DotNetMagic.Menus.MenuCommand() {oMenuAddVariable, oMenuAddGroup})
        End Select

    End Sub

    ''' <summary>
    ''' In Visual Basic, Nothing = "" is True, so an edit that left the label unchanged (Label is
    ''' Nothing) is cancelled here just like an empty name.
    ''' </summary>
    Private Sub oTreeView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvUHMITags.AfterLabelEdit

        If e.Label = "" Then
            e.CancelEdit = True
            Exit Sub
        End If

        txtVariableName.Text = e.Label

        Dim oTreeNodeVariable As TreeNodeVariable = e.Node
        oTreeNodeVariable.oDataRow("Name") = e.Label

        If oMe.bSearchActive Then
            oTreeNodeVariable.oOriginalTreeNode.Text = e.Label
        End If

        ' Keeps the caption of a group in oGroupList in step with the renamed node.
        For Each oGLI As GroupListItem In oGroupList
            If oGLI.Id = oTreeNodeVariable.nId Then
                oGLI.Text = e.Label
                Exit For
            End If
        Next

        ' The rename is committed at once. Update writes every pending change in the table, not
        ' only this one.
        oMe.oSqlDataAdapter.Update(oMe.dsUHMITags, "Variables")
        oMe.dsUHMITags.AcceptChanges()

        oMe.bDatabaseChanged = True

        ' During a search, a renamed node that no longer contains the search text (compared
        ' without regard to case) leaves the filtered tree. Its original node was already renamed
        ' above.
        If oMe.bSearchActive Then
            If InStr(LCase(e.Label), LCase(txtSearch.Text)) = 0 Then
                oTreeNodeVariable.Remove()
            End If
        End If

    End Sub

    Private Sub tvUHMITags_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvUHMITags.BeforeLabelEdit

        Dim oTreeNodeVariable As TreeNodeVariable = e.Node
        ' The root cannot be renamed. Editing is also blocked whenever btnMoveTagsGroups is
        ' disabled.
        If oTreeNodeVariable.eType = VariableRecordType.VariableRoot OrElse Not btnMoveTagsGroups.Enabled Then
            e.CancelEdit = True
        End If

    End Sub

    Private Sub tvUHMITags_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvUHMITags.MouseUp

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            If btnMoveTagsGroups.Enabled Then
                Console.WriteLine("tvUHMITags_MouseUp")
                ' The node under the pointer is selected first. The menu then opens at the click
                ' point converted to screen coordinates, but only if a node is under the pointer
                ' and a menu has been built.
                tvUHMITags.SelectedNode = tvUHMITags.GetNodeAt(e.X, e.Y)
                Dim oTreeView As Control = CType(sender, Control)
                If m_oPopupMenu IsNot Nothing AndAlso tvUHMITags.GetNodeAt(e.X, e.Y) IsNot Nothing Then
                    m_oPopupMenu.TrackPopup(oTreeView.PointToScreen(New Point(e.X, e.Y)))
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Selects the first item whose ItemData equals nId. If there is no match it selects item 0,
    ''' and it leaves an empty combo unchanged.
    ''' </summary>
    Public Sub SetSelectedIndex(ByVal cboControl As ComboBox, ByVal nId As Integer)

        For nItemIndex As Integer = 0 To cboControl.Items.Count - 1
            If nId = CType(cboControl.Items(nItemIndex), ListItemWithId).ItemData Then
                cboControl.SelectedIndex = nItemIndex
                Exit Sub
            End If
        Next

        If cboControl.Items.Count > 0 Then
            cboControl.SelectedIndex = 0
        End If

    End Sub

    Private Sub oTreeView_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvUHMITags.NodeMouseClick

        If e.Button = MouseButtons.Right Then
            Dim oTreeNodeVariable As TreeNodeVariable = e.Node
            BuildRightClickMenu(oTreeNodeVariable)
        End If

    End Sub

    Private Sub PopulateEventCategories(ByVal cboControl As ComboBox)

        cboControl.Items.Clear()
        ' "<None>" with id 0 comes first, so a stored 0 maps to it.
        cboControl.Items.Add(New ListItemWithId("<None>", 0))

        Dim oSqlDataReader As SqlDataReader = ExecuteSQLWithReturn("Select * From EventCategories Where ServerId=" & gnServerId, gsConnectionString, 30)
        While oSqlDataReader.Read
            cboControl.Items.Add(New ListItemWithId(oSqlDataReader("Name"), oSqlDataReader("Id")))
        End While
        oSqlDataReader.Close()

    End Sub

    Private Sub PopulateTrends(ByVal cboControl As ComboBox)

        cboControl.Items.Clear()
        cboControl.Items.Add(New ListItemWithId("<None>", 0))

        Dim oSqlDataReader As SqlDataReader = ExecuteSQLWithReturn("Select * From Trends Where ServerId=" & gnServerId, gsConnectionString, 30)
        While oSqlDataReader.Read
            cboControl.Items.Add(New ListItemWithId(oSqlDataReader("Name"), oSqlDataReader("Id")))
        End While
        oSqlDataReader.Close()

    End Sub

    Private Sub PopulateMessages(ByVal cboControl As ComboBox)

        cboControl.Items.Clear()
        cboControl.Items.Add(New ListItemWithId("<None>", 0))

        ' IsNull replaces a null message name with "<Unknown>" so each item has a caption.
        Dim oSqlDataReader As SqlDataReader = ExecuteSQLWithReturn("Select IsNull(Name, '<Unknown>') As Name, Id From Messages Where ServerId=" & gnServerId, gsConnectionString, 30)
        While oSqlDataReader.Read
            cboControl.Items.Add(New ListItemWithId(oSqlDataReader("Name"), oSqlDataReader("Id")))
        End While
        oSqlDataReader.Close()

    End Sub

    ''' <summary>
    ''' The list is fixed: 0 is Input and 1 is Output. There is no "&lt;None&gt;" item.
    ''' </summary>
    Private Sub PopulateInputOutput(ByVal cboControl As ComboBox)

        cboControl.Items.Clear()

        cboControl.Items.Add(New ListItemWithId("Input", 0))
        cboControl.Items.Add(New ListItemWithId("Output", 1))


    End Sub

    Private Sub PopulateDataTypes(ByVal cboControl As ComboBox)

        cboControl.Items.Clear()

        cboControl.Items.Add(New ListItemWithId("<None>", 0))

        ' Unlike the other lookup lists, data types are not filtered by ServerId.
        Dim oSqlDataReader As SqlDataReader = ExecuteSQLWithReturn("Select * From DataTypes", gsConnectionString, 30)
        While oSqlDataReader.Read
            cboControl.Items.Add(New ListItemWithId(oSqlDataReader("Name"), oSqlDataReader("Id")))
        End While
        oSqlDataReader.Close()
    End Sub

    ''' <summary>
    ''' Flags a pending update whenever the bound list changes while the dataset holds uncommitted
    ''' changes.
    ''' </summary>
    Private Sub oBS_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs) Handles oBSUHMITags.ListChanged

        If dsUHMITags.HasChanges Then
            bUpdatePending = True
        End If

    End Sub

End Class
