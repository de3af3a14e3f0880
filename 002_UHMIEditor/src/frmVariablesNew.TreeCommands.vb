' Tree-node command handlers for editing the variables (tag) hierarchy, where each
' TreeNodeVariable node mirrors one row of the "Variables" table in the form's dataset. Each
' handler changes the bound DataRow, pushes it through the form's SqlDataAdapter, calls
' AcceptChanges and sets bDatabaseChanged, so the database is written on each command rather than
' later. Under a parent, group nodes are kept ahead of variable nodes, and groups carry a Double
' SortOrder that adding, moving and swapping maintain. While a search filter is active, the
' visible tree holds filtered copies and each visible node reaches its full-tree counterpart
' through oOriginalTreeNode, so adding, moving, saving and deleting touch both trees. New groups
' are also registered in oGroupList as GroupListItem entries, the kind MoveTo receives as its
' target and RecursiveDelete prunes.
Option Explicit On

Imports FendaToCommon.CommonGlobal
Imports System.Data.SqlClient
Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Menus

Partial Public Class frmVariablesNew
    Inherits System.Windows.Forms.Form

#Region "Private Enumerations"
    ''' <summary>
    ''' These numbers are written to and compared against the "Type" column of Variables rows, so
    ''' changing them changes how stored rows are read.
    ''' </summary>
    Private Enum VariableRecordType
        VariableRoot = 2
        VariableGroup = 1
        Variable = 0
    End Enum
#End Region

#Region "Private Classes"
    Partial Private Class TreeNodeVariable
        Inherits TreeNode

#Region "Public Variables"
#End Region 'Public Variables

