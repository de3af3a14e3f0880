' Edits the permissive tree of the current server: top-level screen nodes from PermissiveScreens,
' each holding a nested tree of Permissives rows, plus a grid of PermissiveStates for the selected
' permissive and a searchable, draggable tree of Variables. The load handler reads everything for
' gnServerId into datasets and builds both trees, and the nested node class then carries out the
' right-click actions (add, move, delete), writing each change straight to the database as SQL. A
' left-click saves the previously selected node from the editor controls before loading the
' clicked node into them, and the state rows are flushed through their adapter during that save.
' Siblings are ordered by a Double SortOrder, with new or moved items placed at midpoints between
' neighbours. The shared oMe reference is how node instances reach the form's controls and state
' dataset.
Imports System.Data.SqlClient
Imports Crownwood.DotNetMagic.Common
Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Docking
Imports Crownwood.DotNetMagic.Menus
Imports FendaToCommon

Public Class frmPermissives
    ''' <summary>
    ''' A tree node carrying one screen or one permissive record; eType decides which table nId
    ''' refers to and which SQL each action builds, and all actions work on this node and its
    ''' neighbours in the owning TreeView.
    ''' </summary>
    Private Class TreeNodePermissive
        Inherits TreeNode
        ''' <summary>
        ''' Database Id of the row in PermissiveScreens or Permissives, depending on eType; for a
        ''' screen node nScreenId is set to this same value.
        ''' </summary>
        Public nId As Integer
        ''' <summary>
        ''' Id of the parent permissive, or 0 for a permissive sitting directly under its screen
        ''' node; BuildPermissiveList filters on exactly these values.
        ''' </summary>
        Public nParentId As Integer
        Public nScreenId As Integer
        Public eType As PermissiveRecordType
        Public sUserHelp As String
        Public sMaintenanceHelp As String
        Public sExternalHelpLocation As String
        Public bIsBlank As Boolean
        Public bIsHeader As Boolean
        Public bExternalHelp As Boolean
        ''' <summary>
        ''' Position among siblings; moves and inserts average neighbouring values, so fractional
        ''' numbers such as 1.5 are normal here and are written back through SqlNumber.
        ''' </summary>
        Public fdSortOrder As Double
        Public oFeedbackStates As CaptionFeedbackStateItemCollection

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Exchanges two adjacent top-level screen nodes, both in the tree and in their SortOrder
        ''' values, then writes both values to PermissiveScreens in one batch. oN1 is the node being
        ''' moved and oN2 the neighbour it trades places with.
        ''' </summary>
        Public Sub SwapScreenNodes(ByVal oN1 As TreeNodePermissive, ByVal oN2 As TreeNodePermissive)
            Dim fTemp As Double
            Dim nIndex1 As Integer
            Dim nIndex2 As Integer
            Dim oTreeView As TreeView
            Dim oTreeNodePermissive As TreeNodePermissive
            Dim sSQL As String

            ' MoveUp and MoveDown pass PrevNode or NextNode, which is Nothing at either end of the
            ' list, so moving the first node up or the last node down does nothing.
            If oN1 Is Nothing Or oN2 Is Nothing Then
                Exit Sub
            End If
            nIndex1 = oN1.Index
            nIndex2 = oN2.Index
            oTreeView = Me.TreeView
            ' A larger index for oN1 means it is moving up past oN2; otherwise it is moving down.
            If nIndex1 > nIndex2 Then
                'Going Up
                If oN1.fdSortOrder = oN2.fdSortOrder Then
                    If oN2.PrevNode IsNot Nothing Then
                        oTreeNodePermissive = CType(oN2.PrevNode, TreeNodePermissive)
                        oN2.fdSortOrder = (oTreeNodePermissive.fdSortOrder + oN2.fdSortOrder) / 2
                        ' No value fits between equal neighbours, so the screens are renumbered
                        ' in tree order first.
                        If oN2.fdSortOrder = oN1.fdSortOrder Then RenumberScreens(oTreeView)
                    Else
                        ' With no predecessor the upper node is the first screen, so its value is
                        ' lowered on its own: 0 becomes -1, and any other value is halved, so 4
                        ' becomes 2.
                        If oN2.fdSortOrder = 0 Then
                            oN2.fdSortOrder = -1
                        Else
                            oN2.fdSortOrder /= 2
                        End If
                    End If
                End If
                ' oN1 sits at the higher index, so it is removed first to keep nIndex2 valid.
                ' Reinserting oN1 at nIndex2 and then oN2 at nIndex1 leaves the two nodes in
                ' exchanged slots.
                oTreeView.Nodes.RemoveAt(nIndex1)
                oTreeView.Nodes.RemoveAt(nIndex2)
                oTreeView.Nodes.Insert(nIndex2, oN1)
                oTreeView.Nodes.Insert(nIndex1, oN2)
            Else
                'Going Down
                If oN1.fdSortOrder = oN2.fdSortOrder Then
                    ' Moving down, oN1 is the upper node, so it is the one lowered to break a tie,
                    ' in the same way as oN2 above.
                    If oN1.PrevNode IsNot Nothing Then
                        oTreeNodePermissive = CType(oN1.PrevNode, TreeNodePermissive)
                        oN1.fdSortOrder = (oTreeNodePermissive.fdSortOrder + oN1.fdSortOrder) / 2
                        If oN1.fdSortOrder = oN2.fdSortOrder Then RenumberScreens(oTreeView)
                    Else
                        If oN1.fdSortOrder = 0 Then
                            oN1.fdSortOrder = -1
                        Else
                            oN1.fdSortOrder /= 2
                        End If
                    End If
                End If
                ' Here nIndex2 is the higher index, so it is removed first, and oN2 is put back
                ' into the lower slot before oN1 goes into the higher one.
                oTreeView.Nodes.RemoveAt(nIndex2)
                oTreeView.Nodes.RemoveAt(nIndex1)
                oTreeView.Nodes.Insert(nIndex1, oN2)
                oTreeView.Nodes.Insert(nIndex2, oN1)

            End If
            ' Selecting the moved node keeps the highlight on it at its new position.
            oN1.TreeView.SelectedNode = oN1
            ' The sort values are exchanged after the tree move, so each node ends up with the
            ' value that belonged to its new position. Example: 2 and 3 become 3 and 2.
            fTemp = oN1.fdSortOrder
            oN1.fdSortOrder = oN2.fdSortOrder
            oN2.fdSortOrder = fTemp

            ' Both updates go out as one batch of two statements separated by a semicolon.
            sSQL = ""
            sSQL &= "Update PermissiveScreens Set SortOrder=" & SqlNumber(oN1.fdSortOrder) &
                        " Where Id=" & CStr(oN1.nId)
            sSQL &= ";Update PermissiveScreens Set SortOrder=" & SqlNumber(oN2.fdSortOrder) &
                        " Where Id=" & CStr(oN2.nId)
            ' oMe is the shared form reference, because this nested class has no form instance of
            ' its own. The text box shows the new value of whichever node is current.
            If oMe.oTreeNodePermissiveCurrent IsNot Nothing Then oMe.txtSortOrder.Text = CStr(oMe.oTreeNodePermissiveCurrent.fdSortOrder)
            Call ExecuteSQL(sSQL, gsConnectionString)

        End Sub
        ''' <summary>
        ''' Gives every screen its position in the tree as its sort value.
        ''' </summary>
        Private Shared Sub RenumberScreens(ByVal oTreeView As TreeView)
            ' Each screen gets its index as its new value, in memory and in the table, one
            ' statement per screen. Example: four screens become 0, 1, 2 and 3, so the swap that
            ' follows always exchanges two distinct values.
            For Each oTreeNodeScreen As TreeNodePermissive In oTreeView.Nodes
                oTreeNodeScreen.fdSortOrder = oTreeNodeScreen.Index
                Call ExecuteSQL("Update PermissiveScreens Set SortOrder=" & CStr(oTreeNodeScreen.Index) &
                                " Where Id=" & CStr(oTreeNodeScreen.nId), gsConnectionString)
            Next
        End Sub
        ''' <summary>
        ''' Same exchange as SwapScreenNodes, but for two adjacent permissives under one parent
        ''' node, updating the Permissives table. The tie-break by midpoint or halving is the same,
        ''' but no renumbering follows it.
        ''' </summary>
        Public Sub SwapNodes(ByVal oN1 As TreeNodePermissive, ByVal oN2 As TreeNodePermissive)
            Dim fTemp As Double
            Dim nIndex1 As Integer
            Dim nIndex2 As Integer
            Dim oTreeNodeParent As TreeNodePermissive
            Dim oTreeNodePermissive As TreeNodePermissive
            Dim sSQL As String

            If oN1 Is Nothing Or oN2 Is Nothing Then
                Exit Sub
            End If
            nIndex1 = oN1.Index
            nIndex2 = oN2.Index
            ' Me is the node whose menu command was used, and MoveUp/MoveDown pass it as oN1, so
            ' its parent is the collection holding both nodes. A permissive always sits under a
            ' screen or permissive node, so the cast holds.
            oTreeNodeParent = CType(Me.Parent, TreeNodePermissive)
            If nIndex1 > nIndex2 Then
                'Going Up
                If oN1.fdSortOrder = oN2.fdSortOrder Then
                    ' The Console.WriteLine lines in this method write the sort values to console
                    ' output at each stage and have no effect on the result.
                    Console.WriteLine("oN1.fdSortOrder = oN2.fdSortOrder=" & CStr(oN1.fdSortOrder))
                    If oN2.PrevNode IsNot Nothing Then
                        oTreeNodePermissive = CType(oN2.PrevNode, TreeNodePermissive)
                        oN2.fdSortOrder = (oTreeNodePermissive.fdSortOrder + oN2.fdSortOrder) / 2
                        Console.WriteLine("oN2.fdSortOrder=" & CStr(oN2.fdSortOrder))
                    Else
                        If oN2.fdSortOrder = 0 Then
                            oN2.fdSortOrder = -1
                        Else
                            oN2.fdSortOrder /= 2
                        End If
                    End If
                End If
                Console.WriteLine("Remove: oN1.fdSortOrder=" & CStr(oN1.fdSortOrder) & ",oN2.fdSortOrder=" & CStr(oN2.fdSortOrder))

                ' The higher index is removed first, as in SwapScreenNodes, so the lower index
                ' still points at the other node.
                oTreeNodeParent.Nodes.RemoveAt(nIndex1)
                oTreeNodeParent.Nodes.RemoveAt(nIndex2)

                Console.WriteLine("Before Insert: oN1.fdSortOrder=" & CStr(oN1.fdSortOrder) & ",oN2.fdSortOrder=" & CStr(oN2.fdSortOrder))
                oTreeNodeParent.Nodes.Insert(nIndex2, oN1)
                oTreeNodeParent.Nodes.Insert(nIndex1, oN2)
                Console.WriteLine("After Insert: oN1.fdSortOrder=" & CStr(oN1.fdSortOrder) & ",oN2.fdSortOrder=" & CStr(oN2.fdSortOrder))
            Else
                'Going Down
                If oN1.fdSortOrder = oN2.fdSortOrder Then
                    Console.WriteLine("oN1=" & oN1.Text & ",oN2=" & oN2.Text)
                    Console.WriteLine("oN1.fdSortOrder = oN2.fdSortOrder=" & CStr(oN1.fdSortOrder))
                    If oN1.PrevNode IsNot Nothing Then
                        oTreeNodePermissive = CType(oN1.PrevNode, TreeNodePermissive)
                        oN1.fdSortOrder = (oTreeNodePermissive.fdSortOrder + oN1.fdSortOrder) / 2
                        Console.WriteLine("oN1.fdSortOrder=" & CStr(oN1.fdSortOrder))
                    Else
                        If oN1.fdSortOrder = 0 Then
                            oN1.fdSortOrder = -1
                        Else
                            oN1.fdSortOrder /= 2
                        End If
                    End If
                End If
                Console.WriteLine("Remove: oN1.fdSortOrder=" & CStr(oN1.fdSortOrder) & ",oN2.fdSortOrder=" & CStr(oN2.fdSortOrder))
                oTreeNodeParent.Nodes.RemoveAt(nIndex2)
                oTreeNodeParent.Nodes.RemoveAt(nIndex1)
                Console.WriteLine("Before Insert: oN1.fdSortOrder=" & CStr(oN1.fdSortOrder) & ",oN2.fdSortOrder=" & CStr(oN2.fdSortOrder))
                oTreeNodeParent.Nodes.Insert(nIndex1, oN2)
                oTreeNodeParent.Nodes.Insert(nIndex2, oN1)
                Console.WriteLine("After Insert: oN1.fdSortOrder=" & CStr(oN1.fdSortOrder) & ",oN2.fdSortOrder=" & CStr(oN2.fdSortOrder))
            End If
            ' After the move the values are exchanged and both rows are updated in a single batch,
            ' exactly as for screens.
            oN1.TreeView.SelectedNode = oN1
            fTemp = oN1.fdSortOrder
            oN1.fdSortOrder = oN2.fdSortOrder
            oN2.fdSortOrder = fTemp

            Console.WriteLine("End SwapNodes: oN1.fdSortOrder=" & CStr(oN1.fdSortOrder) & ",oN2.fdSortOrder=" & CStr(oN2.fdSortOrder))
            sSQL = ""
            sSQL &= "Update Permissives Set SortOrder=" & SqlNumber(oN1.fdSortOrder) &
                        " Where Id=" & CStr(oN1.nId)
            sSQL &= ";Update Permissives Set SortOrder=" & SqlNumber(oN2.fdSortOrder) &
                        " Where Id=" & CStr(oN2.nId)
            If oMe.oTreeNodePermissiveCurrent IsNot Nothing Then oMe.txtSortOrder.Text = CStr(oMe.oTreeNodePermissiveCurrent.fdSortOrder)

            Call ExecuteSQL(sSQL, gsConnectionString)

        End Sub
        ''' <summary>
        ''' Menu handler that swaps this node with the one above it, choosing the permissive or the
        ''' screen version from eType.
        ''' </summary>
        Public Sub MoveUp(ByVal sender As Object, ByVal e As EventArgs)
            If eType = PermissiveRecordType.Permissive Then
                SwapNodes(Me, CType(Me.PrevNode, TreeNodePermissive))
            Else
                SwapScreenNodes(Me, CType(Me.PrevNode, TreeNodePermissive))
            End If

        End Sub
        ''' <summary>
        ''' Menu handler that swaps this node with the one below it; at the bottom NextNode is
        ''' Nothing and the swap exits at once.
        ''' </summary>
        Public Sub MoveDown(ByVal sender As Object, ByVal e As EventArgs)
            If eType = PermissiveRecordType.Permissive Then
                SwapNodes(Me, CType(Me.NextNode, TreeNodePermissive))
            Else
                SwapScreenNodes(Me, CType(Me.NextNode, TreeNodePermissive))
            End If
        End Sub
        ''' <summary>
        ''' Menu handler that inserts a new permissive as the last child of this node and adds the
        ''' matching tree node only after the database has returned its Id.
        ''' </summary>
        Public Sub AddChild(ByVal sender As Object, ByVal e As EventArgs)
            Dim sSQL As String
            Dim oDataReader As SqlDataReader
            Dim sText As String
            Dim fdSortOrder As Double
            Dim oTreeNodePermissive As TreeNodePermissive
            Dim nParentId As Integer

            sSQL = ""
            oDataReader = Nothing

            'Get New Order
            sText = "New Child ..."
            ' The new child goes after the current last child: a last child at 2.5 gives 3.5, and
            ' a node with no children gives 0.
            If Me.Nodes.Count = 0 Then
                fdSortOrder = 0
            Else
                oTreeNodePermissive = CType(Me.Nodes(Me.Nodes.Count - 1), TreeNodePermissive)
                fdSortOrder = oTreeNodePermissive.fdSortOrder + 1
            End If

            ' Under a permissive the new row's parent is that permissive; under a screen node it
            ' becomes a top-level permissive with parent 0. Either way the screen Id is taken from
            ' this node, which for a screen equals its own Id.
            If eType = PermissiveRecordType.Permissive Then
                nParentId = Me.nId
            Else
                nParentId = 0
            End If

            ' The insert and SELECT SCOPE_IDENTITY() run as one batch, so the reader's single row
            ' carries the Id generated for the new row.
            sSQL = "Insert Permissives (Name, ServerId, ScreenId, ParentId, SortOrder) Values ('" & sText & "'," & gnServerId &
                                       "," & Me.nScreenId & "," & CStr(nParentId) & "," & SqlNumber(fdSortOrder) & "); Select SCOPE_IDENTITY() As Id;"
            oDataReader = ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)
            ' If no row comes back, no node is added to the tree.
            If oDataReader.Read Then
                oTreeNodePermissive = New TreeNodePermissive
                oTreeNodePermissive.eType = PermissiveRecordType.Permissive
                oTreeNodePermissive.nId = CInt(oDataReader("Id"))
                oTreeNodePermissive.nParentId = nParentId
                oTreeNodePermissive.nScreenId = Me.nScreenId
                oTreeNodePermissive.Text = sText
                oTreeNodePermissive.fdSortOrder = fdSortOrder
                Me.Nodes.Add(oTreeNodePermissive)
            End If
            oDataReader.Close()
        End Sub
        ''' <summary>
        ''' Menu handler that inserts a new item directly after this node at the same level: a
        ''' permissive under the same parent, or a new screen at the top level.
        ''' </summary>
        Public Sub AddSibling(ByVal sender As Object, ByVal e As EventArgs)
            Dim sSQL As String
            Dim oDataReader As SqlDataReader
            Dim sText As String
            Dim nPosition As Integer
            Dim fdSortOrder As Double
            Dim oTreeNodePermissive As TreeNodePermissive

            sSQL = ""
            oDataReader = Nothing
            ' nPosition is the slot right after this node, where the new node is inserted.
            nPosition = Me.Index + 1
            If eType = PermissiveRecordType.Permissive Then
                sText = "New Sibling ..."
                ' When this node is the last sibling the new value is one more than its own;
                ' otherwise it is the midpoint with the next sibling. Example: 1 and 2 give 1.5.
                If nPosition > Me.Parent.Nodes.Count - 1 Then
                    fdSortOrder = Me.fdSortOrder + 1
                Else
                    oTreeNodePermissive = CType(Me.Parent.Nodes(nPosition), TreeNodePermissive)
                    fdSortOrder = (Me.fdSortOrder + oTreeNodePermissive.fdSortOrder) / 2
                End If
                ' The new permissive copies this node's parent and screen Ids, so it shares its
                ' level in the stored tree as well as in the view.
                sSQL = "Insert Permissives (Name, ServerId, ScreenId, ParentId, SortOrder) Values ('" & sText & "'," & gnServerId &
                                           "," & Me.nScreenId & "," & CStr(Me.nParentId) & "," & SqlNumber(fdSortOrder) & "); Select SCOPE_IDENTITY() As Id;"
                oDataReader = ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)
                If oDataReader.Read Then
                    oTreeNodePermissive = New TreeNodePermissive
                    oTreeNodePermissive.eType = PermissiveRecordType.Permissive
                    oTreeNodePermissive.nId = CInt(oDataReader("Id"))
                    oTreeNodePermissive.nParentId = Me.nParentId
                    oTreeNodePermissive.nScreenId = Me.nScreenId
                    oTreeNodePermissive.Text = sText
                    oTreeNodePermissive.fdSortOrder = fdSortOrder
                    Me.Parent.Nodes.Insert(nPosition, oTreeNodePermissive)
                End If
            Else
                ' For a screen node the siblings are the TreeView's top-level nodes, and the
                ' midpoint is computed against those.
                sText = "New Screen ..."
                If nPosition > Me.TreeView.Nodes.Count - 1 Then
                    fdSortOrder = Me.fdSortOrder + 1
                Else
                    oTreeNodePermissive = CType(Me.TreeView.Nodes(nPosition), TreeNodePermissive)
                    fdSortOrder = (Me.fdSortOrder + oTreeNodePermissive.fdSortOrder) / 2
                End If
                sSQL = "Insert PermissiveScreens (Name, ServerId, SortOrder) Values ('" & sText & "'," & gnServerId &
                                           "," & SqlNumber(fdSortOrder) & "); Select SCOPE_IDENTITY() As Id;"
                oDataReader = ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)
                If oDataReader.Read Then
                    oTreeNodePermissive = New TreeNodePermissive
                    oTreeNodePermissive.eType = PermissiveRecordType.PermissiveScreen
                    oTreeNodePermissive.nId = CInt(oDataReader("Id"))
                    ' A new screen's nScreenId is its own Id, matching how LoadPermissiveTree
                    ' builds screen nodes, so AddChild on it works at once.
                    oTreeNodePermissive.nScreenId = CInt(oDataReader("Id"))
                    oTreeNodePermissive.Text = sText
                    oTreeNodePermissive.fdSortOrder = fdSortOrder
                    Me.TreeView.Nodes.Insert(nPosition, oTreeNodePermissive)
                End If
            End If
            oDataReader.Close()
        End Sub
        ''' <summary>
        ''' Copies the editor controls on the shared form into this node and writes them to its row.
        ''' NodeMouseClick calls it on the outgoing node before loading the next one, so the
        ''' controls still hold this node's values at that moment.
        ''' </summary>
        Public Sub Save()

            Dim sSQL As String
            Dim oDataRow As DataRow

            sSQL = ""

            ' Permissive names are cut to 100 characters, which matches the column width set by
            ' FixPermLengthColumn; screen names are cut to 50 in the other branch.
            If eType = PermissiveRecordType.Permissive Then
                oMe.txtPermissiveName.Text = Strings.Left(oMe.txtPermissiveName.Text, 100)
                Text = oMe.txtPermissiveName.Text
                bIsBlank = oMe.chkBlankSeperator.Checked
                bIsHeader = oMe.chkHeader.Checked
                sUserHelp = oMe.txtUserHelp.Text
                sMaintenanceHelp = oMe.txtMainHelp.Text
                bExternalHelp = oMe.chkExternalHelp.Checked
                sExternalHelpLocation = oMe.txtHelpLocation.Text

                ' Only added or modified state rows have their Caption cut to 50 characters before
                ' the adapter writes them; a null Caption is left as it is.
                For Each oDataRow In oMe.dsPermissiveStates.Tables("PermissiveStates").Rows
                    If oDataRow.RowState = DataRowState.Added Or oDataRow.RowState = DataRowState.Modified Then
                        If Not IsDBNull(oDataRow("Caption")) Then
                            oDataRow("Caption") = Strings.Left(CStr(oDataRow("Caption")), 50)
                        End If
                    End If
                Next
                ' The typed sort value replaces the stored one only while the edit box is enabled
                ' and holds a number; otherwise fdSortOrder keeps its current value.
                If oMe.chkEditSortOrder.Checked Then
                    If IsNumeric(oMe.txtSortOrder.Text) Then
                        fdSortOrder = CDbl(oMe.txtSortOrder.Text)
                    End If
                End If
                ' All pending state rows in the dataset, for every permissive and not just this
                ' one, are written through the adapter's commands, and AcceptChanges then marks
                ' them unchanged so the next save does not resend them.
                oMe.oSqlDataAdapterPermissiveStates.Update(oMe.dsPermissiveStates, "PermissiveStates")
                oMe.dsPermissiveStates.AcceptChanges()

                ' Text fields have single quotes doubled so they fit inside the quoted SQL
                ' literals.
                sSQL = "Update Permissives Set"
                sSQL &= " Name='" & Replace(Text, "'", "''") & "'"
                sSQL &= ",UserHelp='" & Replace(sUserHelp, "'", "''") & "'"
                sSQL &= ",MaintenanceHelp='" & Replace(sMaintenanceHelp, "'", "''") & "'"
                sSQL &= ",ExternalHelpLocation='" & Replace(sExternalHelpLocation, "'", "''") & "'"
                ' Booleans are written as 1 or 0.
                sSQL &= "," & "IsBlank=" & IIf(bIsBlank, 1, 0) & ""
                sSQL &= "," & "IsHeader=" & IIf(bIsHeader, 1, 0) & ""
                sSQL &= "," & "ExternalHelp=" & IIf(bExternalHelp, 1, 0) & ""
                sSQL &= ",SortOrder=" & SqlNumber(fdSortOrder) & ""
                sSQL &= " Where Id=" & CStr(nId)
            Else
                oMe.txtPermissiveName.Text = Strings.Left(oMe.txtPermissiveName.Text, 50)
                Text = oMe.txtPermissiveName.Text
                If oMe.chkEditSortOrder.Checked Then
                    If IsNumeric(oMe.txtSortOrder.Text) Then
                        fdSortOrder = CDbl(oMe.txtSortOrder.Text)
                    End If
                End If
                sSQL = "Update PermissiveScreens Set Name ='" & Replace(Text, "'", "''") & "'"
                sSQL &= ",SortOrder=" & SqlNumber(fdSortOrder) & ""
                sSQL &= " Where Id=" & CStr(nId)
            End If
            ' Only this final statement is inside the Try, so a failure here is shown in a message
            ' box, while a failure in the state update above is not caught by this method.
            Try
                Call ExecuteSQL(sSQL, gsConnectionString)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Sub
        ''' <summary>
        ''' Menu handler that asks for confirmation, runs the delete procedure for this node's Id
        ''' and then removes the node from the tree.
        ''' </summary>
        Public Sub Delete(ByVal sender As Object, ByVal e As EventArgs)
            Dim sSql As String
            ' GetNodeCount(False) counts only direct children, and it only selects the wording of
            ' the question.
            If Me.GetNodeCount(False) > 0 Then
                If MsgBox("This item has children.  Delete this item and all children?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                    Exit Sub
                End If
            Else
                If MsgBox("Delete the item labled '" & Me.Text & "'? Are you sure?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                    Exit Sub
                End If
            End If

            sSql = ""
            If eType = PermissiveRecordType.Permissive Then
                ' The stored procedure receives only the Id; which procedure runs depends on
                ' whether this node is a permissive or a screen.
                sSql = "exec spDeletePermissive " & CStr(Me.nId)
            Else
                sSql = "exec spDeletePermissiveScreen " & CStr(Me.nId)
            End If
            Call ExecuteSQL(sSql, gsConnectionString)
            ' Removing the node also removes its subtree from the view. If ExecuteSQL throws, this
            ' line is not reached and the node stays.
            Me.Remove()
        End Sub
    End Class
    ''' <summary>
    ''' Tells the two record kinds apart; screen nodes sit at the top level and permissive nodes
    ''' under them.
    ''' </summary>
    Private Enum PermissiveRecordType
        PermissiveScreen = 1
        Permissive = 2
    End Enum
    ''' <summary>
    ''' Reads all permissives of this server, joined to their screens, into dsPermissives in
    ''' frmPermissives_Load.
    ''' </summary>
    Dim oSqlDataAdapter As SqlDataAdapter
    ''' <summary>
    ''' Holds the "Permissives" table that BuildPermissiveList filters when it builds each level of
    ''' the tree.
    ''' </summary>
    Private dsPermissives As New DataSet
    ''' <summary>
    ''' Adapter with explicit insert, update and delete commands built in LoadStates; Save and the
    ''' state move buttons push dsPermissiveStates through it.
    ''' </summary>
    Private oSqlDataAdapterPermissiveStates As SqlDataAdapter
    ''' <summary>
    ''' Holds the state rows for every permissive of the server; the grid only shows those matching
    ''' the current node through the oBSStates filter.
    ''' </summary>
    Private dsPermissiveStates As New DataSet
    ''' <summary>
    ''' Node currently loaded into the editor controls; it is saved and replaced on each left-click
    ''' in the tree.
    ''' </summary>
    Dim oTreeNodePermissiveCurrent As TreeNodePermissive
    ''' <summary>
    ''' Set to the form in the constructor, so the nested node class, which has no form of its own,
    ''' can reach its controls and datasets.
    ''' </summary>
    Private Shared oMe As frmPermissives

    ''' <summary>
    ''' A sort value as a SQL literal: invariant and round-trippable, so a comma-decimal culture
    ''' still writes 2.5.
    ''' </summary>
    Private Shared Function SqlNumber(ByVal fdValue As Double) As String
        Return fdValue.ToString("R", System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' One popup menu reused for every right-click; BuildRightClickMenu rebuilds its commands for
    ''' the node clicked.
    ''' </summary>
    Private m_oPopupMenu As PopupMenu
    Private nTest As Integer = 0
    ''' <summary>
    ''' Set by the editor controls' change handlers and cleared after a node has been loaded into
    ''' the editor.
    ''' </summary>
    Private bDirty As Boolean = False
    ''' <summary>
    ''' Node chosen as the source by the Copy button; Paste reads its fields and its state rows.
    ''' </summary>
    Private m_oCopyClass As TreeNodePermissive
    ''' <summary>
    ''' Placeholder shown in the search box; the click handler and MenuOnClear compare against it
    ''' and restore it.
    ''' </summary>
    Private sInitialSearchText As String = "Search Tag List ..."
    ''' <summary>
    ''' Snapshot of the tag tree's top-level nodes taken at load, from which both searching and
    ''' clearing rebuild the visible tree.
    ''' </summary>
    Private oTagArray() As TreeNode = Nothing
    Private bSearchActive As Boolean = False
    ''' <summary>
    ''' Lets MenuOnClear skip restoring the placeholder once, when the clear comes from searching
    ''' with an empty box.
    ''' </summary>
    Private m_bDontClearSearch As Boolean = False
