Imports System.Drawing.Drawing2D
Imports FendaToCommon
Imports System.Threading
Imports System.ComponentModel
Imports FendaTo.CustomControls
Imports FendaTo

Partial Public Class frmVariablesNew
    Inherits System.Windows.Forms.Form

#Region " Variables in frmVariables "

    '================ Member Variables ================

    Private Class DataTypeInfo
        Public Id As Integer
        Public Name As String
        Public PLCName As String
        Public BitUsage As Integer
    End Class

    Public Class MessageInfo
        Public InputSize As Integer
        Public OutputSize As Integer
        Public InputBitInUse() As Boolean
        Public OutputBitInUse() As Boolean
    End Class


    Private Class GroupListItem
        Public Id As Integer
        Public Text As String
        Public oTreeNode As TreeNodeVariable
        Public GroupList As New List(Of GroupListItem)
    End Class

    Partial Private Class TreeNodeVariable
        Inherits TreeNode
        'Contains extra info about the Variable or group, and modified Add, Clone and Find functions

        'Up to now, all info stored with the node was a simple store in/retrieve out variable. For these all 
        '  we could use the overloaded version of SetNodeInfo and GetNodeInfo. But for Id & Parent stores we had to
        '  convert to and from Integer. Since this is the only info that we need to work with, let's just get
        '  their values and store them directly in the TreeNodeVariable class.
        Public nId As Integer           'Id of the row in the DB
        Public nParent As Integer       'ParentId of the row in the DB
        Public eType As VariableRecordType   'Type of the row in the DB.
        Public fdSortOrder As Double    'Sort order, usually SortOrder, but when figuring out insertion points, 
        '  it can be fractional.
        Public oDataRow As DataRow      'Two way link to DataRow for this DataTree entry
        Public oOriginalTreeNode As TreeNodeVariable        'Link back to original DataTree Node of a search node.

        ''' <summary>
        ''' Returns Nothing when nothing at or below this node matches. Copies share oDataRow with
        ''' the source and link back to it through oOriginalTreeNode, so edits made in the search
        ''' view can reach the full list.
        ''' </summary>
        Public Function Find(ByVal sSearchText As String) As Object
            'Returns a deep copy of nodes (and their parents) containing the search string.
            Dim oTreeNode As TreeNodeVariable = Nothing
            Dim sTest As String

            If eType = VariableRecordType.Variable Then
                ' A variable matches on its name and description joined by " - ", both lowercased;
                ' for name Pump1 and description Main Feed the tested text is "pump1 - main feed",
                ' so a search for "1 - m" matches.
                sTest = LCase(Text)
                If oDataRow IsNot Nothing Then
                    If Not IsDBNull(oDataRow("Description")) Then
                        sTest &= " - " & LCase(oDataRow("Description"))
                    End If

                End If

                If InStr(sTest, LCase(sSearchText)) > 0 Then
                    oTreeNode = New TreeNodeVariable
                    oTreeNode.Text = Text                           'End result will be the root of the DataTree with the search string.
                    oTreeNode.nId = nId
                    oTreeNode.nParent = nParent
                    oTreeNode.eType = eType
                    oTreeNode.fdSortOrder = fdSortOrder
                    oTreeNode.oDataRow = oDataRow
                    oTreeNode.oOriginalTreeNode = Me
                    Return oTreeNode
                End If
            Else    'Group
                ' A group with no children is kept only when its own name matches.
                If Nodes.Count = 0 Then
                    'this group has no children. 
                    If InStr(LCase(Text), LCase(sSearchText)) > 0 Then
                        'this group is one of the search targets, and has no children to help figure that out.
                        If oTreeNode Is Nothing Then
                            oTreeNode = New TreeNodeVariable
                            oTreeNode.Text = Text                           'End result will be the root of the DataTree with the search string.
                            oTreeNode.nId = nId
                            oTreeNode.nParent = nParent
                            oTreeNode.eType = eType
                            oTreeNode.fdSortOrder = fdSortOrder
                            oTreeNode.oDataRow = oDataRow
                            oTreeNode.oOriginalTreeNode = Me
                        End If
                    End If
                Else
                    'this group has children. So we don't need to check our text to figure out what to do
                    'Get the node from the children.
                    For Each oTreeNodeVariable As TreeNodeVariable In Nodes
                        ' A group with children is kept when its own name matches or any child
                        ' matches, but only matching children are attached; a group whose name
                        ' matches and whose children all fail comes back with no children.
                        Dim oTreeNodeChild As TreeNodeVariable = oTreeNodeVariable.Find(sSearchText)
                        'If the child contains the string, or we contain the string, and we haven't got
                        '  our new node yet, create it. We can't include ourselves without children 
                        '  because it could cause false matches. Only items that are actual matches, or
                        '  groups that have children that are matches or contain them can be included.

                        If oTreeNodeChild IsNot Nothing Or InStr(LCase(Text), LCase(sSearchText)) > 0 Then              'the children contain the string, create node if we don't yet have it
                            If oTreeNode Is Nothing Then
                                oTreeNode = New TreeNodeVariable
                                oTreeNode.Text = Text                       'Start filling in the new node with info from this node.
                                oTreeNode.nId = nId
                                oTreeNode.nParent = nParent
                                oTreeNode.eType = eType
                                oTreeNode.fdSortOrder = fdSortOrder
                                oTreeNode.oDataRow = oDataRow
                                oTreeNode.oOriginalTreeNode = Me
                            End If
                            'We have a node, see if the child node contains the string.
                            ' If so, add it to our new node treenode
                            If oTreeNodeChild IsNot Nothing Then oTreeNode.Nodes.Add(oTreeNodeChild)
                        End If
                    Next
                End If


            End If
            Return oTreeNode
        End Function

        ''' <summary>
        ''' Each clone points back to the node it was copied from through oOriginalTreeNode and
        ''' shares the same DataRow.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Dim oTreeNodeVariableClone As New TreeNodeVariable

            oTreeNodeVariableClone = MyBase.Clone

            oTreeNodeVariableClone.nId = nId
            oTreeNodeVariableClone.nParent = nParent
            oTreeNodeVariableClone.eType = eType
            oTreeNodeVariableClone.fdSortOrder = fdSortOrder
            oTreeNodeVariableClone.oDataRow = oDataRow
            oTreeNodeVariableClone.oOriginalTreeNode = Me

            Return oTreeNodeVariableClone
        End Function

        ''' <summary>
        ''' The node itself is always copied, whatever its type; below it, only group children are
        ''' kept, recursively. oOriginalTreeNode is not set, so tvGroups nodes are tied back to the
        ''' tag list only by FullPath.
        ''' </summary>
        Public Function GetGroups() As Object
            'Get a copy of the tree, only groups allowed.
            Dim oTreeNodeVariable As New TreeNodeVariable

            For Each oSource As TreeNodeVariable In Nodes
                If oSource.eType = VariableRecordType.VariableGroup Then
                    oTreeNodeVariable.Nodes.Add(oSource.GetGroups())
                End If
            Next

            oTreeNodeVariable.Text = Text
            oTreeNodeVariable.nId = nId
            oTreeNodeVariable.nParent = nParent
            oTreeNodeVariable.eType = eType
            oTreeNodeVariable.fdSortOrder = fdSortOrder
            oTreeNodeVariable.oDataRow = oDataRow


            Return oTreeNodeVariable
        End Function

    End Class

#End Region

#Region " frmVariables windows elements "

#End Region

#Region " frmVariablesNew "

#Region " Control changed functions "

    Private Sub dgvDataGrid_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvUHMITags.RowValidated
        ' Read-only: no defaulting, no tree update and no save.
        If m_bReadOnly Then
            Exit Sub
        End If

        Dim oDataRow As DataRow
        Dim oDataRowView As DataRowView = Nothing
        Dim oDataGridViewRow As DataGridViewRow
        Dim bException As Boolean = False

        oDataGridViewRow = dgvUHMITags.Rows(e.RowIndex)

        'get datarow from datagridrow
        Try
            oDataRowView = CType(oDataGridViewRow.DataBoundItem, DataRowView)
            If oDataRowView Is Nothing Then
                Exit Sub
            End If
            oDataRow = oDataRowView.Row
        Catch oEx As System.Exception
            ' If the bound row cannot be read, the last row of the Variables table is used instead
            ' and bException forces a save below.
            bException = True
            oDataRow = dsUHMITags.Tables("Variables").Rows(dsUHMITags.Tables("Variables").Rows.Count - 1)
        End Try

        If oDataRow Is Nothing Then
            Exit Sub
        End If


        Dim dataGridAddNode As TreeNodeVariable = Nothing
        Dim searchAddNode As TreeNodeVariable = Nothing

        ' Only new rows get a tree node; edits to existing rows change just the DataRow.
        If oDataRow.RowState = DataRowState.Added Then 'it's a new row, is it in the tree?
            dataGridAddNode = New TreeNodeVariable
            dataGridAddNode.Text = GetCleanValue(oDataRow("Name"))      'set the text so that the node will show up.
            dataGridAddNode.nParent = oDataRow("Parent")                'set up the node info
            dataGridAddNode.eType = oDataRow("Type")
            If IsDBNull(oDataRow("DataTypeId")) Then
                ' A new row with no data type gets the entry named Int16; if the list has no such
                ' entry, DataTypeId stays DBNull.
                For nIndex As Integer = 0 To cboDataType.Items.Count - 1
                    If CType(cboDataType.Items(nIndex), ListItemWithId).Name = "Int16" Then
                        oDataRow("DataTypeId") = CType(cboDataType.Items(nIndex), ListItemWithId).ItemData
                        Exit For
                    End If
                Next
            End If
            dataGridAddNode.oDataRow = oDataRow
            ' In search mode the new node goes under the matching node of the full list, and a
            ' copy joins the search view only if its name contains the search text; the
            ' description is not tested here as it is in Find.
            If bSearchActive Then
                If oTreeNodeVariableCurrent IsNot Nothing Then
                    oTreeNodeVariableCurrent.oOriginalTreeNode.Nodes.Add(dataGridAddNode)
                    If InStr(LCase(dataGridAddNode.Text), LCase(txtSearch.Text)) > 0 Then
                        searchAddNode = dataGridAddNode.Clone()
                        oTreeNodeVariableCurrent.Nodes.Add(searchAddNode)
                    End If
                Else
                    ' With nothing selected, the node goes under the first top-level node of the
                    ' full list and its copy at the top of the search view.
                    oTagArray(0).Nodes.Add(dataGridAddNode)
                    If InStr(LCase(dataGridAddNode.Text), LCase(txtSearch.Text)) > 0 Then
                        searchAddNode = dataGridAddNode.Clone()
                        tvUHMITags.Nodes.Add(searchAddNode)
                    End If
                End If
            Else
                If oTreeNodeVariableCurrent IsNot Nothing Then
                    oTreeNodeVariableCurrent.Nodes.Add(dataGridAddNode)
                Else
                    tvUHMITags.Nodes.Add(dataGridAddNode)
                End If
            End If
        End If


        ' Flags must hold a number before SetBit or ClearBit is applied. InputOutput 1 sets the
        ' output bit, any other value clears it, and DBNull leaves Flags as it is.
        If IsDBNull(oDataRow("Flags")) Then
            oDataRow("Flags") = 0
        End If
        If Not IsDBNull(oDataRow("InputOutput")) Then
            If oDataRow("InputOutput") = 1 Then
                oDataRow("Flags") = SetBit(oDataRow("Flags"), nOutputBitNumber)        'oOutput
            Else
                oDataRow("Flags") = ClearBit(oDataRow("Flags"), nOutputBitNumber)
            End If
        End If


        ' The scroll position is taken before the save and put back if the save moved the grid.
        Dim nFirstDisplayedScrollingRowIndex As Integer
        nFirstDisplayedScrollingRowIndex = dgvUHMITags.FirstDisplayedScrollingRowIndex
        ' The row is saved only when an update is pending or the fallback row was taken;
        ' AcceptChanges then marks all rows unchanged so the next Update sends only later edits.
        If bUpdatePending Or bException Then
            oSqlDataAdapter.Update(dsUHMITags, "Variables")
            dsUHMITags.AcceptChanges()
            bDatabaseChanged = True
            bUpdatePending = False
            If dgvUHMITags.FirstDisplayedScrollingRowIndex <> nFirstDisplayedScrollingRowIndex Then
                dgvUHMITags.FirstDisplayedScrollingRowIndex = nFirstDisplayedScrollingRowIndex
            End If
        End If
        ' nId is filled in only after the save, so a new node carries the row's Id as it stands
        ' after the update.
        If dataGridAddNode IsNot Nothing Then dataGridAddNode.nId = oDataRow("Id")
        If searchAddNode IsNot Nothing Then searchAddNode.nId = oDataRow("Id")
    End Sub

    ''' <summary>
    ''' A deleted row is written to the database at once rather than on row validation.
    ''' </summary>
    Private Sub dgvUHMITags_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvUHMITags.UserDeletedRow
        'Called when the user deletes a row from the grid.
        oSqlDataAdapter.Update(dsUHMITags, "Variables")
        dsUHMITags.AcceptChanges()
        bDatabaseChanged = True
        bUpdatePending = False
    End Sub

    Private Sub txtBitOffset_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtBitOffset.TextChanged
        ' These handlers only raise bDirty; none of them saves anything.
        bDirty = True
    End Sub

    Private Sub txtVariableName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtVariableName.TextChanged
        bDirty = True
    End Sub

    Private Sub txtUserItem2_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtUserItem2.TextChanged
        bDirty = True
    End Sub

    Private Sub txtUserItem1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtUserItem1.TextChanged
        bDirty = True
    End Sub

    Private Sub txtEventText_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEventText.TextChanged
        bDirty = True
    End Sub

    Private Sub txtScaleOffset_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtScaleOffset.TextChanged
        bDirty = True
    End Sub

    Private Sub txtScaleFactor_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtScaleFactor.TextChanged
        bDirty = True
    End Sub

    Private Sub txtUnits_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtUnits.TextChanged
        bDirty = True
    End Sub

    Private Sub txtDescription_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDescription.TextChanged
        bDirty = True
    End Sub

    Private Sub txtAlias_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtAlias.TextChanged
        bDirty = True
    End Sub

    Private Sub txtByteOffset_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtByteOffset.TextChanged
        bDirty = True
    End Sub

    Private Sub cboMessage_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboMessage.SelectedIndexChanged
        bDirty = True
    End Sub

    Private Sub cboTrend_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboTrend.SelectedIndexChanged
        bDirty = True
    End Sub

    Private Sub cboEventCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboEventCategory.SelectedIndexChanged
        bDirty = True
    End Sub

    Private Sub cboDataType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboDataType.SelectedIndexChanged
        bDirty = True
    End Sub

    Private Sub cboInputOutput_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboInputOutput.SelectedIndexChanged
        bDirty = True
    End Sub

    Private Sub chkDisplay_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDisplay.CheckedChanged
        bDirty = True
    End Sub

    Private Sub chkSQLEvent_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSQLEvent.CheckedChanged
        bDirty = True
    End Sub

    Private Sub chkEventClass_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chkEventClass.ItemCheck
        bDirty = True
    End Sub

