' Copies one column's configuration into another through m_oCopyClass and maintains the state
' grids of an overview column. Paste reads that object and writes its fields back into the form's
' controls. For caption and sectional columns it also replaces the current nSectionId and
' nColumnId rows of the "Statuses" table in dsStatuses. The grid handlers keep each state's Index
' numbered from zero in display order, and MoveState reorders states through oBSStatuses. Edits
' raise bDirty and bUpdateColumn, which CheckForUpdates reads to decide whether UpdateColumn and
' UpdateColumnVSection must run.
Imports System.Data.SqlClient
Imports FendaToCommon.CommonGlobal
Imports FendaToCommon.ADOSupport

Partial Public Class frmOverviewTags
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pastes the copied column into the one now open. bStates replaces its state rows and bOther
    ''' overwrites its register and status-type fields. The Value Feedback and Setpoint branches
    ''' ignore both flags and always fill every field they handle.
    ''' </summary>
    Public Sub Paste(ByVal bStates As Boolean, ByVal bOther As Boolean)
        ' With nothing copied there is nothing to paste, so the call returns before the progress
        ' label is touched.
        If m_oCopyClass Is Nothing Then
            Exit Sub
        End If

        goNonMdiMain.lblCurrentProgress.Visible = True
        goNonMdiMain.lblCurrentProgress.Text = "Paste"


        ' Fields are stored per column type, so pasting works only between columns of the same
        ' type; a Setpoint copy onto a Value Feedback column is refused here with a message.
        If cboColumnType.Text <> m_oCopyClass.sColumnType Then
            MsgBox("Column types don't match.")
            Exit Sub
        End If

        m_oCopyClass.sColumnType = cboColumnType.Text

        If m_oCopyClass.sColumnType = "Value Feedback" Then
            txtExpression.Text = m_oCopyClass.sExpression
            chkBargraphEnabled.Checked = m_oCopyClass.bBargraphEnabled
            txtBargraphMin.Text = m_oCopyClass.fdBargraphMin
            txtBargraphMax.Text = m_oCopyClass.fdBargraphMax
            txtSetpointExpression.Text = m_oCopyClass.sSetpointExpression
            txtUnits.Text = m_oCopyClass.sUnitsOverride
            txtFormatString.Text = m_oCopyClass.sFormatStringOverride
        ElseIf m_oCopyClass.sColumnType = "Setpoint" Then
            ' Setpoint columns map the copy's expression fields onto the PLC value boxes, and
            ' registers 1 to 14 carry the remaining settings as strings.
            txtValueFromPLC.Text = m_oCopyClass.sExpression
            txtSetpointMin.Text = m_oCopyClass.fdBargraphMin
            txtSetpointMax.Text = m_oCopyClass.fdBargraphMax
            txtValueToPLC.Text = m_oCopyClass.sSetpointExpression
            txtSetpointUnits.Text = m_oCopyClass.sUnitsOverride
            txtSetpointFormatString.Text = m_oCopyClass.sFormatStringOverride
            txtBitToPLC.Text = m_oCopyClass.sRegister1
            txtBitFromPLC.Text = m_oCopyClass.sRegister2
            txtSetpointMin.Text = m_oCopyClass.sRegister3
            txtSetpointMax.Text = m_oCopyClass.sRegister4
            txtTextLine1.Text = m_oCopyClass.sRegister5
            txtTextLine2.Text = m_oCopyClass.sRegister6
            txtLargeIncrement.Text = m_oCopyClass.sRegister7
            txtSmallIncrement.Text = m_oCopyClass.sRegister8
            txtSmallDecrement.Text = m_oCopyClass.sRegister9
            txtLargeDecrement.Text = m_oCopyClass.sRegister10
            txtControllerValue.Text = m_oCopyClass.sRegister11
            ' Register 12 holds the storage flag as text, so only the exact string "1" checks the
            ' box; "0", "" or "True" leave it unchecked.
            chkDatabaseStorageEnabled.Checked = (m_oCopyClass.sRegister12 = "1")
            ' Registers 13 and 14 hold colours in the serialized form that DeSerializeColor reads
            ' back.
            cpForegroundColor.Color = DeSerializeColor(m_oCopyClass.sRegister13)
            cpBackgroundColor.Color = DeSerializeColor(m_oCopyClass.sRegister14)
        ElseIf m_oCopyClass.sColumnType = "Sectional Control" Then
            ' State paste is a replace, not a merge: the column's current rows are removed first,
            ' then one row is added per copied state.
            If bStates = True Then
                Dim sFilter As String
                ' The filter is a DataTable expression built from the numeric ids; section 3 and
                ' column 7 give "[sectionid]=3 and [columnid]=7", which matches rows of every
                ' pushbutton (OtherId) of that column.
                sFilter = "[sectionid]=" & nSectionId & " and [columnid]=" & nColumnId
                Dim oRows() As DataRow
                oRows = dsStatuses.Tables("Statuses").Select(sFilter, "[index] asc")
                If oRows.Length > 0 Then
                    Dim loop1 As Integer
                    For loop1 = 0 To oRows.Length - 1
                        ' Delete marks stored rows as Deleted so the next save removes them, while
                        ' rows added since the last save are dropped at once. Select returned an
                        ' array, so deleting while looping over it does not disturb the loop.
                        oRows(loop1).Delete()
                    Next
                End If
                ' Each dictionary key becomes the new row's Index, so pasted states keep the
                ' copied numbering and order instead of following the target's old rows.
                For Each Item As KeyValuePair(Of Integer, StateClass) In m_oCopyClass.oStates
                    Dim oDR As DataRow
                    oDR = dsStatuses.Tables("Statuses").NewRow
                    ' Identity columns come from the open column and the current server, not from
                    ' the copy, so the new rows belong to the column being edited.
                    oDR("ColumnId") = nColumnId
                    oDR("ServerId") = gnServerId
                    oDR("SectionId") = nSectionId
                    ' OtherId ties a sectional-control state to one pushbutton, so it travels with
                    ' the state.
                    oDR("OtherId") = Item.Value.OtherId
                    oDR("Index") = Item.Key
                    oDR("Else") = Item.Value.Else
                    oDR("Caption") = Item.Value.Caption
                    oDR("Expression") = Item.Value.Expression
                    oDR("ForegroundColor") = Item.Value.ForegroundColor
                    oDR("BackgroundColor") = Item.Value.BackgroundColor
                    dsStatuses.Tables("Statuses").Rows.Add(oDR)
                Next
            End If
            If bOther = True Then
                UpdateStatusTypeByString(m_oCopyClass.sStatusType)
                txtSCGroupName.Text = m_oCopyClass.sRegister1
                txtSCSetpoint.Text = m_oCopyClass.sRegister2
                txtSCDownloadBit.Text = m_oCopyClass.sRegister3
                txtSCMin.Text = m_oCopyClass.sRegister4
                txtSCMax.Text = m_oCopyClass.sRegister5
                txtSCFeedbackVariable.Text = m_oCopyClass.sRegister6
                txtSCIncrease.Text = m_oCopyClass.sRegister8
                txtSCDecrease.Text = m_oCopyClass.sRegister9
                txtSCPushbuttonVariable0.Text = m_oCopyClass.sRegister10
                txtSCPushbuttonVariable1.Text = m_oCopyClass.sRegister11
                txtSCPushbuttonVariable2.Text = m_oCopyClass.sRegister12
                txtSCPushbuttonVariable3.Text = m_oCopyClass.sRegister13
                txtSCPushbuttonVariable4.Text = m_oCopyClass.sRegister14
                txtSCSetpointFeedback.Text = m_oCopyClass.sRegister15
            End If
        ElseIf m_oCopyClass.sColumnType = "Caption Feedback" Or m_oCopyClass.sColumnType = "Caption PB Feedback" Then
            If bStates = True Then
                Dim sFilter As String
                sFilter = "[sectionid]=" & nSectionId & " and [columnid]=" & nColumnId
                Dim oRows() As DataRow
                oRows = dsStatuses.Tables("Statuses").Select(sFilter, "[index] asc")
                If oRows.Length > 0 Then
                    Dim loop1 As Integer
                    For loop1 = 0 To oRows.Length - 1
                        oRows(loop1).Delete()
                    Next
                End If
                ' This is the same replace as in the sectional branch. Caption states carry no
                ' OtherId, so that column is not set in the new rows.
                For Each Item As KeyValuePair(Of Integer, StateClass) In m_oCopyClass.oStates
                    Dim oDR As DataRow
                    oDR = dsStatuses.Tables("Statuses").NewRow
                    oDR("ColumnId") = nColumnId
                    oDR("ServerId") = gnServerId
                    oDR("SectionId") = nSectionId
                    oDR("Index") = Item.Key
                    oDR("Else") = Item.Value.Else
                    oDR("Caption") = Item.Value.Caption
                    oDR("Expression") = Item.Value.Expression
                    oDR("ForegroundColor") = Item.Value.ForegroundColor
                    oDR("BackgroundColor") = Item.Value.BackgroundColor
                    dsStatuses.Tables("Statuses").Rows.Add(oDR)
                Next
            End If
            If bOther = True Then
                ' Only Caption PB Feedback has a status type and registers to paste. For plain
                ' Caption Feedback, bOther changes nothing.
                If m_oCopyClass.sColumnType = "Caption PB Feedback" Then
                    UpdateStatusTypeByString(m_oCopyClass.sStatusType)
                    txtRegister1.Text = m_oCopyClass.sRegister1
                    txtRegister2.Text = m_oCopyClass.sRegister2
                    txtRegister3.Text = m_oCopyClass.sRegister3
                    txtRegister4.Text = m_oCopyClass.sRegister4
                    txtRegister5.Text = m_oCopyClass.sRegister5
                    txtRegister6.Text = m_oCopyClass.sRegister6
                    txtRegister7.Text = m_oCopyClass.sRegister7
                    txtRegister8.Text = m_oCopyClass.sRegister8
                    txtRegister9.Text = m_oCopyClass.sRegister9
                    txtRegister10.Text = m_oCopyClass.sRegister10
                    txtRegister11.Text = m_oCopyClass.sRegister11
                    txtRegister12.Text = m_oCopyClass.sRegister12
                    txtRegister13.Text = m_oCopyClass.sRegister13
                    txtRegister14.Text = m_oCopyClass.sRegister14
                    txtRegister15.Text = m_oCopyClass.sRegister15
                    txtRegister16.Text = m_oCopyClass.sRegister16
                    txtRegister17.Text = m_oCopyClass.sRegister17
                    txtRegister18.Text = m_oCopyClass.sRegister18
                    txtRegister19.Text = m_oCopyClass.sRegister19
                    txtRegister20.Text = m_oCopyClass.sRegister20
                    txtRegister21.Text = m_oCopyClass.sRegister21
                    txtRegister22.Text = m_oCopyClass.sRegister22
                    txtRegister23.Text = m_oCopyClass.sRegister23
                    txtRegister24.Text = m_oCopyClass.sRegister24
                    txtRegister25.Text = m_oCopyClass.sRegister25
                    txtRegister26.Text = m_oCopyClass.sRegister26
                    txtRegister27.Text = m_oCopyClass.sRegister27
                    txtRegister28.Text = m_oCopyClass.sRegister28
                    txtRegister29.Text = m_oCopyClass.sRegister29
                    txtRegister30.Text = m_oCopyClass.sRegister30
                End If
            End If
        End If
    End Sub
    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        Copy()
    End Sub
    ''' <summary>
    ''' The single Paste button takes both states and other settings; btnPasteStates and
    ''' btnPasteOther below take one part each.
    ''' </summary>
    Private Sub btnPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaste.Click
        Paste(True, True)
    End Sub
    Private Sub dgvStatuses_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvStatuses.CellEnter
        ' Entering a colour cell starts editing at once, so its editor opens without a second
        ' click or key press. Other columns keep the grid's normal behaviour.
        Select Case dgvStatuses.Columns(e.ColumnIndex).Name
            Case "ForegroundColor", "BackgroundColor"
                dgvStatuses.BeginEdit(True)
            Case Else
        End Select
    End Sub
    Private Sub dgvSCFeedbacks_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSCFeedbacks.CellEnter
        Select Case dgvSCFeedbacks.Columns(e.ColumnIndex).Name
            Case "ForegroundColor", "BackgroundColor"
                dgvSCFeedbacks.BeginEdit(True)
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Returns one more than the largest Index shown in the grid. Because it starts from -1, an
    ''' empty grid gives 0; indexes 0, 1 and 3 give 4, so gaps are not refilled.
    ''' </summary>
    Private Function GetNextIndex() As Integer
        Dim nRtn As Integer
        nRtn = -1
        For Each oDR As DataGridViewRow In dgvStatuses.Rows
            nRtn = Max(nRtn, oDR.Cells("Index").Value)
        Next
        Return nRtn + 1
    End Function
    ''' <summary>
    ''' Works like GetNextIndex over the feedback grid, but skips cells with no value, such as the
    ''' Index cell of the row being added.
    ''' </summary>
    Private Function GetNextFeedbackIndex(ByVal nOtherId As Integer) As Integer
        Dim nRtn As Integer
        nRtn = -1
        For Each oDR As DataGridViewRow In dgvSCFeedbacks.Rows
            If oDR.Cells("Index").Value Is Nothing = True Then
            Else
                nRtn = Max(nRtn, oDR.Cells("Index").Value)
            End If
        Next
        Return nRtn + 1
    End Function
    ''' <summary>
    ''' Fills a row the user starts in the grid: it belongs to the open section and column, uses the
    ''' system colour names ControlText and Control, and takes the next free Index.
    ''' </summary>
    Private Sub dgvStatuses_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvStatuses.DefaultValuesNeeded
        e.Row.Cells("ColumnId").Value = nColumnId
        e.Row.Cells("SectionId").Value = nSectionId
        e.Row.Cells("ForegroundColor").Value = "ControlText"
        e.Row.Cells("BackgroundColor").Value = "Control"
        e.Row.Cells("Index").Value = GetNextIndex()
        e.Row.Cells("ServerId").Value = gnServerId
    End Sub
    ''' <summary>
    ''' Handling DataError stops the grid from showing its default error dialog; bad cell values are
    ''' only written to the console.
    ''' </summary>
    Private Sub dgvSCFeedbacks_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvSCFeedbacks.DataError
        Console.Write(e.Exception)
    End Sub
    Private Sub dgvSCFeedbacks_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvSCFeedbacks.DefaultValuesNeeded
        ' A new feedback row needs a pushbutton to belong to, so the first one is picked when none
        ' is selected. That also raises cboSCControlPbs_SelectedIndexChanged, which refilters the
        ' rows.
        If cboSCControlPbs.SelectedIndex = -1 Then
            cboSCControlPbs.SelectedIndex = 0
        End If
        e.Row.Cells("ColumnId").Value = nColumnId
        e.Row.Cells("SectionId").Value = nSectionId
        ' The pushbutton's list position is stored as OtherId, matching the otherid filter applied
        ' when the list selection changes.
        e.Row.Cells("OtherId").Value = cboSCControlPbs.SelectedIndex
        e.Row.Cells("ForegroundColor").Value = "ControlText"
        e.Row.Cells("BackgroundColor").Value = "Control"
        e.Row.Cells("Index").Value = GetNextFeedbackIndex(cboSCControlPbs.SelectedIndex)
        e.Row.Cells("ServerId").Value = gnServerId
    End Sub
    ''' <summary>
    ''' Order matters, since each size below reads one set just before it. With Panel2 600 high and
    ''' gbStatus.Top 40, gbStatus becomes 550 high. A 100-high register group then sits at 440, a
    ''' 13-high label at 417, and a grid starting at 20 becomes 387 high.
    ''' </summary>
    Private Sub frmOverviewTags_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The width leaves gbFeedback's left offset on both sides plus 30 pixels; Panel2 800 wide
        ' with gbFeedback.Left 10 gives 750.
        gbStatus.Width = SplitContainer1.Panel2.Width - 30 - 2 * (gbFeedback.Left)
        gbStatus.Height = SplitContainer1.Panel2.Height - gbStatus.Top - 10
        gbStatusRegisters.Top = gbStatus.Height - gbStatusRegisters.Height - 10
        gbStatusRegisters.Width = gbStatus.Width - gbStatusRegisters.Left - 10
        gbSectionalControl.Width = SplitContainer1.Panel2.Width - 30 - 2 * (gbFeedback.Left)
        lblStatusType.Top = gbStatusRegisters.Top - lblStatusType.Height - 10
        cboStatusType.Top = lblStatusType.Top
        dgvStatuses.Width = gbStatus.Width - dgvStatuses.Left - 10
        dgvStatuses.Height = lblStatusType.Top - 10 - dgvStatuses.Top
        dgvSCFeedbacks.Width = gbSectionalControl.Width - dgvSCFeedbacks.Left - 10

    End Sub
    ''' <summary>
    ''' After a delete, indexes are renumbered to row positions so they stay 0..n-1. Rows 0,1,2,3
    ''' with row 1 deleted leave 0,2,3, which become 0,1,2. A row whose Index is DBNull is skipped.
    ''' </summary>
    Private Sub dgvStatuses_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvStatuses.UserDeletedRow
        Dim loop1 As Integer
        For loop1 = 0 To dgvStatuses.Rows.Count - 1
            If IsDBNull(dgvStatuses.Rows(loop1).Cells("Index").Value) = False Then
                If dgvStatuses.Rows(loop1).Cells("Index").Value <> loop1 Then
                    dgvStatuses.Rows(loop1).Cells("Index").Value = loop1
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' This is the same renumbering for the feedback grid, applied to the rows it currently shows.
    ''' </summary>
    Private Sub dgvSCFeedbacks_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvSCFeedbacks.UserDeletedRow
        Dim loop1 As Integer
        For loop1 = 0 To dgvSCFeedbacks.Rows.Count - 1
            If IsDBNull(dgvSCFeedbacks.Rows(loop1).Cells("Index").Value) = False Then
                If dgvSCFeedbacks.Rows(loop1).Cells("Index").Value <> loop1 Then
                    dgvSCFeedbacks.Rows(loop1).Cells("Index").Value = loop1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Both move-up buttons share this handler, as do both move-down buttons below, because
    ''' MoveState works on oBSStatuses rather than on either grid.
    ''' </summary>
    Private Sub btnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click, btnMoveSCStateUp.Click
        MoveState(-1)
    End Sub
    Private Sub btnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click, btnMoveSCStateDown.Click
        MoveState(1)
    End Sub
    ''' <summary>
    ''' Swaps the Index of the selected state with the one nStep rows away in oBSStatuses, which
    ''' both grids show in Index order; the sort then shows the state in its new place and the next
    ''' save stores the order. The ends and a row still being added stay as they are.
    ''' </summary>
    Private Sub MoveState(ByVal nStep As Integer)
        Dim nOther As Integer = oBSStatuses.Position + nStep
        If oBSStatuses.Position < 0 Or nOther < 0 Or nOther >= oBSStatuses.Count Then
            Exit Sub
        End If
        Dim oRow As DataRowView = oBSStatuses.Current
        Dim oOtherRow As DataRowView = oBSStatuses(nOther)
        If oRow.IsNew Or oOtherRow.IsNew Then
            Exit Sub
        End If
        Dim nIndex As Integer = oRow("Index")
        oRow("Index") = oOtherRow("Index")
        oOtherRow("Index") = nIndex
        oRow.EndEdit()
        oOtherRow.EndEdit()
        ' The selection follows the moved state, so repeated clicks keep moving the same state.
        oBSStatuses.Position = nOther
    End Sub

    ''' <summary>
    ''' Pastes only the copied states; registers and status type of caption and sectional columns
    ''' stay as they are.
    ''' </summary>
    Private Sub btnPasteStates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPasteStates.Click
        Paste(True, False)
    End Sub
    ''' <summary>
    ''' Pastes only registers and status type, leaving the state rows of caption and sectional
    ''' columns untouched.
    ''' </summary>
    Private Sub btnPasteOther_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPasteOther.Click
        Paste(False, True)
    End Sub
    ''' <summary>
    ''' Saves the open column when anything has changed; with no column or section open (-1), there
    ''' is nothing to save.
    ''' </summary>
    Public Sub CheckForUpdates()
        If nColumnId = -1 Or nSectionId = -1 Then
            Return
        End If
        ' Three things count as a change: bUpdateColumn from limit fields, pending row changes in
        ' dsStatuses (such as a paste or reorder), and bDirty from text edits. None of the flags
        ' is reset here.
        If bUpdateColumn = True Or dsStatuses.HasChanges() Or bDirty Then
            UpdateColumn()
            UpdateColumnVSection()
        End If
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only for text boxes attached to it at run time; a sender
    ''' that is not a TextBox makes DirectCast throw.
    ''' </summary>
    Private Sub txtSomeTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        bDirty = True

        Select Case DirectCast(sender, TextBox).Name
            ' Any text edit marks the form dirty, and the bargraph and setpoint limit boxes also
            ' flag the column itself for update.
            Case "txtBargraphMin", "txtBargraphMax", "txtSetpointBargraphMin", "txtSetpointBargraphMax"
                bUpdateColumn = True
            Case Else
        End Select

    End Sub
    ''' <summary>
    ''' Changes made while bChangedViaCode is set are ignored, so setting the box from code does not
    ''' flag the column for update.
    ''' </summary>
    Private Sub chkSetpointBargraphEnabled_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If bChangedViaCode = False Then
            bUpdateColumn = True
        End If
    End Sub
    ''' <summary>
    ''' Switching pushbutton shows only that pushbutton's variable box and limits oBSStatuses to its
    ''' states, then repairs their indexes.
    ''' </summary>
    Private Sub cboSCControlPbs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSCControlPbs.SelectedIndexChanged
        Dim loop1 As Integer
        ' The five boxes txtSCPushbuttonVariable0 to 4 are found by name in gbSectionalControl;
        ' with no selection (-1), all of them stay hidden.
        For loop1 = 0 To 4
            gbSectionalControl.Controls("txtSCPushbuttonVariable" & loop1).Visible = (loop1 = cboSCControlPbs.SelectedIndex)
        Next
        Dim sFilter As String
        ' Adding otherid narrows the filter to one pushbutton; section 3, column 7 and pushbutton
        ' 2 give "[sectionid]=3 and [columnid]=7 and [otherid]=2".
        sFilter = "[sectionid]=" & nSectionId & " and [columnid]=" & nColumnId & " and [otherid]=" & cboSCControlPbs.SelectedIndex
        oBSStatuses.Sort = "Index Asc"
        oBSStatuses.Filter = sFilter
        Dim bMsgBoxDisplay As Boolean = True
        Dim oRows() As DataRow
        ' The table is queried directly with the same filter, so every matching row is checked in
        ' Index order.
        oRows = dsStatuses.Tables("Statuses").Select(sFilter, "[index] asc")
        If oRows.Length = 0 Then
            Exit Sub
        End If
        ' Indexes must run 0..n-1 in order, so 0, 2, 5 become 0, 1, 2. The message is shown once,
        ' however many rows change.
        For loop1 = 0 To oRows.Length - 1
            If oRows(loop1).Item("Index") <> loop1 Then
                oRows(loop1).Item("Index") = loop1
                If bMsgBoxDisplay Then
                    MsgBox("Indexes were misconfigured and adjusted.")
                    bMsgBoxDisplay = False
                End If

            End If
        Next
    End Sub
    ''' <summary>
    ''' Increase and decrease registers apply only to the Inc / Dec control type, so both boxes are
    ''' disabled for any other choice.
    ''' </summary>
    Private Sub cboSCControlType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSCControlType.SelectedIndexChanged
        Select Case cboSCControlType.Text
            Case "Inc / Dec"
                txtSCIncrease.Enabled = True
                txtSCDecrease.Enabled = True
            Case Else
                txtSCIncrease.Enabled = False
                txtSCDecrease.Enabled = False
        End Select
    End Sub
    ''' <summary>
    ''' Counts the word rows of a named user-defined drive diagnostics screen. It falls back to 20
    ''' when the name is empty or the query fails.
    ''' </summary>
    Private Function GetMaxUserDefinedRegister(sScreenName As String) As Integer
        Dim nRtn As Integer = 20
        If sScreenName = "" Then
        Else
            Dim oSQLReader As SqlDataReader = Nothing
            Try
                ' Single quotes in the name are doubled so it stays one SQL string literal.
                ' Because of the left join, a screen with no words still counts as 1, and an
                ' unknown name gives 0.
                oSQLReader = ExecuteSQLWithReturn("Select Count(*) From UserDefinedDriveDiagnosticsScreens US Left Join UserDefinedDriveDiagnosticsScreenWords UW On US.Id = UW.UserDefinedDriveDiagnosticsScreenId Where US.Name = '" & sScreenName.Replace("'", "''") & "'", gsConnectionString, 30)
                If oSQLReader.Read Then
                    nRtn = GetCleanIntegerValue(oSQLReader.Item(0))
                End If
            Catch ex As Exception
            Finally
                ' The reader is closed even after an error, which the empty Catch swallows,
                ' leaving the default of 20.
                If Not oSQLReader Is Nothing Then
                    If oSQLReader.IsClosed = False Then
                        oSQLReader.Close()
                    End If
                End If
            End Try
        End If
        Return nRtn
    End Function

End Class