#Region "Standard Tree View Menu Handlers"
        ''' <summary>
        ''' Adds a child group under this node, after the last leading group child and before the
        ''' first variable child. Its SortOrder is one past that last group: children with
        ''' SortOrders 0, 1, 2 followed by variables give the new group 3, and a node with no group
        ''' children gives 0.
        ''' </summary>
        Public Sub AddVariableGroup(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim oNewNode As New TreeNodeVariable
            Dim oLastSiblingVariableGroup As TreeNodeVariable = Nothing
            Dim fdSortOrder As Double
            ' Only the leading run of groups is scanned; the loop stops at the first non-group
            ' child because groups are kept ahead of variables.
            For i As Integer = 0 To Nodes.Count - 1
                Dim oVariableGroupTreeNode As TreeNodeVariable = DirectCast(Nodes(i), TreeNodeVariable)
                If oVariableGroupTreeNode.eType = VariableRecordType.VariableGroup Then
                    oLastSiblingVariableGroup = oVariableGroupTreeNode
                Else
                    Exit For
                End If
            Next

            If oLastSiblingVariableGroup Is Nothing Then
                fdSortOrder = 0
            Else
                fdSortOrder = oLastSiblingVariableGroup.fdSortOrder + 1
            End If

            oNewNode.Text = "NewGroup"
            oNewNode.nParent = nId
            oNewNode.fdSortOrder = fdSortOrder
            oNewNode.eType = VariableRecordType.VariableGroup

            Dim oDataRow As DataRow = oMe.dsUHMITags.Tables("Variables").NewRow
            oDataRow.Item("Name") = oNewNode.Text
            oDataRow.Item("Parent") = oNewNode.nParent
            oDataRow.Item("Type") = oNewNode.eType
            oDataRow.Item("ServerId") = gnServerId
            oDataRow.Item("SortOrder") = fdSortOrder
            oDataRow.Item("ScaleFactor") = 1
            oDataRow.Item("ScaleOffset") = 0
            oDataRow.Item("Unresolved") = 0
            ' The default data type is resolved lazily: the first time, the "Int16" entry is
            ' looked up in cboDataType and its id cached in nDefaultDataTypeId; if no entry has
            ' that name the value stays -1 and is written as is.
            If oMe.nDefaultDataTypeId = -1 Then
                For i As Integer = 0 To oMe.cboDataType.Items.Count - 1
                    If DirectCast(oMe.cboDataType.Items(i), FendaToCommon.ListItemWithId).Name = "Int16" Then
                        oMe.nDefaultDataTypeId = DirectCast(oMe.cboDataType.Items(i), FendaToCommon.ListItemWithId).ItemData            'Store the id for the 16 bit signed integer data type
                        Exit For
                    End If
                Next i
            End If
            oDataRow.Item("DataTypeId") = oMe.nDefaultDataTypeId

            oMe.dsUHMITags.Tables("Variables").Rows.Add(oDataRow)
            ' The row is written to the database at once; AcceptChanges then marks all pending
            ' dataset changes as unchanged, so later Update calls do not send them again.
            oMe.oSqlDataAdapter.Update(oMe.dsUHMITags, "Variables")
            oMe.dsUHMITags.AcceptChanges()
            oMe.bDatabaseChanged = True

            ' Id is read only after the Update, so the node takes whatever key the row holds once
            ' the insert has gone through.
            oNewNode.nId = CInt(oDataRow.Item("Id"))
            oNewNode.oDataRow = oDataRow

            ' With a search active, the real node goes into the full tree under this node's
            ' counterpart, and the filtered tree only gets a clone if the name passes the filter.
            If oMe.bSearchActive = True Then
                If oOriginalTreeNode.Nodes.Count > 0 Then
                    Dim oInsertNode As TreeNodeVariable = Nothing
                    For i As Integer = 0 To oOriginalTreeNode.Nodes.Count - 1
                        Dim oVariablTreeNode As TreeNodeVariable = DirectCast(oOriginalTreeNode.Nodes(i), TreeNodeVariable)
                        If oVariablTreeNode.eType = VariableRecordType.Variable Then
                            oInsertNode = oVariablTreeNode
                            Exit For
                        End If
                    Next
                    If oInsertNode Is Nothing Then
                        ' With no variable children the new group goes after the last child, which
                        ' is an append; otherwise it is inserted just before the first variable,
                        ' keeping groups ahead of variables.
                        oOriginalTreeNode.Nodes.Insert(oOriginalTreeNode.Nodes(oOriginalTreeNode.Nodes.Count - 1).Index + 1, oNewNode)
                    Else
                        oOriginalTreeNode.Nodes.Insert(oInsertNode.Index, oNewNode)
                    End If
                Else
                    oOriginalTreeNode.Nodes.Add(oNewNode)
                End If

                ' The filter is a case-insensitive substring test: InStr returns 0 when the
                ' lowercased search text does not occur in the lowercased name, so "NewGroup"
                ' matches a search for "group" but not for "tag".
                If InStr(LCase(oNewNode.Text), LCase(oMe.txtSearch.Text)) > 0 Then
                    Dim oVariableNodeCopy As TreeNodeVariable = DirectCast(oNewNode.Clone, TreeNodeVariable)
                    If Nodes.Count > 0 Then
                        Dim oInsertNode As TreeNodeVariable = Nothing
                        For i As Integer = 0 To Nodes.Count - 1
                            Dim oVariablTreeNode As TreeNodeVariable = DirectCast(Nodes(i), TreeNodeVariable)
                            If oVariablTreeNode.eType = VariableRecordType.Variable Then
                                oInsertNode = oVariablTreeNode
                                Exit For
                            End If
                        Next
                        If oInsertNode Is Nothing Then
                            Nodes.Insert(Nodes(Nodes.Count - 1).Index + 1, oVariableNodeCopy)
                        Else
                            Nodes.Insert(oInsertNode.Index, oVariableNodeCopy)
                        End If
                    Else
                        Nodes.Add(oVariableNodeCopy)
                    End If
                Else
                    Call MsgBox("You just added a group that is not visible because it fails your search filter.  Clear the filter to see the group.")
                End If
            Else

                If Nodes.Count > 0 Then
                    Dim oInsertNode As TreeNodeVariable = Nothing
                    For i As Integer = 0 To Nodes.Count - 1
                        Dim oVariablTreeNode As TreeNodeVariable = DirectCast(Nodes(i), TreeNodeVariable)
                        If oVariablTreeNode.eType = VariableRecordType.Variable Then
                            oInsertNode = oVariablTreeNode
                            Exit For
                        End If
                    Next
                    If oInsertNode Is Nothing Then
                        Nodes.Insert(Nodes(Nodes.Count - 1).Index + 1, oNewNode)
                    Else
                        Nodes.Insert(oInsertNode.Index, oNewNode)
                    End If
                Else
                    Nodes.Add(oNewNode)
                End If
            End If

            ' The entry points at oNewNode, the full-tree node, not at the filtered clone.
            Dim oNewGroupListItem As New GroupListItem
            oNewGroupListItem.Id = oNewNode.nId
            oNewGroupListItem.Text = oNewNode.Text
            oNewGroupListItem.oTreeNode = oNewNode
            oMe.oGroupList.Add(oNewGroupListItem)
        End Sub

        ''' <summary>
        ''' Swaps two sibling nodes under this node's parent in the tree and exchanges their
        ''' SortOrder values, then writes both rows. If either node is Nothing, for example no
        ''' previous or next sibling, it does nothing.
        ''' </summary>
        Public Sub SwapVariableGroupNodes(ByVal oN1 As TreeNodeVariable, ByVal oN2 As TreeNodeVariable)
            If oN1 Is Nothing Or oN2 Is Nothing Then Exit Sub

            Dim nPosn1 As Integer = oN1.Index
            Dim nPosn2 As Integer = oN2.Index
            Dim oParent As TreeNodeVariable = DirectCast(Parent, TreeNodeVariable)
            Dim fdStoredSortOrder As Double

            If nPosn1 > nPosn2 Then

                ' Exchanging equal orders would change nothing, so the upper node's value is
                ' lowered first: to the midpoint with its previous sibling, or with no previous
                ' sibling to -1 when it is 0 and otherwise to half its value. Example: both 3 with
                ' a previous sibling at 2 gives 2.5, and after the exchange below the node moved
                ' up holds 2.5 and sorts first.
                If oN1.fdSortOrder = oN2.fdSortOrder Then
                    If Not oN2.PrevNode Is Nothing Then
                        Dim oPrevNode As TreeNodeVariable = DirectCast(oN2.PrevNode, TreeNodeVariable)
                        oN2.fdSortOrder = (oPrevNode.fdSortOrder + oN2.fdSortOrder) / 2
                    Else
                        'If we are this far then oN1 and oN2 are the same type of nodes.  We must be dealing with the second node (not
                        'node 0)
                        If oN2.fdSortOrder = 0 Then
                            oN2.fdSortOrder = -1
                        Else
                            oN2.fdSortOrder /= 2
                        End If
                    End If
                End If

                ' The higher index is removed first so the lower index still points at the right
                ' node; the node from the higher position is then inserted at the lower one, and
                ' the other back at the higher one. Example: positions 3 and 2 remove 3, then 2,
                ' insert oN1 at 2 and oN2 at 3.
                oParent.Nodes.RemoveAt(nPosn1)
                oParent.Nodes.RemoveAt(nPosn2)
                oParent.Nodes.Insert(nPosn2, oN1)
                oParent.Nodes.Insert(nPosn1, oN2)
            Else 'nPosn1 < nPosn2

                If oN1.fdSortOrder = oN2.fdSortOrder Then
                    If Not oN1.PrevNode Is Nothing Then
                        Dim oPrevNode As TreeNodeVariable = DirectCast(oN1.PrevNode, TreeNodeVariable)
                        oN1.fdSortOrder = (oPrevNode.fdSortOrder + oN1.fdSortOrder) / 2
                    Else
                        'If we are this far then oN1 and oN2 are the same type of nodes.  We must be dealing with the second node (not
                        'node 0)
                        If oN1.fdSortOrder = 0 Then
                            oN1.fdSortOrder = -1
                        Else
                            oN1.fdSortOrder /= 2
                        End If
                    End If
                End If

                ' The same sequence mirrored for oN1 above oN2: remove the higher position nPosn2
                ' first, then put each node at the other's position.
                oParent.Nodes.RemoveAt(nPosn2)
                oParent.Nodes.RemoveAt(nPosn1)
                oParent.Nodes.Insert(nPosn1, oN2)
                oParent.Nodes.Insert(nPosn2, oN1)
            End If

            oN1.TreeView.SelectedNode = oN1

            'Swap the sort order values
            fdStoredSortOrder = oN1.fdSortOrder
            oN1.fdSortOrder = oN2.fdSortOrder
            oN2.fdSortOrder = fdStoredSortOrder

            ' Only SortOrder is stored for the swap; the tree positions themselves are not written
            ' anywhere here, and both rows go out in one Update call.
            oN1.oDataRow.Item("SortOrder") = oN1.fdSortOrder
            oN2.oDataRow.Item("SortOrder") = oN2.fdSortOrder
            oMe.oSqlDataAdapter.Update(oMe.dsUHMITags, "Variables")
            oMe.dsUHMITags.AcceptChanges()
            oMe.bDatabaseChanged = True
        End Sub

        ''' <summary>
        ''' Moves this node one place up by swapping with its previous sibling; on the first child
        ''' PrevNode is Nothing and the swap is skipped.
        ''' </summary>
        Public Sub MoveUp(ByVal sender As Object, ByVal e As System.EventArgs)
            SwapVariableGroupNodes(Me, DirectCast(PrevNode, TreeNodeVariable))
        End Sub

        ''' <summary>
        ''' Mirror of MoveUp using the next sibling; on the last child nothing happens.
        ''' </summary>
        Public Sub MoveDown(ByVal sender As Object, ByVal e As System.EventArgs)
            SwapVariableGroupNodes(Me, DirectCast(NextNode, TreeNodeVariable))
        End Sub

        ''' <summary>
        ''' Adds a child variable under this node. No SortOrder is set, and the node is appended
        ''' after all existing children so variables stay after groups.
        ''' </summary>
        Public Sub AddVariable(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim oNewNode As New TreeNodeVariable
            oNewNode.Text = "NewVariable"
            oNewNode.nParent = nId
            oNewNode.eType = VariableRecordType.Variable

            Dim oDataRow As DataRow = oMe.dsUHMITags.Tables("Variables").NewRow
            oDataRow.Item("Name") = oNewNode.Text
            oDataRow.Item("Parent") = oNewNode.nParent
            oDataRow.Item("Type") = oNewNode.eType
            oDataRow.Item("ServerId") = gnServerId
            oDataRow.Item("ScaleFactor") = 1
            oDataRow.Item("ScaleOffset") = 0
            oDataRow.Item("Unresolved") = 0
            ' -1 means no default trend, in which case TrendId is left unset in the new row.
            If nAddVariableDefaultTrendId <> -1 Then
                oDataRow.Item("TrendId") = nAddVariableDefaultTrendId
            End If
            oDataRow.Item("InputOutput") = 0
            If oMe.nDefaultDataTypeId = -1 Then
                For i As Integer = 0 To oMe.cboDataType.Items.Count - 1
                    If DirectCast(oMe.cboDataType.Items(i), FendaToCommon.ListItemWithId).Name = "Int16" Then
                        oMe.nDefaultDataTypeId = DirectCast(oMe.cboDataType.Items(i), FendaToCommon.ListItemWithId).ItemData            'Store the id for the 16 bit signed integer data type
                        Exit For
                    End If
                Next i
            End If
            oDataRow.Item("DataTypeId") = oMe.nDefaultDataTypeId


            oMe.dsUHMITags.Tables("Variables").Rows.Add(oDataRow)
            oMe.oSqlDataAdapter.Update(oMe.dsUHMITags, "Variables")
            oMe.dsUHMITags.AcceptChanges()
            oMe.bDatabaseChanged = True

            oNewNode.nId = CInt(oDataRow.Item("Id"))
            oNewNode.oDataRow = oDataRow

            ' Under a search the full-tree counterpart gets the real node; the filtered tree only
            ' shows a clone when "NewVariable" contains the search text, by the same
            ' case-insensitive test as AddVariableGroup.
            If oMe.bSearchActive = True Then
                oOriginalTreeNode.Nodes.Add(oNewNode)

                If InStr(LCase(oNewNode.Text), LCase(oMe.txtSearch.Text)) > 0 Then
                    Dim oVariableNodeCopy As TreeNodeVariable = DirectCast(oNewNode.Clone, TreeNodeVariable)
                    Nodes.Add(oVariableNodeCopy)
                Else
                    Call MsgBox("You just added a new tag that is not visible because it fails your search filter.  Clear the filter to see the tag.")
                End If
            Else
                Nodes.Add(oNewNode)
            End If

        End Sub

        ''' <summary>
        ''' Copies the editor controls into this variable's DataRow and writes the table; it does
        ''' nothing in read-only mode or for group and root nodes. Each combo box read below must
        ''' have a selected item, since .ItemData on a Nothing SelectedItem would throw.
        ''' </summary>
        Public Sub Save()
            If oMe.m_bReadOnly Then Exit Sub

            If eType = VariableRecordType.Variable Then
                ' A row already marked Deleted cannot be edited, so the field copying is skipped,
                ' though the Update below still runs.
                If oDataRow.RowState <> DataRowState.Deleted Then
                    ' The new name goes to the current visible node and, under a search, to its
                    ' full-tree counterpart, so both trees show the same text.
                    oDataRow.Item("Name") = oMe.txtVariableName.Text
                    If oMe.oTreeNodeVariableCurrent IsNot Nothing Then
                        oMe.oTreeNodeVariableCurrent.Text = oMe.txtVariableName.Text
                        If oMe.bSearchActive = True Then
                            oMe.oTreeNodeVariableCurrent.oOriginalTreeNode.Text = oMe.txtVariableName.Text
                        End If
                    End If
                    oDataRow.Item("Description") = oMe.txtDescription.Text
                    oDataRow.Item("Units") = oMe.txtUnits.Text
                    ' The raw text is assigned and the DataRow converts it to each column's data
                    ' type, so text that does not convert raises an exception here.
                    oDataRow.Item("ScaleFactor") = oMe.txtScaleFactor.Text
                    oDataRow.Item("ScaleOffset") = oMe.txtScaleOffset.Text
                    oDataRow.Item("UserItem1") = oMe.txtUserItem1.Text
                    oDataRow.Item("UserItem2") = oMe.txtUserItem2.Text
                    oDataRow.Item("ByteOffset") = oMe.txtByteOffset.Text
                    oDataRow.Item("BitOffset") = oMe.txtBitOffset.Text

                    ' The mask is rebuilt only while the list is enabled, otherwise the stored
                    ' value is kept. Each checked item adds 2 raised to its Id, so checked Ids 0
                    ' and 3 give 1 + 8 = 9.
                    If oMe.chkEventClass.Enabled Then
                        Dim nEventClassMask As Integer = 0
                        For Each oValueIdItem As FendaToCommon.CommonGlobal.ValueIdComboBoxItem In oMe.chkEventClass.CheckedItems
                            nEventClassMask = CInt(nEventClassMask + 2 ^ CDbl(oValueIdItem.Id))
                        Next
                        oDataRow.Item("EventClassMask") = nEventClassMask
                    End If

                    oDataRow.Item("Alias") = oMe.txtAlias.Text
                    oDataRow.Item("EventText") = oMe.txtEventText.Text
                    ' When m_bIncludesEventFlags is set, EventFlags is rebuilt from zero out of
                    ' the two check boxes, so no other bits of the stored value survive.
                    If oMe.m_bIncludesEventFlags Then
                        Dim nEventFlags As Integer = 0
                        If oMe.chkDisplay.Checked = True Then
                            nEventFlags = CInt(nEventFlags + 2 ^ nVisibleBitNumber)
                        End If
                        If oMe.chkSQLEvent.Checked = True Then
                            nEventFlags = CInt(nEventFlags + 2 ^ nSQLEventBitNumber)
                        End If
                        oDataRow.Item("EventFlags") = nEventFlags
                    End If

                    Dim nTrendId As Integer = DirectCast(oMe.cboTrend.SelectedItem, FendaToCommon.ListItemWithId).ItemData
                    Dim nMessageId As Integer = DirectCast(oMe.cboMessage.SelectedItem, FendaToCommon.ListItemWithId).ItemData
                    Dim nEventCategoryId As Integer = DirectCast(oMe.cboEventCategory.SelectedItem, FendaToCommon.ListItemWithId).ItemData
                    Dim nDataTypeId As Integer = DirectCast(oMe.cboDataType.SelectedItem, FendaToCommon.ListItemWithId).ItemData
                    Dim nInputOutput As Integer = DirectCast(oMe.cboInputOutput.SelectedItem, FendaToCommon.ListItemWithId).ItemData
                    oDataRow.Item("InputOutput") = nInputOutput

                    Dim oValue As Object
                    ' An ItemData of 0 means no selection and is stored as DBNull; any other id is
                    ' stored as is. The same rule applies to the message, event category and data
                    ' type below.
                    If nTrendId = 0 Then
                        oValue = Convert.DBNull
                    Else
                        oValue = nTrendId
                    End If
                    oDataRow.Item("TrendId") = oValue
                    If nMessageId = 0 Then
                        oValue = Convert.DBNull
                    Else
                        oValue = nMessageId
                    End If
                    oDataRow.Item("MessageId") = oValue

                    If nEventCategoryId = 0 Then
                        oValue = Convert.DBNull
                    Else
                        oValue = nEventCategoryId
                    End If
                    oDataRow.Item("EventCategoryId") = oValue

                    If nDataTypeId = 0 Then
                        oValue = Convert.DBNull
                    Else
                        oValue = nDataTypeId
                    End If
                    oDataRow.Item("DataTypeId") = oValue

                    ' A null Flags value is built from scratch by adding powers of two: the output
                    ' bit when InputOutput is nonzero, plus one bit for each checked swap option.
                    If IsDBNull(oDataRow.Item("Flags")) = True Then
                        If nInputOutput = 0 Then
                            oDataRow.Item("Flags") = 0
                        Else
                            oDataRow.Item("Flags") = 2 ^ nOutputBitNumber
                        End If
                        If oMe.chkSwapBytes.Checked = True Then
                            oDataRow.Item("Flags") += 2 ^ nSwapBytesBitNumber
                        End If
                        If oMe.chkSwapWords.Checked = True Then
                            oDataRow.Item("Flags") += 2 ^ nSwapWordsBitNumber
                        End If
                        If oMe.chkSwapLongWords.Checked = True Then
                            oDataRow.Item("Flags") += 2 ^ nSwapLongWordsBitNumber
                        End If
                    Else
                        ' An existing Flags value is edited bit by bit with SetBit and ClearBit,
                        ' so bits not handled here keep their stored state.
                        If nInputOutput = 0 Then
                            oDataRow.Item("Flags") = ClearBit(CInt(oDataRow.Item("Flags")), nOutputBitNumber)
                        Else
                            oDataRow.Item("Flags") = SetBit(CInt(oDataRow.Item("Flags")), nOutputBitNumber)
                        End If
                        If oMe.chkSwapBytes.Checked = True Then
                            oDataRow.Item("Flags") = SetBit(CInt(oDataRow.Item("Flags")), nSwapBytesBitNumber)
                        Else
                            oDataRow.Item("Flags") = ClearBit(CInt(oDataRow.Item("Flags")), nSwapBytesBitNumber)
                        End If
                        If oMe.chkSwapWords.Checked = True Then
                            oDataRow.Item("Flags") = SetBit(CInt(oDataRow.Item("Flags")), nSwapWordsBitNumber)
                        Else
                            oDataRow.Item("Flags") = ClearBit(CInt(oDataRow.Item("Flags")), nSwapWordsBitNumber)
                        End If
                        If oMe.chkSwapLongWords.Checked = True Then
                            oDataRow.Item("Flags") = SetBit(CInt(oDataRow.Item("Flags")), nSwapLongWordsBitNumber)
                        Else
                            oDataRow.Item("Flags") = ClearBit(CInt(oDataRow.Item("Flags")), nSwapLongWordsBitNumber)
                        End If
                    End If

                End If

                ' The Update runs on every variable save, including when the row was already
                ' marked Deleted, so a pending delete is sent here too.
                oMe.oSqlDataAdapter.Update(oMe.dsUHMITags, "Variables")
                oMe.dsUHMITags.AcceptChanges()
                oMe.bDatabaseChanged = True
            End If

        End Sub
#End Region 'Standard Tree View Menu Handlers

#Region "Class Specific Menu Event Handlers"
        ''' <summary>
        ''' Moves this node under the group carried in the clicked MenuCommand's Tag (a
        ''' GroupListItem) and updates the row's Parent. A variable is appended after all the
        ''' target's children; a group goes after the target's last leading group, with SortOrder
        ''' one past it, and before its first variable.
        ''' </summary>
        Public Sub MoveTo(ByVal sender As Object, ByVal e As EventArgs)
            Dim oMenuCommand As MenuCommand
            oMenuCommand = DirectCast(sender, MenuCommand)
            Dim oGroupListItem As GroupListItem = DirectCast(oMenuCommand.Tag, GroupListItem)
            nParent = oGroupListItem.Id
            oDataRow.Item("Parent") = nParent

            ' The node is detached from its old parent before it is added to the target. While a
            ' search is active the full-tree counterpart is the node that is moved.
            DirectCast(Parent, TreeNodeVariable).Nodes.RemoveAt(Index)
            Dim oMoveNode As TreeNodeVariable = Me
            ' Under a search the visible node stays detached and is not re-added; its full-tree
            ' counterpart takes the new parent, is removed from its old place and is the node
            ' inserted into the target.
            If oMe.bSearchActive Then
                oMoveNode = oOriginalTreeNode
                oMoveNode.nParent = nParent
                oMoveNode.Remove()
            End If

            If eType = VariableRecordType.Variable Then
                oGroupListItem.oTreeNode.Nodes.Add(oMoveNode)
            Else
                Dim fdNewNodeSortOrder As Double
                'Add the treenode as the last VariableGroup type node.  There may be Variable type nodes after it
                Dim oLastSiblingVariableGroup As TreeNodeVariable = Nothing
                For i As Integer = 0 To oGroupListItem.oTreeNode.Nodes.Count - 1
                    Dim oVariableGroupTreeNode As TreeNodeVariable = DirectCast(oGroupListItem.oTreeNode.Nodes(i), TreeNodeVariable)
                    If oVariableGroupTreeNode.eType = VariableRecordType.VariableGroup Then
                        oLastSiblingVariableGroup = oVariableGroupTreeNode
                    Else
                        Exit For
                    End If
                Next i

                If oLastSiblingVariableGroup Is Nothing Then
                    fdNewNodeSortOrder = 0
                Else
                    fdNewNodeSortOrder = oLastSiblingVariableGroup.fdSortOrder + 1
                End If

                ' Both this node and the node being inserted get the new order, which matters when
                ' they differ, as under a search.
                fdSortOrder = fdNewNodeSortOrder
                oMoveNode.fdSortOrder = fdNewNodeSortOrder
                oDataRow.Item("SortOrder") = fdNewNodeSortOrder

                If oGroupListItem.oTreeNode.Nodes.Count > 0 Then
                    Dim oInsertNode As TreeNodeVariable = Nothing
                    For i As Integer = 0 To oGroupListItem.oTreeNode.Nodes.Count - 1
                        Dim oVariablTreeNode As TreeNodeVariable = DirectCast(oGroupListItem.oTreeNode.Nodes(i), TreeNodeVariable)
                        If oVariablTreeNode.eType = VariableRecordType.Variable Then
                            oInsertNode = oVariablTreeNode
                            Exit For
                        End If
                    Next
                    If oInsertNode Is Nothing Then
                        ' With no variable children in the target the group is appended; otherwise
                        ' inserting at the first variable keeps groups ahead of variables.
                        oGroupListItem.oTreeNode.Nodes.Insert(oGroupListItem.oTreeNode.Nodes(oGroupListItem.oTreeNode.Nodes.Count - 1).Index + 1, oMoveNode)
                    Else
                        oGroupListItem.oTreeNode.Nodes.Insert(oInsertNode.Index, oMoveNode)
                    End If
                Else
                    oGroupListItem.oTreeNode.Nodes.Add(oMoveNode)
                End If

            End If

            ' Expands parents and scrolls so this node can be seen after the move.
            EnsureVisible()

            oMe.oSqlDataAdapter.Update(oMe.dsUHMITags, "Variables")
            oMe.dsUHMITags.AcceptChanges()
            oMe.bDatabaseChanged = True

        End Sub

        ''' <summary>
        ''' Starts in-place label editing of this node; WinForms throws InvalidOperationException if
        ''' the TreeView's LabelEdit is off.
        ''' </summary>
        Public Sub Rename(ByVal sender As Object, ByVal e As EventArgs)
            BeginEdit()
        End Sub

        ''' <summary>
        ''' Marks the given row and every row below it as deleted, descendants before the row
        ''' itself, and drops the row's entry from oGroupList. Rows are only marked here; the
        ''' caller's Update sends the deletes.
        ''' </summary>
        Private Sub RecursiveDelete(ByVal oDataRow As DataRow)
            Dim oDataRows() As DataRow
            Dim oTempDataRow As DataRow
            Dim strFilter As String

            ' Children are found by filtering the in-memory table on the parent column, e.g.
            ' "[parent]=12" for the group with Id 12.
            strFilter = "[parent]=" & CStr(oDataRow.Item("Id"))

            oDataRows = oMe.dsUHMITags.Tables("Variables").Select(strFilter)

            If oDataRows.Length <> 0 Then
                For Each oTempDataRow In oDataRows
                    ' The test reads the type of the row passed in, not the child's; called on a
                    ' group, every child is therefore recursed into, and a variable child, having
                    ' no rows under it, is simply deleted by that call.
                    If oDataRow.Item("Type") = VariableRecordType.VariableGroup Then
                        RecursiveDelete(oTempDataRow)
                    Else
                        oTempDataRow.Delete()
                    End If
                Next
            End If

            ' Removing from oGroupList inside For Each does not fail only because the loop exits
            ' right after, before the enumerator advances.
            For Each oGroupListItem As GroupListItem In oMe.oGroupList
                If oGroupListItem.Id = oDataRow.Item("Id") Then
                    oMe.oGroupList.Remove(oGroupListItem)
                    Exit For
                End If
            Next

            oDataRow.Delete()
        End Sub

        ''' <summary>
        ''' After confirmation, deletes this node with its row or, for a group, the rows of its
        ''' whole subtree. A VariableRoot node deletes no row, but its node is still removed.
        ''' </summary>
        Public Sub Delete(ByVal sender As Object, ByVal e As EventArgs)
            Dim strToBeDeleted As String
            ' Under a search the filtered node can show no children while its full-tree
            ' counterpart has some, so both are counted and the stronger warning is given;
            ' GetNodeCount(False) counts direct children only.
            If GetNodeCount(False) > 0 Or (oMe.bSearchActive AndAlso oOriginalTreeNode.GetNodeCount(False) > 0) Then
                If oMe.bSearchActive Then
                    strToBeDeleted = "This item has children.  Since there is a search active, it is possible that you CANNOT see all the nodes.  Delete this item and all children even if not visible?  (NOT RECOMMENDED)"
                Else
                    strToBeDeleted = "This item has children.  Delete this item and all children?"
                End If
                ' The empty Yes branch just continues; any other answer leaves without changing
                ' anything.
                If MsgBox(strToBeDeleted, vbYesNo) = vbYes Then
                Else
                    Exit Sub
                End If
            Else
                strToBeDeleted = "Delete the item labled '" & Me.Text & "'? Are you sure?"
                If MsgBox(strToBeDeleted, vbYesNo) = vbYes Then
                Else
                    Exit Sub
                End If
            End If

            If eType = VariableRecordType.Variable Then
                oDataRow.Delete()
            ElseIf eType = VariableRecordType.VariableGroup Then
                RecursiveDelete(oDataRow)
            End If

            ' The visible node and, under a search, its full-tree counterpart both leave the trees
            ' before the deletions are written.
            Remove()
            If oMe.bSearchActive Then
                oOriginalTreeNode.Remove()
            End If
            oMe.oSqlDataAdapter.Update(oMe.dsUHMITags, "Variables")
            oMe.dsUHMITags.AcceptChanges()
            oMe.bDatabaseChanged = True

        End Sub

#End Region 'Class Specific Menu Event Handlers

    End Class
#End Region

End Class