#End Region

#Region " Move tags and groups "
    'Show a new panel for other stuff

#Region " Move Widgets "

    ''' <summary>
    ''' MenuOnClear runs first so the checkboxes appear on the full list and not on search results;
    ''' tvGroups is then filled from the groups under the first top-level node.
    ''' </summary>
    Private Sub btnMoveTagsGroups_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveTagsGroups.Click

        MenuOnClear()

        tvUHMITags.CheckBoxes = True
        btnTags.Enabled = True
        btnMoveTagsGroups.Enabled = False
        pnlInfo.Visible = False
        dgvUHMITags.Visible = False
        pnlMoveTagsGroups.Visible = True

        tvGroups.Nodes.Clear()
        Dim oTreeNodeVariable As TreeNodeVariable
        'Add tree of groups to the left hand tree.
        oTreeNodeVariable = tvUHMITags.Nodes(0)
        tvGroups.Nodes.Add(oTreeNodeVariable.GetGroups())
        tvGroups.Nodes(0).Expand()
    End Sub

    ''' <summary>
    ''' MenuOnClear also drops any search. The grid or the property panel is then chosen by the type
    ''' of the current node; with nothing selected, neither visibility changes.
    ''' </summary>
    Private Sub btnTags_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTags.Click

        MenuOnClear()

        tvUHMITags.CheckBoxes = False
        btnTags.Enabled = False
        btnMoveTagsGroups.Enabled = True

        If oTreeNodeVariableCurrent IsNot Nothing Then
            If oTreeNodeVariableCurrent.eType = VariableRecordType.Variable Then                        'Show Property Panel
                dgvUHMITags.Visible = False
                pnlInfo.Visible = True
            Else                                                                                        'Show Data Grid
                dgvUHMITags.Visible = True
                pnlInfo.Visible = False
            End If
        End If
        pnlMoveTagsGroups.Visible = False
        tvUHMITags.Nodes(0).Expand()
    End Sub