#Region "Variables List"
    Private dsUHMITags As New DataSet
    ''' <summary>
    ''' The query is built when the form's fields are initialised, which happens before the
    ''' constructor body runs, so gnServerId and the connection string must already be set when the
    ''' form is created.
    ''' </summary>
    Private oSqlDataAdapterTags As New SqlDataAdapter("Select * From Variables Where ServerId=" & gnServerId &
                                                  " Order By Type Desc, SortOrder, Name", gsConnectionString)
#End Region
#Region "Drag Drop"
    ''' <summary>
    ''' Leaf node picked on mouse-down, handed to DoDragDrop once the pointer leaves
    ''' dragBoxFromMouseDown.
    ''' </summary>
    Private oItemToDrag As TreeNode
    ''' <summary>
    ''' Area around the press point that the pointer must leave before a drag starts;
    ''' Rectangle.Empty means no drag is pending.
    ''' </summary>
    Private dragBoxFromMouseDown As Rectangle
    Dim screenOffset As Point
#End Region

    ''' <summary>
    ''' Adds the permissives of one screen whose parent is nParentId to the given collection,
    ''' ordered by SortOrder, and recurses into each one with its own Id as the parent, so the whole
    ''' subtree is built depth first.
    ''' </summary>
    Private Sub BuildPermissiveList(ByVal oTreeNodeCollection As TreeNodeCollection, ByVal nScreenId As Integer, ByVal nParentId As Integer)
        Dim sSQL As String
        Dim oDataRows() As DataRow
        Dim oDataRow As DataRow
        Dim oTreeNodePermissive As TreeNodePermissive

        ' A value of 0 for nParentId selects the top-level permissives of the screen.
        sSQL = "[screenid]=" & CStr(nScreenId) & " and [parentid]=" & CStr(nParentId)

        ' The filter and the sort order both run on the dataset already loaded in
        ' frmPermissives_Load, so nothing is read from the server here.
        oDataRows = dsPermissives.Tables("Permissives").Select(sSQL, "SortOrder")
        ' No matching rows means a leaf, which ends the recursion for this branch.
        If oDataRows.Length = 0 Then
            Exit Sub
        End If
        For Each oDataRow In oDataRows
            oTreeNodePermissive = New TreeNodePermissive
            oTreeNodePermissive.Text = CStr(oDataRow("Name"))
            oTreeNodePermissive.nId = CInt(oDataRow("Id"))
            oTreeNodePermissive.nParentId = CInt(oDataRow("ParentId"))
            oTreeNodePermissive.nScreenId = CInt(oDataRow("ScreenId"))
            oTreeNodePermissive.eType = PermissiveRecordType.Permissive
            oTreeNodePermissive.fdSortOrder = ADOSupport.GetCleanRealValue(oDataRow("SortOrder"))
            oTreeNodePermissive.sUserHelp = ADOSupport.GetCleanValue(oDataRow("UserHelp"))
            oTreeNodePermissive.sMaintenanceHelp = ADOSupport.GetCleanValue(oDataRow("MaintenanceHelp"))
            oTreeNodePermissive.sExternalHelpLocation = ADOSupport.GetCleanValue(oDataRow("ExternalHelpLocation"))
            oTreeNodePermissive.bIsBlank = ADOSupport.GetCleanBooleanValue(oDataRow("IsBlank"))
            oTreeNodePermissive.bIsHeader = ADOSupport.GetCleanBooleanValue(oDataRow("IsHeader"))
            oTreeNodePermissive.bExternalHelp = ADOSupport.GetCleanBooleanValue(oDataRow("ExternalHelp"))

            oTreeNodeCollection.Add(oTreeNodePermissive)
            ' The recursion gets the new node's child collection, so the next level is nested
            ' under it.
            Call BuildPermissiveList(oTreeNodePermissive.Nodes, nScreenId, CInt(oDataRow("Id")))
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds the popup menu for the right-clicked node. Each command is bound to that node
    ''' instance's own method, so the chosen action acts on it and its neighbours.
    ''' </summary>
    Private Sub BuildRightClickMenu(ByVal oTreeNodePermissive As TreeNodePermissive)
        If m_oPopupMenu Is Nothing Then
            'Create top level menu
            m_oPopupMenu = New PopupMenu()
            m_oPopupMenu.Style = VisualStyle.IDE
        End If
        ' Clearing the old commands drops the handlers bound to the previously clicked node.
        m_oPopupMenu.MenuCommands.Clear()
        Dim oMenuCommandAddChild As MenuCommand = Nothing
        Dim oMenuCommandAddSibling As MenuCommand = Nothing
        Dim oMenuCommandDelete As MenuCommand = Nothing
        Dim oMoveUpCommand As MenuCommand = Nothing
        Dim oMoveDownCommand As MenuCommand = Nothing

        oMenuCommandAddChild = New MenuCommand("Add Child")
        AddHandler oMenuCommandAddChild.Click, AddressOf oTreeNodePermissive.AddChild

        oMenuCommandAddSibling = New MenuCommand("Add Sibling")
        AddHandler oMenuCommandAddSibling.Click, AddressOf oTreeNodePermissive.AddSibling

        oMoveUpCommand = New MenuCommand("Move Up")
        AddHandler oMoveUpCommand.Click, AddressOf oTreeNodePermissive.MoveUp

        oMoveDownCommand = New MenuCommand("Move Down")
        AddHandler oMoveDownCommand.Click, AddressOf oTreeNodePermissive.MoveDown

        oMenuCommandDelete = New MenuCommand("Delete")
        AddHandler oMenuCommandDelete.Click, AddressOf oTreeNodePermissive.Delete

        m_oPopupMenu.MenuCommands.AddRange(New MenuCommand() _
                    {oMenuCommandAddChild, oMenuCommandAddSibling, oMoveUpCommand, oMoveDownCommand, oMenuCommandDelete})

    End Sub
    ''' <summary>
    ''' Writes a renamed label straight to the node's table.
    ''' </summary>
    Private Sub oTreeView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvServers.AfterLabelEdit
        Dim sSql As String
        Dim oTreeNodePermissive As TreeNodePermissive

        ' An empty label cancels the edit. A label that was not changed arrives as Nothing, and in
        ' Visual Basic Nothing = "" is True, so that case ends here too.
        If e.Label = "" Then
            e.CancelEdit = True
            Exit Sub
        End If
        ' Keeps the editor's name box in step when the renamed node is the one being edited;
        ' otherwise the next Save would write the old name back.
        If e.Node Is oTreeNodePermissiveCurrent Then
            txtPermissiveName.Text = e.Label
        End If

        oTreeNodePermissive = CType(e.Node, TreeNodePermissive)
        If oTreeNodePermissive.eType = PermissiveRecordType.Permissive Then
            sSql = "Update Permissives Set Name ='" & Replace(e.Label, "'", "''") & "'"
            sSql &= " Where Id=" & CStr(oTreeNodePermissive.nId)
        Else
            sSql = "Update PermissiveScreens Set Name ='" & Replace(e.Label, "'", "''") & "'"
            sSql &= " Where Id=" & CStr(oTreeNodePermissive.nId)
        End If
        Call ExecuteSQL(sSql, gsConnectionString)
    End Sub
    Private Sub tvServers_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvServers.AfterSelect

    End Sub
    ''' <summary>
    ''' Nothing is shown off a node, or until a first right-click on a node has built the menu.
    ''' </summary>
    Private Sub tvServers_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tvServers.MouseUp
        Dim oControl As Control
        If e.Button = Windows.Forms.MouseButtons.Right Then
            oControl = CType(sender, Control)
            If m_oPopupMenu IsNot Nothing AndAlso tvServers.GetNodeAt(e.X, e.Y) IsNot Nothing Then
                m_oPopupMenu.TrackPopup(oControl.PointToScreen(New Point(e.X, e.Y)))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows or hides the controls that apply only to permissives; screen nodes have only a name
    ''' and a sort value.
    ''' </summary>
    Private Sub SetPermissiveControls(ByVal bVisible As Boolean)
        chkBlankSeperator.Visible = bVisible
        chkHeader.Visible = bVisible
        lblStates.Visible = bVisible
        dgvStates.Visible = bVisible
        gbHelp.Visible = bVisible
        btnMoveUp.Visible = bVisible
        btnMoveDown.Visible = bVisible
    End Sub

    ''' <summary>
    ''' A right-click only prepares the popup menu for the node; a left-click makes the node current
    ''' and loads it into the editor.
    ''' </summary>
    Private Sub oTreeView_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvServers.NodeMouseClick

        Dim oTreeNodePermissive As TreeNodePermissive
        pnlInfo.Enabled = True
        oTreeNodePermissive = CType(e.Node, TreeNodePermissive)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Call BuildRightClickMenu(oTreeNodePermissive)
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            ' The outgoing node is saved from the controls before they are overwritten. Clicking
            ' the current node again saves it and then reloads it.
            If Not (oTreeNodePermissiveCurrent Is Nothing) Then
                oTreeNodePermissiveCurrent.Save()
            End If
            oTreeNodePermissiveCurrent = CType(e.Node, TreeNodePermissive)
            txtPermissiveName.Text = oTreeNodePermissiveCurrent.Text

            If oTreeNodePermissiveCurrent.eType = PermissiveRecordType.Permissive Then
                Call SetPermissiveControls(True)
                chkBlankSeperator.Checked = oTreeNodePermissiveCurrent.bIsBlank
                chkHeader.Checked = oTreeNodePermissiveCurrent.bIsHeader
                txtUserHelp.Text = oTreeNodePermissiveCurrent.sUserHelp
                txtMainHelp.Text = oTreeNodePermissiveCurrent.sMaintenanceHelp
                chkExternalHelp.Checked = oTreeNodePermissiveCurrent.bExternalHelp
                txtHelpLocation.Text = oTreeNodePermissiveCurrent.sExternalHelpLocation
                txtSortOrder.Text = CStr(oTreeNodePermissiveCurrent.fdSortOrder)
                ' Limits the states grid to rows of this permissive; the binding source applies
                ' the filter to the whole state dataset.
                Dim sSQL As String = "[permissiveid]=" & CStr(oTreeNodePermissiveCurrent.nId)
                oBSStates.Filter = sSQL
            Else
                ' For a screen the state controls are hidden and the grid filter is left
                ' unchanged.
                Call SetPermissiveControls(False)
                txtSortOrder.Text = CStr(oTreeNodePermissiveCurrent.fdSortOrder)

            End If
            ' Filling the controls above fires their change handlers, which set bDirty, so it is
            ' cleared only after loading.
            bDirty = False
        End If

    End Sub
    ''' <summary>
    ''' Loads every state row for the server's permissives into dsPermissiveStates, gives the
    ''' adapter explicit parameterised commands, and binds the grid through oBSStates.
    ''' </summary>
    Private Sub LoadStates()
        Dim sSQL As String
        Dim oCommandBuilder As SqlCommandBuilder
        Dim oSqlParameter As SqlParameter

        oCommandBuilder = New SqlCommandBuilder(oSqlDataAdapterPermissiveStates)
        ' Clearing first makes a reload replace the rows instead of adding to them.
        dsPermissiveStates.Clear()

        ' States have no server column, so they are reached through their permissive and its
        ' screen.
        sSQL = "Select PST.* From PermissiveStates PST Join Permissives P On P.Id = PST.PermissiveId Join PermissiveScreens PS On P.ScreenId = PS.Id Where PS.ServerId = " & gnServerId
        oSqlDataAdapterPermissiveStates = New SqlDataAdapter(sSQL, New SqlConnection(gsConnectionString))

        ' Each parameter is bound to a DataTable column by name, so the adapter fills it from the
        ' row being written.
        sSQL = "Update PermissiveStates Set [PermissiveId]=@PermissiveId,[Index]=@Index,[Caption]=@Caption,[ForegroundColor]=@ForegroundColor," &
                                          "[BackgroundColor]=@BackgroundColor,[Expression]=@Expression,[Else]=@Else Where [Id]=@Id"
        oSqlDataAdapterPermissiveStates.UpdateCommand = New SqlCommand(sSQL, oSqlDataAdapterPermissiveStates.SelectCommand.Connection)
        oSqlDataAdapterPermissiveStates.UpdateCommand.Parameters.Add("@PermissiveId", SqlDbType.Int, 0, "PermissiveId")
        oSqlDataAdapterPermissiveStates.UpdateCommand.Parameters.Add("@Index", SqlDbType.Int, 0, "Index")
        oSqlDataAdapterPermissiveStates.UpdateCommand.Parameters.Add("@Caption", SqlDbType.VarChar, 0, "Caption")
        oSqlDataAdapterPermissiveStates.UpdateCommand.Parameters.Add("@ForegroundColor", SqlDbType.VarChar, 0, "ForegroundColor")
        oSqlDataAdapterPermissiveStates.UpdateCommand.Parameters.Add("@BackgroundColor", SqlDbType.VarChar, 0, "BackgroundColor")
        oSqlDataAdapterPermissiveStates.UpdateCommand.Parameters.Add("@Expression", SqlDbType.VarChar, 0, "Expression")
        oSqlDataAdapterPermissiveStates.UpdateCommand.Parameters.Add("@Else", SqlDbType.Int, 0, "Else")
        oSqlDataAdapterPermissiveStates.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        sSQL = "Delete PermissiveStates Where Id=@Id"
        oSqlDataAdapterPermissiveStates.DeleteCommand = New SqlCommand(sSQL, oSqlDataAdapterPermissiveStates.SelectCommand.Connection)
        oSqlDataAdapterPermissiveStates.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        ' After the insert, SCOPE_IDENTITY is returned through the output parameter @Id, which is
        ' mapped to the Id column, so an inserted row gets its server Id in the dataset once the
        ' adapter has written it.
        sSQL = "INSERT INTO [PermissiveStates] ([PermissiveId], [Index], [Caption], [ForegroundColor], " &
                                               "[BackgroundColor], [Expression], [Else]) " &
                                               "VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7); Select @Id=SCOPE_IDENTITY();"

        oSqlDataAdapterPermissiveStates.InsertCommand = New SqlCommand(sSQL, oSqlDataAdapterPermissiveStates.SelectCommand.Connection)
        oSqlDataAdapterPermissiveStates.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "PermissiveId")
        oSqlDataAdapterPermissiveStates.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "Index")
        oSqlDataAdapterPermissiveStates.InsertCommand.Parameters.Add("@p3", SqlDbType.VarChar, 0, "Caption")
        oSqlDataAdapterPermissiveStates.InsertCommand.Parameters.Add("@p4", SqlDbType.VarChar, 0, "ForegroundColor")
        oSqlDataAdapterPermissiveStates.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "BackgroundColor")
        oSqlDataAdapterPermissiveStates.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "Expression")
        oSqlDataAdapterPermissiveStates.InsertCommand.Parameters.Add("@p7", SqlDbType.Int, 0, "Else")
        oSqlParameter = oSqlDataAdapterPermissiveStates.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oSqlParameter.Direction = ParameterDirection.Output

        ' Fill runs after the commands are set; it uses only the select command.
        oSqlDataAdapterPermissiveStates.Fill(dsPermissiveStates, "PermissiveStates")

        ' The columns defined in SetupStatesGrid bind by DataPropertyName, which is why that
        ' method runs before this one in frmPermissives_Load.
        oBSStates.DataSource = dsPermissiveStates
        oBSStates.DataMember = "PermissiveStates"
        dgvStates.DataSource = oBSStates
        ' Sorting on Index shows states in evaluation order; the move buttons and row deletion
        ' change Index to reorder them.
        oBSStates.Sort = "Index Asc"
        ' A filter that matches no permissive keeps the grid empty until a node is clicked.
        oBSStates.Filter = "[permissiveid]=-1"

    End Sub
    ''' <summary>
    ''' Builds the grid's columns by hand, with automatic generation turned off, and restores each
    ''' column's width from the user's registry, keyed by the column's position.
    ''' </summary>
    Private Sub SetupStatesGrid()
        Dim oDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
        Dim oDataGridViewColorStringColumn As DataGridViewColorStringColumn

        ' With automatic columns off, only the columns added below appear, each bound to the table
        ' by DataPropertyName.
        dgvStates.AutoGenerateColumns = False

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        oDataGridViewTextBoxColumn.ReadOnly = True
        ' Id and PermissiveId are hidden but present, because the move buttons and
        ' DefaultValuesNeeded read and set them through the grid cells.
        oDataGridViewTextBoxColumn.Visible = False
        oDataGridViewTextBoxColumn.Name = "Id"
        oDataGridViewTextBoxColumn.HeaderText = "Id"
        oDataGridViewTextBoxColumn.DataPropertyName = "Id"
        dgvStates.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        oDataGridViewTextBoxColumn.ReadOnly = True
        oDataGridViewTextBoxColumn.Visible = False
        oDataGridViewTextBoxColumn.Name = "PermissiveId"
        oDataGridViewTextBoxColumn.HeaderText = "PermissiveId"
        oDataGridViewTextBoxColumn.DataPropertyName = "PermissiveId"
        dgvStates.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        ' Index is read-only in the grid; it is changed only by the move buttons, row deletion and
        ' new-row defaults.
        oDataGridViewTextBoxColumn.SortMode = DataGridViewColumnSortMode.Programmatic
        oDataGridViewTextBoxColumn.ReadOnly = True
        oDataGridViewTextBoxColumn.Name = "Index"
        oDataGridViewTextBoxColumn.HeaderText = "Evaluation Order"
        oDataGridViewTextBoxColumn.DataPropertyName = "Index"
        dgvStates.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        oDataGridViewTextBoxColumn.Name = "Caption"
        oDataGridViewTextBoxColumn.HeaderText = "Caption"
        oDataGridViewTextBoxColumn.DataPropertyName = "Caption"
        dgvStates.Columns.Add(oDataGridViewTextBoxColumn)

        ' The colour columns hold colour names as strings; new rows get the names set in
        ' dgvStates_DefaultValuesNeeded.
        oDataGridViewColorStringColumn = New DataGridViewColorStringColumn
        oDataGridViewColorStringColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        oDataGridViewColorStringColumn.ValueType = GetType(String)
        oDataGridViewColorStringColumn.Name = "ForegroundColor"
        oDataGridViewColorStringColumn.HeaderText = "Foreground Color"
        oDataGridViewColorStringColumn.DataPropertyName = "ForegroundColor"
        dgvStates.Columns.Add(oDataGridViewColorStringColumn)

        oDataGridViewColorStringColumn = New DataGridViewColorStringColumn
        oDataGridViewColorStringColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        oDataGridViewColorStringColumn.ValueType = GetType(String)
        oDataGridViewColorStringColumn.Name = "BackgroundColor"
        oDataGridViewColorStringColumn.HeaderText = "Background Color"
        oDataGridViewColorStringColumn.DataPropertyName = "BackgroundColor"
        dgvStates.Columns.Add(oDataGridViewColorStringColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        oDataGridViewTextBoxColumn.Name = "Expression"
        oDataGridViewTextBoxColumn.HeaderText = "Expression"
        oDataGridViewTextBoxColumn.DataPropertyName = "Expression"
        dgvStates.Columns.Add(oDataGridViewTextBoxColumn)

        'Etc
        For nElement As Integer = 0 To dgvStates.Columns.Count - 1
            ' The stored width is keyed by column position ("dgvStates0", "dgvStates1" and so on),
            ' with the current width as the default, so the order of columns above has to stay the
            ' same as when the widths were saved.
            dgvStates.Columns(nElement).Width = CInt(RegistryFunctions.GetUserRegistryValue("UHMI\Editor\Permissives",
                                                                                 "dgvStates" & CStr(nElement), dgvStates.Columns(nElement).Width, False))

        Next
    End Sub

    ''' <summary>
    ''' Adds a top-level node for each screen of the server in SortOrder, then builds that screen's
    ''' permissives from the dataset filled earlier, starting with parent 0.
    ''' </summary>
    Private Sub LoadPermissiveTree(ByVal oTreeNodeCollection As TreeNodeCollection)
        Dim oDataReader As SqlDataReader
        Dim sSQL As String
        Dim oTreeNodePermissive As TreeNodePermissive

        Try
            sSQL = "Select * From PermissiveScreens Where ServerId = " & gnServerId & " Order By SortOrder"
            oDataReader = ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)

            Do While oDataReader.Read
                oTreeNodePermissive = New TreeNodePermissive
                oTreeNodePermissive.eType = PermissiveRecordType.PermissiveScreen
                oTreeNodePermissive.nId = CInt(oDataReader("Id"))
                ' A screen's nScreenId is its own Id, so children built or added under it carry
                ' the right screen.
                oTreeNodePermissive.nScreenId = CInt(oDataReader("Id"))
                oTreeNodePermissive.fdSortOrder = ADOSupport.GetCleanDoubleValue(oDataReader("SortOrder"))
                oTreeNodePermissive.Text = ADOSupport.GetCleanValue(oDataReader("Name"))
                tvServers.Nodes.Add(oTreeNodePermissive)
                Call BuildPermissiveList(oTreeNodePermissive.Nodes, oTreeNodePermissive.nId, 0)
            Loop
            oDataReader.Close()

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Saves each grid column width under the same positional keys read in SetupStatesGrid, and the
    ''' sort-order checkbox as "1" or "0".
    ''' </summary>
    Private Sub frmPermissives_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        For nElement As Integer = 0 To dgvStates.Columns.Count - 1
            RegistryFunctions.SetUserRegistryValue("UHMI\Editor\Permissives", "dgvStates" & CStr(nElement), dgvStates.Columns(nElement).Width)
        Next
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\Permissives", "chkEditSortOrder",
                                               IIf(chkEditSortOrder.Checked, "1", "0"))

    End Sub
    ''' <summary>
    ''' Checks the schema of Permissives and, when SortOrder comes back with a Decimal type, changes
    ''' the column to float, which matches the Double held in fdSortOrder.
    ''' </summary>
    Private Sub FixSortOrderColumn()
        Dim oDataReader As SqlDataReader = Nothing
        Dim oDataTable As DataTable
        Dim oColumn As DataRow

        Try
            ' Only the schema of the result matters, so one row is enough.
            oDataReader = ExecuteSQLWithReturn("Select Top 1 * From Permissives", gsConnectionString, 30)
            oDataTable = oDataReader.GetSchemaTable
            ' Errors inside the column loop are reported by the inner handler.
            Try
                For Each oColumn In oDataTable.Rows
                    ' Each schema row describes one column, and its first entry is compared with
                    ' the column name in lower case.
                    Select Case LCase(oColumn(0))
                        Case "sortorder"
                            Dim oColumnType As Type = CType(oColumn(12), Type)
                            If oColumnType.Name = "Decimal" Then
                                Dim sSQL As String = "ALTER TABLE Permissives ALTER COLUMN SortOrder float"
                                ADOSupport.ExecuteSQL(sSQL, gsConnectionString)
                                MsgBox("SortOrder Column changed to type float.")
                            End If
                    End Select
                Next
            Catch ex As Exception
                MsgBox("Error trying to change SortOrder Column to type float:" & ex.ToString)
            End Try
        Catch exp As Exception
            MsgBox("Error trying to change SortOrder Column to type float:" & exp.ToString)
        Finally
            If oDataReader IsNot Nothing Then
                If Not oDataReader.IsClosed Then
                    oDataReader.Close()
                End If
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Checks the Permissives Name column and widens it to VarChar(100) when it is a string of any
    ''' other length, matching the 100-character cut in Save.
    ''' </summary>
    Private Sub FixPermLengthColumn()
        Dim oDataReader As SqlDataReader = Nothing
        Dim oDataTable As DataTable
        Dim oColumn As DataRow

        Try
            oDataReader = ExecuteSQLWithReturn("Select Top 1 * From Permissives", gsConnectionString, 30)
            oDataTable = oDataReader.GetSchemaTable
            ' An error inside this loop, including a failed ALTER, is dropped without a message.
            Try
                For Each oColumn In oDataTable.Rows
                    Select Case LCase(oColumn(0))
                        Case "name"
                            Dim oColumnType As Type = CType(oColumn(12), Type)
                            Dim nLength As Integer = CInt(oColumn(2))
                            If (oColumnType.Name = "String") And (nLength <> 100) Then
                                Dim sSQL As String = "ALTER TABLE Permissives ALTER COLUMN Name VarChar(100)"
                                ADOSupport.ExecuteSQL(sSQL, gsConnectionString)
                                MsgBox("Name Column Length changed to 100.")
                            End If
                    End Select
                Next
            Catch ex As Exception

            End Try
        Catch exp As Exception
            MsgBox("Error trying to change SortOrder Column to type float:" & exp.ToString)
        Finally
            If oDataReader IsNot Nothing Then
                If Not oDataReader.IsClosed Then
                    oDataReader.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Load order: the tag tree and its snapshot, the saved checkbox state, the schema checks, then
    ''' the permissive data and tree, the grid columns and finally the state rows.
    ''' </summary>
    Private Sub frmPermissives_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim oTreeNode As TreeNode
        Dim nIndex As Integer

        MenuStrip1.BackColor = Me.BackColor

        txtSearch.Text = sInitialSearchText

        Call GetVariablesDataSet()
        oTreeNode = New TreeNode
        oTreeNode.Tag = 2
        oTreeNode.Text = "Variables"
        ' The root node is added by hand and the variables with parent 0 are built under it.
        nIndex = tvUHMITags.Nodes.Add(oTreeNode)
        Call BuildTagList(tvUHMITags.Nodes(nIndex).Nodes, 0)
        tvUHMITags.SelectedNode = (tvUHMITags.Nodes(nIndex))
        ' The snapshot holds the top-level nodes of the tag tree; CopyTo copies references to the
        ' same node objects, not clones.
        ReDim oTagArray(tvUHMITags.GetNodeCount(False) - 1)
        tvUHMITags.Nodes.CopyTo(oTagArray, 0)


        ' The checkbox's change handler enables or disables the sort-order box to match.
        chkEditSortOrder.Checked = CBool(RegistryFunctions.GetUserRegistryValue("UHMI\Editor\Permissives", "chkEditSortOrder", "0", False) = "1")

        ' The schema is checked before any data is read, so the permissives are loaded with the
        ' altered column types.
        FixSortOrderColumn()
        FixPermLengthColumn()

        dgvStates.DefaultCellStyle.SelectionBackColor = Color.Wheat
        dgvStates.DefaultCellStyle.SelectionForeColor = Color.Black

        dsPermissives.Clear()
        ' Filtering on the screen's ServerId keeps only permissives belonging to this server's
        ' screens.
        oSqlDataAdapter = New SqlDataAdapter("Select * From Permissives P Join PermissiveScreens PS On P.ScreenId = PS.Id Where PS.ServerId = " & gnServerId, New SqlConnection(gsConnectionString))
        oSqlDataAdapter.Fill(dsPermissives, "Permissives")
        Call LoadPermissiveTree(tvServers.Nodes)
        Call SetupStatesGrid()
        Call LoadStates()

    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' The shared reference points at the most recently constructed form, which is the one all
        ' nodes use.
        oMe = Me

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Keeps the split container stretched to the form with equal left and right margins.
    ''' </summary>
    Private Sub frmPermissives_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        SplitContainer1.Width = Me.Width - 2 * SplitContainer1.Left
        SplitContainer1.Height = Me.Height - SplitContainer1.Top - 10
    End Sub
    ''' <summary>
    ''' Stretches the wide controls to the panel's right edge with 10 pixel margins and keeps the
    ''' sort-order controls aligned from the right.
    ''' </summary>
    Private Sub pnlInfo_Resize(sender As Object, e As EventArgs) Handles pnlInfo.Resize
        txtPermissiveName.Width = pnlInfo.Width - txtPermissiveName.Left - 10
        dgvStates.Width = pnlInfo.Width - dgvStates.Left - 10
        gbHelp.Width = pnlInfo.Width - gbHelp.Left - 10
        chkEditSortOrder.Left = pnlInfo.Width - chkEditSortOrder.Width - 10
        txtSortOrder.Left = chkEditSortOrder.Left - txtSortOrder.Width - 10
        lblSortOrder.Left = txtSortOrder.Left - lblSortOrder.Width - 10
    End Sub
    ''' <summary>
    ''' Leaves room at the right of the help location box for the Try button.
    ''' </summary>
    Private Sub gbHelp_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles gbHelp.Resize
        txtUserHelp.Width = gbHelp.Width - txtUserHelp.Left - 10
        txtMainHelp.Width = gbHelp.Width - txtMainHelp.Left - 10
        txtHelpLocation.Width = gbHelp.Width - txtHelpLocation.Left - 10 - btnTry.Width - 10
        btnTry.Left = txtHelpLocation.Left + txtHelpLocation.Width + 10

    End Sub

    ''' <summary>
    ''' The insert stores fdValue as SortOrder, so the new screen sorts after the last one.
    ''' </summary>
    Private Sub btnAddScreen_Click(sender As System.Object, e As System.EventArgs) Handles btnAddScreen.Click

        Dim sSQL As String = ""
        Dim oDataReader As SqlDataReader = Nothing
        Dim sText As String
        Dim fdValue As Double
        Dim oTreeNodePermissive As TreeNodePermissive

        sText = "New Screen ..."
        ' An empty tree gives 0; otherwise the new screen goes one past the last screen, so a last
        ' value of 4 gives 5.
        If tvServers.Nodes.Count = 0 Then
            'First;-)
            fdValue = 0
        Else
            oTreeNodePermissive = CType(tvServers.Nodes(tvServers.Nodes.Count - 1), TreeNodePermissive)
            fdValue = oTreeNodePermissive.fdSortOrder + 1
        End If

        sSQL = "Insert PermissiveScreens (Name, ServerId, SortOrder) Values ('" & sText & "'," & gnServerId &
                                       "," & SqlNumber(fdValue) & "); Select SCOPE_IDENTITY() As Id;"
        ' As in AddSibling, the batch returns the new Id, and the node is only added if a row
        ' comes back.
        oDataReader = ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)
        If oDataReader.Read Then
            oTreeNodePermissive = New TreeNodePermissive
            oTreeNodePermissive.eType = PermissiveRecordType.PermissiveScreen
            oTreeNodePermissive.nId = CInt(oDataReader("Id"))
            oTreeNodePermissive.nScreenId = CInt(oDataReader("Id"))
            oTreeNodePermissive.Text = sText
            oTreeNodePermissive.fdSortOrder = fdValue
            tvServers.Nodes.Add(oTreeNodePermissive)
        End If
        oDataReader.Close()

    End Sub

    ''' <summary>
    ''' These handlers only mark the editor as changed; Save runs on the next left-click whatever
    ''' the flag holds.
    ''' </summary>
    Private Sub txtPermissiveName_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtPermissiveName.TextChanged
        bDirty = True
    End Sub
    Private Sub txtMainHelp_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtMainHelp.TextChanged
        bDirty = True
    End Sub
    Private Sub txtUserHelp_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtUserHelp.TextChanged
        bDirty = True
    End Sub
    Private Sub txtHelpLocation_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtHelpLocation.TextChanged
        bDirty = True
    End Sub
    Private Sub chkBlankSeperator_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkBlankSeperator.CheckedChanged
        bDirty = True
    End Sub
    Private Sub chkHeader_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkHeader.CheckedChanged
        bDirty = True
    End Sub
    Private Sub chkExternalHelp_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkExternalHelp.CheckedChanged
        bDirty = True
    End Sub
    ''' <summary>
    ''' Entering a colour cell starts editing at once, so its editor opens with one click.
    ''' </summary>
    Private Sub dgvStates_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvStates.CellEnter
        Select Case dgvStates.Columns(e.ColumnIndex).Name
            Case "ForegroundColor", "BackgroundColor"
                dgvStates.BeginEdit(True)
        End Select

    End Sub
    ''' <summary>
    ''' Returns one more than the highest Index among the grid's rows, which the filter limits to
    ''' the current permissive. Example: 0, 1, 2 give 3, and an empty grid gives 0 because nMax
    ''' starts at -1.
    ''' </summary>
    Private Function GetNextIndex() As Integer
        Dim nMax As Integer = -1
        For Each oDataGridViewRow As DataGridViewRow In dgvStates.Rows
            nMax = Max(nMax, CInt(oDataGridViewRow.Cells("Index").Value))
        Next
        Return nMax + 1
    End Function
    ''' <summary>
    ''' Gives a new grid row its defaults and ties it to the current permissive, so the adapter
    ''' inserts it with the right PermissiveId.
    ''' </summary>
    Private Sub dgvStates_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvStates.DefaultValuesNeeded
        e.Row.Cells("Caption").Value = ""
        e.Row.Cells("ForegroundColor").Value = "ControlText"
        e.Row.Cells("BackgroundColor").Value = "Control"
        e.Row.Cells("Index").Value = GetNextIndex()
        If Not (oTreeNodePermissiveCurrent Is Nothing) Then
            e.Row.Cells("PermissiveId").Value = oTreeNodePermissiveCurrent.nId
        End If
    End Sub
    ''' <summary>
    ''' Renumbers Index to match row positions after a deletion, closing the gap. Example: 0, 1, 2
    ''' with the middle row deleted become 0, 1. This relies on the grid being sorted by Index.
    ''' </summary>
    Private Sub dgvStates_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvStates.UserDeletedRow
        For i As Integer = 0 To dgvStates.Rows.Count - 1
            If dgvStates.Rows(i).Cells("Index").Value <> i Then
                dgvStates.Rows(i).Cells("Index").Value = i
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the help location with the shell's "open" verb, so a document or web address opens in
    ''' its default program; any failure is shown in a message box.
    ''' </summary>
    Private Sub btnTry_Click(sender As Object, e As System.EventArgs) Handles btnTry.Click
        Dim oProcessStartInfo As ProcessStartInfo = New ProcessStartInfo()

        oProcessStartInfo.FileName = txtHelpLocation.Text
        oProcessStartInfo.Verb = "open"
        Try

            Process.Start(oProcessStartInfo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Records the current node as the copy source; nothing is copied until Paste.
    ''' </summary>
    Private Sub btnCopy_Click(sender As Object, e As System.EventArgs) Handles btnCopy.Click
        goNonMdiMain.lblCurrentProgress.Visible = True
        goNonMdiMain.lblCurrentProgress.Text = "Copy"

        m_oCopyClass = oTreeNodePermissiveCurrent

    End Sub

    ''' <summary>
    ''' Copies from the node chosen with Copy into the current one: with bStates its state rows,
    ''' with bOther its name, flags and help fields. Nothing is written to the database here; the
    ''' next Save writes both.
    ''' </summary>
    Public Sub Paste(ByVal bStates As Boolean, ByVal bOther As Boolean)
        Dim oDataRows() As DataRow
        Dim oDataRow As DataRow
        Dim nElement As Integer
        Dim sSQL As String
        If m_oCopyClass Is Nothing Then
            Exit Sub
        End If
        goNonMdiMain.lblCurrentProgress.Visible = True
        goNonMdiMain.lblCurrentProgress.Text = "Paste"

        ' Pasting onto the source node itself is skipped, because its rows would be deleted first
        ' and Select, which skips deleted rows, would then find nothing to copy.
        If bStates And Not (m_oCopyClass Is oTreeNodePermissiveCurrent) Then
            'First remove any existing states.
            sSQL = "[permissiveid]=" & CStr(oTreeNodePermissiveCurrent.nId)
            ' The current node's rows are only marked deleted in the dataset; the adapter removes
            ' them on the next Save.
            oDataRows = dsPermissiveStates.Tables("PermissiveStates").Select(sSQL, "[index] asc")
            If oDataRows.Length > 0 Then
                For nElement = 0 To oDataRows.Length - 1
                    oDataRows(nElement).Delete()
                Next
            End If
            sSQL = "[permissiveid]=" & CStr(m_oCopyClass.nId)
            oDataRows = dsPermissiveStates.Tables("PermissiveStates").Select(sSQL, "[index] asc")
            If oDataRows.Length > 0 Then
                For nElement = 0 To oDataRows.Length - 1
                    ' The new rows keep the source's Index values and take the current node's
                    ' PermissiveId; their Id stays null until the adapter inserts them.
                    oDataRow = dsPermissiveStates.Tables("PermissiveStates").NewRow
                    oDataRow("PermissiveId") = oTreeNodePermissiveCurrent.nId
                    oDataRow("Index") = oDataRows(nElement)("Index")
                    oDataRow("Caption") = oDataRows(nElement)("Caption")
                    oDataRow("ForegroundColor") = oDataRows(nElement)("ForegroundColor")
                    oDataRow("BackgroundColor") = oDataRows(nElement)("BackgroundColor")
                    oDataRow("Expression") = oDataRows(nElement)("Expression")
                    oDataRow("Else") = oDataRows(nElement)("Else")
                    dsPermissiveStates.Tables("PermissiveStates").Rows.Add(oDataRow)
                Next
            End If
            bDirty = True
        End If

        ' The copied values go only into the editor controls, where Save picks them up for the
        ' current node; the sort value is not copied.
        If bOther Then
            txtPermissiveName.Text = m_oCopyClass.Text
            chkBlankSeperator.Checked = m_oCopyClass.bIsBlank
            chkHeader.Checked = m_oCopyClass.bIsHeader
            txtUserHelp.Text = m_oCopyClass.sUserHelp
            txtMainHelp.Text = m_oCopyClass.sMaintenanceHelp
            chkExternalHelp.Checked = m_oCopyClass.bExternalHelp
            txtHelpLocation.Text = m_oCopyClass.sExternalHelpLocation
        End If

    End Sub
    ''' <summary>
    ''' Pastes both the states and the other fields.
    ''' </summary>
    Private Sub btnPaste_Click(sender As Object, e As System.EventArgs) Handles btnPaste.Click
        Call Paste(True, True)
    End Sub
    ''' <summary>
    ''' Pastes only the state rows.
    ''' </summary>
    Private Sub btnPasteStates_Click(sender As Object, e As System.EventArgs) Handles btnPasteStates.Click
        Call Paste(True, False)
    End Sub
    ''' <summary>
    ''' Pastes only the name, flags and help fields.
    ''' </summary>
    Private Sub btnPasteOther_Click(sender As Object, e As System.EventArgs) Handles btnPasteOther.Click
        Call Paste(False, True)
    End Sub
    ''' <summary>
    ''' Moves the selected state row one step earlier in evaluation order by exchanging its Index
    ''' with the row just above it in the dataset; the grid re-sorts on Index.
    ''' </summary>
    Private Sub btnMoveUp_Click(sender As System.Object, e As System.EventArgs) Handles btnMoveUp.Click
        Dim oDataGridViewRow As DataGridViewRow
        Dim nIndex As Integer
        Dim nCurrentRowId As Integer
        Dim nTopRowId As Integer
        Dim sSQL As String
        Dim oDataRows() As DataRow
        Dim oDataRow As DataRow
        Dim nElement As Integer

        If dgvStates.SelectedRows.Count <= 0 Then
            MsgBox("You must select a row in order to move it up.")
            Exit Sub
        End If
        ' Index 0 is the first state, so it cannot move further up.
        If dgvStates.SelectedRows(0).Cells("Index").Value = 0 Then
            MsgBox("You cannot move the topmost row up.")
            Exit Sub
        End If
        oDataGridViewRow = dgvStates.SelectedRows(0)
        nIndex = CInt(oDataGridViewRow.Cells("Index").Value)

        ' Rows not yet saved have a null Id, and the exchange below matches rows by Id, so pending
        ' rows are first written through the adapter to get their server Ids.
        For nElement = 0 To dgvStates.Rows.Count - 1
            If Not (dgvStates.Rows(nElement).Cells("Id").Value Is Nothing) Then
                If IsDBNull(dgvStates.Rows(nElement).Cells("Id").Value) Then
                    'We have some deltas
                    oSqlDataAdapterPermissiveStates.Update(dsPermissiveStates, "PermissiveStates")
                    dsPermissiveStates.AcceptChanges()
                End If
            End If
        Next
        ' Finds the Ids of the selected row and the row one Index above, stopping once both are
        ' known. Example: selected Index 2, so the rows at Index 1 and 2 are used.
        nCurrentRowId = -1
        nTopRowId = -1
        For nElement = 0 To dgvStates.Rows.Count - 1
            If dgvStates.Rows(nElement).Cells("Index").Value = nIndex - 1 Then
                If (Not (dgvStates.Rows(nElement).Cells("Id").Value Is Nothing)) Then
                    nTopRowId = CInt(dgvStates.Rows(nElement).Cells("Id").Value)
                End If
            ElseIf dgvStates.Rows(nElement).Cells("Index").Value = nIndex Then
                If (Not (dgvStates.Rows(nElement).Cells("Id").Value Is Nothing)) Then
                    nCurrentRowId = CInt(dgvStates.Rows(nElement).Cells("Id").Value)
                End If
            End If
            If nCurrentRowId <> -1 And nTopRowId <> -1 Then
                Exit For
            End If
        Next
        sSQL = "[permissiveid]=" & CStr(oTreeNodePermissiveCurrent.nId)

        oDataRows = dsPermissiveStates.Tables("PermissiveStates").Select(sSQL, "[index] asc")
        If oDataRows.Length = 0 Then
            Exit Sub
        End If
        ' The two rows exchange Index values, so in the example the selected row becomes 1 and the
        ' other becomes 2. The change stays in the dataset until the next Save.
        For Each oDataRow In oDataRows
            If oDataRow("Id") = nCurrentRowId Then
                oDataRow("Index") = nIndex - 1
            ElseIf oDataRow("Id") = nTopRowId Then
                oDataRow("Index") = nIndex
            End If
        Next

    End Sub
    ''' <summary>
    ''' Highest Index in the given grid, skipping cells with no value, such as the empty row for new
    ''' entries; -1 when no row has one.
    ''' </summary>
    Private Function GetMaxStatusIndex(ByVal oDataGridView As DataGridView) As Integer
        Dim nMax As Integer = -1
        For nRow As Integer = 0 To oDataGridView.Rows.Count - 1
            If Not (oDataGridView.Rows(nRow).Cells("Index").Value Is Nothing) Then
                If oDataGridView.Rows(nRow).Cells("Index").Value > nMax Then
                    nMax = CInt(oDataGridView.Rows(nRow).Cells("Index").Value)
                End If
            End If
        Next
        Return nMax
    End Function
    ''' <summary>
    ''' Mirror of btnMoveUp_Click: the selected row exchanges its Index with the row just below it.
    ''' </summary>
    Private Sub btnMoveDown_Click(sender As System.Object, e As System.EventArgs) Handles btnMoveDown.Click
        Dim oDataGridViewRow As DataGridViewRow
        Dim nIndex As Integer
        Dim nCurrentRowId As Integer
        Dim nBelowRowId As Integer
        Dim sSQL As String
        Dim oDataRows() As DataRow
        Dim oDataRow As DataRow
        Dim nElement As Integer

        If dgvStates.SelectedRows.Count <= 0 Then
            MsgBox("You must select a row in order to move it down.")
            Exit Sub
        End If
        ' The row holding the highest Index is the last state, so it cannot move down.
        If dgvStates.SelectedRows(0).Cells("Index").Value = GetMaxStatusIndex(dgvStates) Then
            MsgBox("You cannot move the bottom-most row down.")
            Exit Sub
        End If
        oDataGridViewRow = dgvStates.SelectedRows(0)
        nIndex = CInt(oDataGridViewRow.Cells("Index").Value)

        ' As when moving up, pending rows are written first so every row has an Id to match on.
        For nElement = 0 To dgvStates.Rows.Count - 1
            If Not (dgvStates.Rows(nElement).Cells("Id").Value Is Nothing) Then
                If IsDBNull(dgvStates.Rows(nElement).Cells("Id").Value) Then
                    'We have some deltas
                    oSqlDataAdapterPermissiveStates.Update(oMe.dsPermissiveStates, "PermissiveStates")
                    dsPermissiveStates.AcceptChanges()
                End If
            End If
        Next
        nCurrentRowId = -1
        nBelowRowId = -1
        For nElement = 0 To dgvStates.Rows.Count - 1
            If dgvStates.Rows(nElement).Cells("Index").Value = nIndex + 1 Then
                If (Not (dgvStates.Rows(nElement).Cells("Id").Value Is Nothing)) Then
                    nBelowRowId = CInt(dgvStates.Rows(nElement).Cells("Id").Value)
                End If
            ElseIf dgvStates.Rows(nElement).Cells("Index").Value = nIndex Then
                If (Not (dgvStates.Rows(nElement).Cells("Id").Value Is Nothing)) Then
                    nCurrentRowId = CInt(dgvStates.Rows(nElement).Cells("Id").Value)
                End If
            End If
            If nCurrentRowId <> -1 And nBelowRowId <> -1 Then
                Exit For
            End If
        Next
        sSQL = "[permissiveid]=" & CStr(oTreeNodePermissiveCurrent.nId)

        oDataRows = dsPermissiveStates.Tables("PermissiveStates").Select(sSQL, "[index] asc")
        If oDataRows.Length = 0 Then
            Exit Sub
        End If
        ' Example: selected Index 1 and the row below at 2 end up as 2 and 1.
        For Each oDataRow In oDataRows
            If oDataRow("Id") = nCurrentRowId Then
                oDataRow("Index") = nIndex + 1
            ElseIf oDataRow("Id") = nBelowRowId Then
                oDataRow("Index") = nIndex
            End If
        Next

    End Sub

    ''' <summary>
    ''' Save reads the typed sort value only while this box is checked.
    ''' </summary>
    Private Sub chkEditSortOrder_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkEditSortOrder.CheckedChanged
        txtSortOrder.Enabled = chkEditSortOrder.Checked
    End Sub

    ''' <summary>
    ''' Writes 0, 1, 2 and so on as the SortOrder of each permissive at one tree level in its
    ''' current order, then does the same for its children, depth first. Only the table changes;
    ''' fdSortOrder on the nodes keeps its old value.
    ''' </summary>
    Private Sub FixSortOrderNodes(oNodes As TreeNodeCollection, sDebug As String)
        Dim oTreeNode As TreeNode
        Dim oTreeNodePermissive As TreeNodePermissive
        Dim sSQL As String
        Dim nPosition As Integer

        nPosition = 0
        sDebug &= "  "
        For Each oTreeNode In oNodes
            oTreeNodePermissive = CType(oTreeNode, TreeNodePermissive)
            ' nPosition restarts at 0 for each level, so sibling values are unique only within
            ' their own parent.
            sSQL = "Update Permissives Set SortOrder = " & CStr(nPosition) & " Where Id = " & CStr(oTreeNodePermissive.nId)
            ADOSupport.ExecuteSQL(sSQL, gsConnectionString)
            If Not (oTreeNode.Nodes Is Nothing) Then
                FixSortOrderNodes(oTreeNode.Nodes, sDebug)
            End If
            nPosition += 1
        Next
    End Sub
    Private Sub ClearOutput()
        Try

        Catch exp As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Writes each screen's position in the tree as its SortOrder, then renumbers that screen's
    ''' permissives. Example: three screens get 0, 1 and 2.
    ''' </summary>
    Private Sub FixSortOrderByScreen()
        Dim oTreeNode As TreeNode
        Dim oTreeNodePermissive As TreeNodePermissive
        Dim sSQL As String
        Dim nPosition As Integer
        Try
            nPosition = 0
            For Each oTreeNode In tvServers.Nodes
                oTreeNodePermissive = CType(oTreeNode, TreeNodePermissive)
                sSQL = "Update PermissiveScreens Set SortOrder = " & CStr(nPosition) & " Where Id = " & CStr(oTreeNodePermissive.nId)
                ADOSupport.ExecuteSQL(sSQL, gsConnectionString)
                Call FixSortOrderNodes(oTreeNode.Nodes, "")
                nPosition += 1
            Next
        Catch exp As Exception
            MsgBox(exp.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites every stored sort value to match the tree as shown, after confirmation.
    ''' </summary>
    Private Sub btnFixSortOrder_Click(sender As System.Object, e As System.EventArgs) Handles btnFixSortOrder.Click

        If MsgBox("This will update the sort order field for every screen & permissive in the tree.  The order will match whatever is in the tree at this time.  Things may move around on your running CLIENT.  Are you sure you wish to continue?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
            Exit Sub
        End If
        Call FixSortOrderByScreen()
        Call goNonMdiMain.OnPermissives(Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Rebuilds the tag tree from the snapshot with only the matching branches, or restores the
    ''' full tree when the search box is empty.
    ''' </summary>
    Protected Sub MenuOnSearch()
        Dim oTreeNodeProj As TreeNode

        ' An empty box clears the search but keeps the box empty rather than putting the
        ' placeholder back.
        If txtSearch.Text = "" Then
            m_bDontClearSearch = True
            Call MenuOnClear()
        Else
            bSearchActive = True

            ' FindInNodes returns new nodes, so clearing the view leaves the snapshot's nodes
            ' untouched.
            tvUHMITags.Nodes.Clear()
            For Each oTreeNode As TreeNode In oTagArray
                oTreeNodeProj = FindInNodes(oTreeNode, txtSearch.Text)
                If Not oTreeNodeProj Is Nothing Then
                    tvUHMITags.Nodes.Add(oTreeNodeProj)
                End If
            Next
            tvUHMITags.ExpandAll()
            ' The first result is passed to tvUHMITags_AfterSelect, which acts only if it is a
            ' tag.
            If tvUHMITags.Nodes.Count > 0 Then
                Dim oTreeNode As TreeNode = tvUHMITags.Nodes(0)
                Dim oTreeViewEventArgs As New TreeViewEventArgs(oTreeNode)
                Call tvUHMITags_AfterSelect(Nothing, oTreeViewEventArgs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a new copy of the branch under oTopNode that contains the search text
    ''' (case-insensitive), or Nothing when nothing in it matches. Example: a folder "Pumps" holding
    ''' "P1 - Inlet" and "P2" searched for "inlet" gives "Pumps" with the single child "P1 - Inlet".
    ''' </summary>
    Private Function FindInNodes(ByVal oTopNode As TreeNode, ByVal sSearchText As String) As TreeNode
        Dim oTreeNodeProj As TreeNode = Nothing
        Dim oTreeNode As TreeNode

        ' A tag's text includes its description after " - ", so the description is searched too; a
        ' matching tag is copied without any children.
        If oTopNode.Tag = CInt(Consts.VariableType.Tag) Then
            If InStr(LCase(oTopNode.Text), LCase(sSearchText)) > 0 Then
                'If we find it at the top, ignore children
                oTreeNodeProj = New TreeNode
                oTreeNodeProj.Text = oTopNode.Text
                oTreeNodeProj.Tag = oTopNode.Tag
                Return oTreeNodeProj
            End If
        Else
            ' A non-tag node with no children is kept only when its own text matches.
            If oTopNode.Nodes.Count = 0 Then
                If InStr(LCase(oTopNode.Text), LCase(sSearchText)) > 0 Then
                    If oTreeNodeProj Is Nothing Then
                        oTreeNodeProj = New TreeNode
                        oTreeNodeProj.Text = oTopNode.Text
                        oTreeNodeProj.Tag = oTopNode.Tag
                    End If
                End If
            Else
                ' A node with children is kept when its own text matches or any child branch
                ' matches, and only the matching child branches are attached to the copy.
                For Each oTreeNode In oTopNode.Nodes
                    Dim oTemp As TreeNode = FindInNodes(oTreeNode, sSearchText)
                    If oTemp IsNot Nothing Or
                            (InStr(LCase(oTopNode.Text), LCase(sSearchText)) > 0) Then

                        If oTreeNodeProj Is Nothing Then
                            oTreeNodeProj = New TreeNode
                            oTreeNodeProj.Text = oTopNode.Text
                            oTreeNodeProj.Tag = oTopNode.Tag
                        End If
                        If Not oTemp Is Nothing Then
                            oTreeNodeProj.Nodes.Add(oTemp)
                        End If
                    End If
                Next
            End If
        End If
        Return oTreeNodeProj
    End Function
    ''' <summary>
    ''' Copies the name of a selected tag to the clipboard; any other node is ignored.
    ''' </summary>
    Private Sub tvUHMITags_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles tvUHMITags.AfterSelect
        Dim sText As String
        Dim aText As Object

        If e.Node.Tag <> CInt(Consts.VariableType.Tag) Then
            Exit Sub
        End If
        sText = e.Node.Text
        ' Tag texts carry their description after " - ", which is cut off here, so "P1 - Inlet"
        ' copies as "P1".
        If InStr(sText, " - ") > 0 Then
            aText = Split(sText, " - ")
            sText = aText(0)
        End If

        Clipboard.SetText(sText, TextDataFormat.Text)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Restores the full tag tree from the snapshot and, unless an empty search triggered the
    ''' clear, resets the box to the placeholder.
    ''' </summary>
    Protected Sub MenuOnClear()
        Dim oTreeNode As TreeNode
        Dim oTreeViewEventArgs As TreeViewEventArgs
        bSearchActive = False
        If Not m_bDontClearSearch Then
            txtSearch.Text = sInitialSearchText
        End If
        m_bDontClearSearch = False
        tvUHMITags.Nodes.Clear()
        ' Clones are added rather than the snapshot's own nodes, so the snapshot stays intact for
        ' later searches and clears. The snapshot must hold at least one node, because Nodes(0) is
        ' used below.
        For Each oTreeNode In oTagArray
            tvUHMITags.Nodes.Add(oTreeNode.Clone)
        Next
        tvUHMITags.Nodes(0).Expand()

        oTreeNode = tvUHMITags.Nodes(0)
        oTreeViewEventArgs = New TreeViewEventArgs(oTreeNode)
        Call tvUHMITags_AfterSelect(Nothing, oTreeViewEventArgs)

    End Sub

    ''' <summary>
    ''' Runs the search once per timer start; stopping the timer makes it a one-shot.
    ''' </summary>
    Private Sub tmrSearch_Tick(sender As Object, e As EventArgs) Handles tmrSearch.Tick
        MenuOnSearch()
        tmrSearch.Enabled = False
    End Sub
    ''' <summary>
    ''' Enter searches at once; any other key restarts the timer, so the search runs only after
    ''' typing pauses.
    ''' </summary>
    Private Sub txtSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown
        If e.KeyData = Keys.Enter Then
            Call tmrSearch_Tick(Nothing, Nothing)
            e.Handled = True
        Else
            tmrSearch.Stop()
            tmrSearch.Start()
        End If
    End Sub
    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        MenuOnSearch()

    End Sub
    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        MenuOnClear()
    End Sub

    ''' <summary>
    ''' The first click in the box removes the placeholder so typing starts from empty.
    ''' </summary>
    Private Sub txtSearch_Click(sender As Object, e As EventArgs) Handles txtSearch.Click
        If txtSearch.Text = sInitialSearchText Then
            txtSearch.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Adds the variables whose parent is nParent to the collection and recurses only into folder
    ''' entries, so the tag tree mirrors the Variables parent links. Each node's Tag holds the
    ''' variable's Type.
    ''' </summary>
    Private Sub BuildTagList(ByVal oTreeNodeCollection As TreeNodeCollection, ByVal nParent As Integer)
        Dim sSQL As String
        Dim oDataRows() As DataRow
        Dim oDataRow As DataRow
        Dim oTreeNode As TreeNode
        Dim sDescription As String

        sSQL = "[parent]=" & CStr(nParent)
        oDataRows = dsUHMITags.Tables("Variables").Select(sSQL)
        If oDataRows.Length = 0 Then
            Exit Sub
        End If
        For Each oDataRow In oDataRows
            oTreeNode = New TreeNode
            oTreeNode.Text = ADOSupport.GetCleanValue(oDataRow("Name"))
            oTreeNode.Tag = oDataRow("Type")
            ' Tags show their description after " - ", which both the search and
            ' tvUHMITags_AfterSelect depend on.
            If oTreeNode.Tag = CInt(Consts.VariableType.Tag) Then
                sDescription = ADOSupport.GetCleanValue(oDataRow("Description"))
                If sDescription <> "" Then
                    oTreeNode.Text &= " - " & sDescription
                End If
            End If

            oTreeNodeCollection.Add(oTreeNode)
            If oDataRow("Type") = CInt(VariableUHMITagTypesEnum.uttMenu) Then    'If Folder
                Call BuildTagList(oTreeNode.Nodes, CInt(oDataRow("Id")))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fills dsUHMITags from the adapter set up with the form's fields; BuildTagList reads only
    ''' this table.
    ''' </summary>
    Private Sub GetVariablesDataSet()
        oSqlDataAdapterTags.Fill(dsUHMITags, "Variables")
    End Sub
#Region "Drag Drop"
    ''' <summary>
    ''' Selects the node under the pointer and, for a leaf only, records it for dragging and sets a
    ''' drag threshold box centred on the press point.
    ''' </summary>
    Private Sub TagList_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tvUHMITags.MouseDown
        tvUHMITags.SelectedNode = tvUHMITags.GetNodeAt(e.X, e.Y)
        If tvUHMITags.SelectedNode Is Nothing Then Return
        ' Nodes with children are not dragged.
        If tvUHMITags.SelectedNode.Nodes.Count <> 0 Then Return
        oItemToDrag = tvUHMITags.SelectedNode
        Dim sizeDragTriggerRectangle As Size = System.Windows.Forms.SystemInformation.DragSize
        ' Example: with a drag size of 4 by 4 and a press at (100, 50), the box is (98, 48) with
        ' size 4 by 4.
        dragBoxFromMouseDown = New Rectangle(New Point( _
        e.X - (sizeDragTriggerRectangle.Width / 2),  _
        e.Y - (sizeDragTriggerRectangle.Height / 2)), sizeDragTriggerRectangle)

    End Sub
    ''' <summary>
    ''' Releasing the button cancels any pending drag.
    ''' </summary>
    Private Sub TagList_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tvUHMITags.MouseUp
        dragBoxFromMouseDown = Rectangle.Empty
    End Sub
    ''' <summary>
    ''' Starts a copy drag of the recorded leaf once the left button is held and the pointer has
    ''' left the threshold box.
    ''' </summary>
    Private Sub TagList_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tvUHMITags.MouseMove
        If (e.Button And MouseButtons.Left) = MouseButtons.Left Then
            If (dragBoxFromMouseDown <> Rectangle.Empty And _
                                 Not dragBoxFromMouseDown.Contains(e.X, e.Y)) Then
                ' Proceed with the drag operation, set the value on the item being dragged.
                screenOffset = SystemInformation.WorkingArea.Location
                If oItemToDrag Is Nothing Then
                    Exit Sub
                End If
                Call tvUHMITags.DoDragDrop(oItemToDrag, DragDropEffects.Copy)
            End If
        End If
    End Sub
#End Region

End Class