#End Region
#Region " Move functionality "
    'If they are in the move Tags/Groups panel, use the checkbox to get the source nodes.
    'The destination node is selected in the Groups tree of the move panel.
    'We need to find the node in the code tree that corresponds to the node in the groups tree.
    'We need to see if this is a child of one of the source nodes.
    '  If so, display a message saying can't do that.
    'Else, move all the checked source nodes inside the destination node (deep in the node array and database).
    Private Function FindNode(ByVal oNodes As TreeNodeCollection, ByVal sFullPath As String) As TreeNode
        ' Depth-first: the first node whose FullPath equals the text wins, so two sibling groups
        ' with the same name resolve to the upper one.
        For Each oTreeNode As TreeNode In oNodes
            If oTreeNode.FullPath = sFullPath Then Return oTreeNode
            If oTreeNode.Nodes.Count > 0 Then
                Dim oFound As TreeNode = FindNode(oTreeNode.Nodes, sFullPath)
                If oFound IsNot Nothing Then Return oFound
            End If
        Next
        Return Nothing
    End Function

    Private Sub MoveNodes(ByVal oNodes As TreeNodeCollection, ByVal oDestination As TreeNodeVariable)
        Dim oTreeNodeVariable As TreeNodeVariable

        ' The walk runs from the last index down because a checked node is removed from this
        ' collection as it moves; counting up would skip the node that slides into the freed
        ' index.
        For nIndex As Integer = oNodes.Count - 1 To 0 Step -1
            oTreeNodeVariable = oNodes(nIndex)
            ' A checked node moves with its whole subtree, so its descendants are never visited on
            ' their own; an unchecked node is searched for checked nodes below it.
            If oTreeNodeVariable.Checked Then
                ' Moving a node into itself is refused here by Id; moving a group into one of its
                ' own descendants is caught by the parent walk before MoveNodes is called.
                If oTreeNodeVariable.nId = oDestination.nId Then
                    MsgBox("Cannot move node " & oTreeNodeVariable.Text & " to itself.")
                Else
                    'move this node.
                    oTreeNodeVariable.Checked = False
                    ' Checked was cleared just above so that, if the walk later reaches the
                    ' destination group, this node is not moved a second time.
                    oTreeNodeVariable.Remove()                                      'remove from current (parent) place
                    oTreeNodeVariable.nParent = oDestination.nId                    'change parent to to target
                    oTreeNodeVariable.oDataRow("Parent") = oTreeNodeVariable.nParent    'change parent in database
                    'Datagridview comes in automatically
                    'Insert near bottom of treenode list
                    oDestination.Nodes.Add(oTreeNodeVariable)
                    'Update the database.
                    oSqlDataAdapter.Update(oMe.dsUHMITags, "Variables")
                    dsUHMITags.AcceptChanges()
                End If
            Else
                If oTreeNodeVariable.Nodes.Count > 0 Then
                    MoveNodes(oTreeNodeVariable.Nodes, oDestination)
                End If
            End If
        Next
    End Sub

    Private Sub MoveWithSearch()
        Dim oFound As TreeNodeVariable

        If tvGroups.SelectedNode Is Nothing Then
            MsgBox("You must select a destination Group for the Tags/Groups to move into.")
            Exit Sub
        End If

        'Selected Destination Group
        Dim sFullPathDestination As String = tvGroups.SelectedNode.FullPath

        'Find this node in the complete VariablesNew tree.
        Dim treeMove As New TreeView
        ' FullPath throws for a node that belongs to no TreeView, so the clones of the full tag
        ' list are put into this throwaway TreeView before FindNode compares paths.
        For Each oTreeNode As TreeNode In oTagArray
            treeMove.Nodes.Add(oTreeNode.Clone)

        Next
        Dim oDestination As TreeNodeVariable = FindNode(treeMove.Nodes, sFullPathDestination)
        If oDestination Is Nothing Then
            MsgBox("Couldn't find that destination node in the tag list.")
            Exit Sub
        End If

        'Now look for one of the checked nodes in the destination node parent tree, then VariablesNew from root.
        Dim oNodeParent As TreeNodeVariable = oDestination
        ' Walks up from the destination; a checked ancestor means a group would move into its own
        ' subtree, so the move is refused before anything changes.
        While oNodeParent IsNot Nothing
            oNodeParent = oNodeParent.Parent
            If oNodeParent IsNot Nothing Then
                If oNodeParent.Checked Then
                    MsgBox("You can't move a group into a subgroup of itself.")
                    Exit Sub
                End If
            End If
        End While

        ' The node moves here happen on search copies and the throwaway tree; what lasts is the
        ' Parent value written and saved for each row, after which the list under
        ' nVariablesNodeInTreeView is rebuilt.
        MoveNodes(tvUHMITags.Nodes, oDestination)
        ' The search text is kept aside and put back after the rebuild, and MenuOnSearch then
        ' reruns the search on the new list.
        Dim sTemp As String = txtSearch.Text
        tvUHMITags.Nodes(nVariablesNodeInTreeView).Nodes.Clear()
        BuildTagList(tvUHMITags.Nodes(nVariablesNodeInTreeView).Nodes, 0)
        ' oTagArray takes a fresh copy of the top-level nodes, since GetNodeCount(False) counts
        ' only those; with one root node the array is oTagArray(0 To 0).
        ReDim oTagArray(tvUHMITags.GetNodeCount(False) - 1)
        tvUHMITags.Nodes.CopyTo(oTagArray, 0)

        tvGroups.Nodes.Clear()
        Dim oTreeNodeVariable As TreeNodeVariable
        'Add tree of groups to the left hand tree.
        oTreeNodeVariable = tvUHMITags.Nodes(0)
        tvGroups.Nodes.Add(oTreeNodeVariable.GetGroups())
        oFound = FindNode(tvGroups.Nodes, sFullPathDestination)

        If oFound IsNot Nothing Then
            oFound.EnsureVisible()
            oFound.Expand()
        End If
        txtSearch.Text = sTemp
        MenuOnSearch()

    End Sub

    Private Sub btnMove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMove.Click
        If bSearchActive Then
            MoveWithSearch()
            Exit Sub
        End If

        Dim oFound As TreeNodeVariable

        If tvGroups.SelectedNode Is Nothing Then
            MsgBox("You must select a destination Group for the Tags/Groups to move into.")
            Exit Sub
        End If

        'Selected Destination Group
        Dim sFullPathDestination As String = tvGroups.SelectedNode.FullPath

        'Find this node in the complete VariablesNew tree.
        Dim oDestination As TreeNodeVariable = FindNode(tvUHMITags.Nodes, sFullPathDestination)
        If oDestination Is Nothing Then
            MsgBox("Couldn't find that destination node in the tag list.")
            Exit Sub
        End If

        'Now look for one of the checked nodes in the destination node parent tree, then VariablesNew from root.
        Dim oNodeParent As TreeNodeVariable = oDestination
        While oNodeParent IsNot Nothing
            oNodeParent = oNodeParent.Parent
            If oNodeParent IsNot Nothing Then
                If oNodeParent.Checked Then
                    MsgBox("You can't move a group into a subgroup of itself.")
                    Exit Sub
                End If
            End If
        End While

        MoveNodes(tvUHMITags.Nodes, oDestination)

        tvGroups.Nodes.Clear()
        Dim oTreeNodeVariable As TreeNodeVariable
        'Add tree of groups to the left hand tree.
        oTreeNodeVariable = tvUHMITags.Nodes(0)
        tvGroups.Nodes.Add(oTreeNodeVariable.GetGroups())
        ' tvGroups is rebuilt to show the new layout, and the destination is found again by path
        ' because the old group nodes are gone.
        oFound = FindNode(tvGroups.Nodes, sFullPathDestination)

        If oFound IsNot Nothing Then
            oFound.EnsureVisible()
            oFound.Expand()
        End If


    End Sub

#End Region
#End Region

#Region " Search controls "

#Region " Tag Search code "

    Private Sub txtSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles txtSearch.Click
        ' The box is cleared only while it still shows the prompt text, so a real search text
        ' survives a click.
        If txtSearch.Text = sInitialSearchText Then
            txtSearch.Text = ""
        End If
    End Sub

#Region " Delayed search "
    Private Sub tmrSearch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrSearch.Tick
        MenuOnSearch()
        ' The timer is stopped after one tick so each pause gives a single search.
        tmrSearch.Enabled = False
    End Sub
#End Region
    ''' <summary>
    ''' Enter searches at once and is marked handled; any other key restarts the timer, so the
    ''' search runs only after typing pauses.
    ''' </summary>
    Private Sub txtSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown
        'Start the delayed search process over again
        If e.KeyData = Keys.Enter Then
            ' Enter runs the search at once instead of waiting for the timer, and is marked
            ' handled so the text box does not process it.
            tmrSearch_Tick(Nothing, Nothing)
            e.Handled = True
        Else
            tmrSearch.Stop()
            tmrSearch.Start()
        End If

    End Sub

    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
        MenuOnSearch()
    End Sub

    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClear.Click
        MenuOnClear()
    End Sub

    Protected Sub MenuOnSearch()
        Dim oFindTagsDeepCopy As TreeNodeVariable
        Dim oTreeViewEventArgs As TreeViewEventArgs

        ' An empty search text means show the full list; the flag stops MenuOnClear from writing
        ' the prompt text back into the box.
        If txtSearch.Text = "" Then
            'Avoid clearing the search tree twice.
            Me.m_bDontClearSearch = True
            MenuOnClear()
            Exit Sub
        End If

        ' The current node is saved and dropped before its tree is cleared.
        If oTreeNodeVariableCurrent IsNot Nothing Then oTreeNodeVariableCurrent.Save()
        oTreeNodeVariableCurrent = Nothing

        bSearchActive = True
        tvUHMITags.Nodes.Clear()

        ' Only the first top-level node of the full list is searched; Find returns copies, so the
        ' full list is left untouched.
        oFindTagsDeepCopy = oTagArray(0)
        oFindTagsDeepCopy = oFindTagsDeepCopy.Find(txtSearch.Text)
        If oFindTagsDeepCopy IsNot Nothing Then
            tvUHMITags.Nodes.Add(oFindTagsDeepCopy)
            Console.WriteLine("Found " & oFindTagsDeepCopy.GetNodeCount(True) & " matches.")
        End If
        tvUHMITags.ExpandAll()
        If tvUHMITags.Nodes.Count > 0 Then
            oFindTagsDeepCopy = tvUHMITags.Nodes(0)
            oTreeViewEventArgs = New TreeViewEventArgs(oFindTagsDeepCopy)
            ' The handler is called directly so the root of the results is selected and the panels
            ' follow it; sender is Nothing here.
            tvUHMITags_AfterSelect(Nothing, oTreeViewEventArgs)
        End If
    End Sub

    Protected Sub MenuOnClear()
        Dim oHighPrecisionTimer As New HighPrecisionTimer(True)
        Dim oTreeNodeVariable As TreeNodeVariable
        Dim oTreeViewEventArgs As TreeViewEventArgs

        bSearchActive = False
        If Not Me.m_bDontClearSearch Then
            txtSearch.Text = sInitialSearchText
        End If
        'Avoid clearing the search tree twice if called from MenuOnSearch with an empty search string.
        Me.m_bDontClearSearch = False

        ' The view gets the nodes of oTagArray themselves, so edits made outside search reach the
        ' full list; clearing the view only detaches them, and oTagArray still holds them.
        ' oTagArray must hold at least one node for Nodes(0) below.
        tvUHMITags.Nodes.Clear()
        For Each oTreeNode As TreeNode In oTagArray
            tvUHMITags.Nodes.Add(oTreeNode)
        Next
        tvUHMITags.Nodes(0).Expand()

        'Redisplay the root node.
        oTreeNodeVariable = tvUHMITags.Nodes(0)
        oTreeViewEventArgs = New TreeViewEventArgs(oTreeNodeVariable)
        tvUHMITags_AfterSelect(Nothing, oTreeViewEventArgs)
        oHighPrecisionTimer.Stop()
        Console.WriteLine("Clearing Search " & oHighPrecisionTimer.Duration * 1000 & " ms")
    End Sub
#End Region

#End Region

#Region " Tree mouse handling "

    Private Sub tvUHMITags_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvUHMITags.MouseClick
    End Sub

    Private Sub tvUHMITags_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvUHMITags.MouseDown
    End Sub

    Private Sub tvUHMITags_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvUHMITags.BeforeSelect
    End Sub

    Private Sub tvUHMITags_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvUHMITags.MouseMove
    End Sub

#End Region

#End Region

End Class
