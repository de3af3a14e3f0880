' Shows or hides this form's editing panels to match the chosen column type and status type, and
' snapshots the current column's settings into m_oCopyClass. Picking a column type runs
' UpdateColumnTypeControls, which for "Caption PB Feedback" chains into UpdateStatusTypeControls;
' that in turn calls the SetStatusRegisters routine matching the status type. The column-type and
' bargraph handlers check bChangedViaCode, so loading values from code does not set bUpdateColumn.
' Copy reads the visible controls for the current column type, plus the Statuses rows for
' nSectionId and nColumnId, into a fresh CopyClass.
Option Strict Off
Option Explicit On

Imports FendaToCommon.CommonGlobal

Partial Public Class frmOverviewTags
    Inherits System.Windows.Forms.Form

#Region "Apply Changes"
    ''' <summary>
    ''' Matching is on the combo's Text, compared exactly and case-sensitively (Option Compare
    ''' defaults to Binary), so any text that differs even in case from a built-in name falls
    ''' through to Case Else.
    ''' </summary>
    Private Sub UpdateStatusTypeControls()
        Select Case cboStatusType.Text
            ' These two types have no registers to edit, so the register group is hidden and no
            ' SetStatusRegisters routine runs.
            Case "Events", "None - Don't display Pushbutton"
                gbStatusRegisters.Visible = False

            Case ".Net Custom"
                gbStatusRegisters.Visible = True
                SetStatusRegistersdotNetCustom()

            Case "DCS800"
                gbStatusRegisters.Visible = True
                SetStatusRegistersDCS800()

            Case "ACS800 - Systems"
                gbStatusRegisters.Visible = True
                SetStatusRegistersACS800Systems()

            Case "ACS800 - Systems With Control And Status Words"
                gbStatusRegisters.Visible = True
                SetStatusRegistersACS800SystemsWithControlAndStatusWords()

            Case "ACS800 - Supply"
                gbStatusRegisters.Visible = True
                SetStatusRegistersACS800Supply()

            Case "ACS800 - Standard"
                gbStatusRegisters.Visible = True
                SetStatusRegistersACS800Standard()

            Case "GPP 4 Card Set"
                gbStatusRegisters.Visible = True
                SetStatusRegistersGPP4CardSet()

            Case "GV 3000"
                gbStatusRegisters.Visible = True
                SetStatusRegistersGV3000()

            Case "FP 3000"
                gbStatusRegisters.Visible = True
                SetStatusRegistersFP3000()

            Case "SA 3000"
                gbStatusRegisters.Visible = True
                SetStatusRegistersSA3000()

            Case "SA 3000 Parallel 1"
                gbStatusRegisters.Visible = True
                SetStatusRegistersSA3000Parallel1()

            Case "SA 3000 Parallel 2"
                gbStatusRegisters.Visible = True
                SetStatusRegistersSA3000Parallel2()

            Case "SA 3000 Parallel 3"
                gbStatusRegisters.Visible = True
                SetStatusRegistersSA3000Parallel3()

            Case "SB 3000 Parallel 1"
                gbStatusRegisters.Visible = True
                SetStatusRegistersSB3000Parallel1()

            Case "SB 3000 Parallel 2"
                gbStatusRegisters.Visible = True
                SetStatusRegistersSB3000Parallel2()

            Case "SB 3000 Parallel 3"
                gbStatusRegisters.Visible = True
                SetStatusRegistersSB3000Parallel3()

            Case "SIGMA Custom"
                gbStatusRegisters.Visible = True
                SetStatusRegistersSIGMACustom()

            Case "SD3000 Non-Regenerative"
                gbStatusRegisters.Visible = True
                SetStatusRegistersSD3000()

            Case "SD3000 Regenerative"
                gbStatusRegisters.Visible = True
                SetStatusRegistersSD3000R()

            Case "SD3000 Plus Non-Regenerative"
                gbStatusRegisters.Visible = True
                SetStatusRegistersSD3000Plus()

            Case "SD3000 Plus Regenerative"
                gbStatusRegisters.Visible = True
                SetStatusRegistersSD3000RPlus()

            Case "PowerFlex 700S"
                gbStatusRegisters.Visible = True
                SetStatusRegistersPowerFlex700S()

            Case "PowerFlex 700SII"
                gbStatusRegisters.Visible = True
                SetStatusRegistersPowerFlex700SII()

            Case "PowerFlex 700VC"
                gbStatusRegisters.Visible = True
                SetStatusRegistersPowerFlex700VC()

            Case "PowerFlex Digital DC"
                gbStatusRegisters.Visible = True
                SetStatusRegistersPowerFlexDigitalDC()

            Case "PowerFlex 755"
                gbStatusRegisters.Visible = True
                SetStatusRegistersPowerFlex755()

            Case "PowerFlex 700DC"
                gbStatusRegisters.Visible = True
                SetStatusRegistersPowerFlex700DC()

            Case "GE Vacon LV7000 Drive"
                gbStatusRegisters.Visible = True
                SetStatusRegistersGEVaconLV7000Drive()

            Case "GE Vacon LV7000 Source"
                gbStatusRegisters.Visible = True
                SetStatusRegistersGEVaconLV7000Source()

            Case "Set Bit PB / Don't Change Screens"
                gbStatusRegisters.Visible = True
                SetStatusRegistersSetBitPB()

            ' Any name that is not built in is treated as a user-defined status type identified by
            ' the Id of its ValueIdComboBoxItem.
            Case Else
                gbStatusRegisters.Visible = True
                Dim oComboBoxItem As ValueIdComboBoxItem
                ' -1 means no id: nothing is selected, for example when the text was set without
                ' choosing a list item.
                Dim nStatusTypeId As Integer = -1
                If cboStatusType.SelectedItem IsNot Nothing Then
                    oComboBoxItem = CType(cboStatusType.SelectedItem, ValueIdComboBoxItem)
                    nStatusTypeId = oComboBoxItem.Id
                End If
                ' OrElse skips the user-defined lookup when there is no id; the unknown layout is
                ' used either when there is no id or when SetStatusRegistersUserDefined returns
                ' False.
                If nStatusTypeId = -1 OrElse Not SetStatusRegistersUserDefined(nStatusTypeId) Then
                    SetStatusRegistersUnknown()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Unlike the column-type and bargraph handlers, this one leaves bUpdateColumn as it is and
    ''' only refreshes the register layout.
    ''' </summary>
    Private Sub cboStatusType_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboStatusType.SelectedIndexChanged
        UpdateStatusTypeControls()
    End Sub
    ''' <summary>
    ''' Each known column type shows exactly one of the four group boxes, and an unknown or empty
    ''' type shows none. The status-type label, combo and register group are toggled only in the two
    ''' caption branches, so other branches leave them as they were.
    ''' </summary>
    Private Sub UpdateColumnTypeControls()
        Select Case cboColumnType.Text
            Case "Value Feedback"
                gbFeedback.Visible = True
                gbStatus.Visible = False
                gbSetpoint.Visible = False
                gbSectionalControl.Visible = False
            Case "Caption Feedback"
                gbFeedback.Visible = False
                gbStatus.Visible = True
                gbSetpoint.Visible = False
                gbSectionalControl.Visible = False
                ' Plain caption feedback edits states only, so the pushbutton status-type controls
                ' are hidden inside the status group.
                lblStatusType.Visible = False
                cboStatusType.Visible = False
                gbStatusRegisters.Visible = False
            Case "Caption PB Feedback"
                gbFeedback.Visible = False
                gbStatus.Visible = True
                gbSetpoint.Visible = False
                gbSectionalControl.Visible = False
                lblStatusType.Visible = True
                cboStatusType.Visible = True
                ' The order matters here. The group is shown first, then UpdateStatusTypeControls
                ' decides its final visibility. For "Events" or "None - Don't display Pushbutton"
                ' it is hidden again, and for other types its registers are relabelled.
                gbStatusRegisters.Visible = True
                UpdateStatusTypeControls()
            Case "Setpoint"
                gbFeedback.Visible = False
                gbStatus.Visible = False
                gbSetpoint.Visible = True
                gbSectionalControl.Visible = False
            Case "Sectional Control"
                gbFeedback.Visible = False
                gbStatus.Visible = False
                gbSetpoint.Visible = False
                gbSectionalControl.Visible = True
            Case Else
                gbFeedback.Visible = False
                gbStatus.Visible = False
                gbSetpoint.Visible = False
                gbSectionalControl.Visible = False
        End Select
    End Sub
    ''' <summary>
    ''' bChangedViaCode separates user edits from programmatic loading, so filling the form does not
    ''' mark the column as changed. The layout is refreshed in both cases.
    ''' </summary>
    Private Sub cboColumnType_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboColumnType.SelectedIndexChanged
        If Not bChangedViaCode Then
            bUpdateColumn = True
        End If
        UpdateColumnTypeControls()
    End Sub
    ''' <summary>
    ''' The minimum, maximum and setpoint expression are editable only while the bargraph is
    ''' enabled. Their text is not cleared when they are disabled.
    ''' </summary>
    Private Sub UpdateBargraphControls()
        txtBargraphMin.Enabled = chkBargraphEnabled.Checked
        txtBargraphMax.Enabled = chkBargraphEnabled.Checked
        txtSetpointExpression.Enabled = chkBargraphEnabled.Checked
    End Sub
    Private Sub chkBargraphEnabled_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkBargraphEnabled.CheckedChanged
        If Not bChangedViaCode Then
            bUpdateColumn = True
        End If
        UpdateBargraphControls()
    End Sub

#End Region

    ''' <summary>
    ''' The label shown on goNonMdiMain is not hidden again here. The previous m_oCopyClass is
    ''' replaced, so only the latest copied column is held. For a column type matched by none of the
    ''' branches, only sColumnType is stored.
    ''' </summary>
    Public Sub Copy()

        goNonMdiMain.lblCurrentProgress.Visible = True
        goNonMdiMain.lblCurrentProgress.Text = "Copy"

        m_oCopyClass = New CopyClass
        m_oCopyClass.sColumnType = cboColumnType.Text
        If m_oCopyClass.sColumnType = "Value Feedback" Then
            m_oCopyClass.sExpression = txtExpression.Text
            m_oCopyClass.bBargraphEnabled = chkBargraphEnabled.Checked
            ' Assigning Text straight to the bargraph fields relies on Option Strict Off, so any
            ' conversion to the fields' declared type happens at run time.
            m_oCopyClass.fdBargraphMin = txtBargraphMin.Text
            m_oCopyClass.fdBargraphMax = txtBargraphMax.Text
            m_oCopyClass.sSetpointExpression = txtSetpointExpression.Text
            m_oCopyClass.sUnitsOverride = txtUnits.Text
            m_oCopyClass.sFormatStringOverride = txtFormatString.Text
        ElseIf m_oCopyClass.sColumnType = "Setpoint" Then
            ' Setpoint reuses the feedback fields. sExpression holds the value read from the PLC
            ' and sSetpointExpression holds the value sent to it.
            m_oCopyClass.sExpression = txtValueFromPLC.Text
            ' The setpoint min and max are stored twice: here in the bargraph fields and again as
            ' sRegister3 and sRegister4.
            m_oCopyClass.fdBargraphMin = txtSetpointMin.Text
            m_oCopyClass.fdBargraphMax = txtSetpointMax.Text
            m_oCopyClass.sSetpointExpression = txtValueToPLC.Text
            m_oCopyClass.sUnitsOverride = txtSetpointUnits.Text
            m_oCopyClass.sFormatStringOverride = txtSetpointFormatString.Text
            m_oCopyClass.sRegister1 = txtBitToPLC.Text
            m_oCopyClass.sRegister2 = txtBitFromPLC.Text
            m_oCopyClass.sRegister3 = txtSetpointMin.Text
            m_oCopyClass.sRegister4 = txtSetpointMax.Text
            m_oCopyClass.sRegister5 = txtTextLine1.Text
            m_oCopyClass.sRegister6 = txtTextLine2.Text
            m_oCopyClass.sRegister7 = txtLargeIncrement.Text
            m_oCopyClass.sRegister8 = txtSmallIncrement.Text
            m_oCopyClass.sRegister9 = txtSmallDecrement.Text
            m_oCopyClass.sRegister10 = txtLargeDecrement.Text
            m_oCopyClass.sRegister11 = txtControllerValue.Text
            ' IIf returns Object, so this assignment relies on Option Strict Off. The checkbox is
            ' stored as the string "1" or "0".
            m_oCopyClass.sRegister12 = IIf(chkDatabaseStorageEnabled.Checked, "1", "0")
            ' Colors go through SerializeColor so that every register field stays a string.
            m_oCopyClass.sRegister13 = SerializeColor(cpForegroundColor.Color)
            m_oCopyClass.sRegister14 = SerializeColor(cpBackgroundColor.Color)
        ElseIf m_oCopyClass.sColumnType = "Sectional Control" Then
            ' This mapping sets sRegister1 to sRegister6 and sRegister8 to sRegister15. sRegister7
            ' keeps whatever value a new CopyClass starts with.
            m_oCopyClass.sRegister1 = txtSCGroupName.Text
            m_oCopyClass.sRegister2 = txtSCSetpoint.Text
            m_oCopyClass.sRegister3 = txtSCDownloadBit.Text
            m_oCopyClass.sRegister4 = txtSCMin.Text
            m_oCopyClass.sRegister5 = txtSCMax.Text
            m_oCopyClass.sRegister6 = txtSCFeedbackVariable.Text
            m_oCopyClass.sRegister8 = txtSCIncrease.Text
            m_oCopyClass.sRegister9 = txtSCDecrease.Text
            m_oCopyClass.sRegister10 = txtSCPushbuttonVariable0.Text
            m_oCopyClass.sRegister11 = txtSCPushbuttonVariable1.Text
            m_oCopyClass.sRegister12 = txtSCPushbuttonVariable2.Text
            m_oCopyClass.sRegister13 = txtSCPushbuttonVariable3.Text
            m_oCopyClass.sRegister14 = txtSCPushbuttonVariable4.Text
            m_oCopyClass.sRegister15 = txtSCSetpointFeedback.Text

            ' For example, nSectionId 3 and nColumnId 7 give the filter "[sectionid]=3 and
            ' [columnid]=7". Sorting on [index] ascending keeps the states in their stored order.
            Dim sFilter As String = "[sectionid]=" & CStr(nSectionId) & " and [columnid]=" & CStr(nColumnId)
            Dim row() As DataRow = dsStatuses.Tables("Statuses").Select(sFilter, "[index] asc")
            If row.Length > 0 Then
                For i As Integer = 0 To row.Length - 1
                    Dim oState As New StateClass
                    ' DataRow.Item returns Object, so these assignments to the state properties
                    ' rely on Option Strict Off for conversion.
                    oState.Caption = row(i).Item("Caption")
                    oState.Expression = row(i).Item("Expression")
                    oState.BackgroundColor = row(i).Item("BackgroundColor")
                    oState.ForegroundColor = row(i).Item("ForegroundColor")
                    ' Only the sectional-control copy carries OtherId; the caption branch below
                    ' leaves it at StateClass's default.
                    oState.OtherId = row(i).Item("OtherId")
                    oState.Else = row(i).Item("Else")
                    ' i is the row's position in the sorted result, counting from 0, not the value
                    ' of its [index] column.
                    m_oCopyClass.oStates.Add(i, oState)
                Next
            End If
        ElseIf m_oCopyClass.sColumnType = "Caption Feedback" Or m_oCopyClass.sColumnType = "Caption PB Feedback" Then
            ' This uses the same filter and sort as the sectional-control branch, so a column's
            ' states come out in the same order in both branches.
            Dim sFilter As String = "[sectionid]=" & CStr(nSectionId) & " and [columnid]=" & CStr(nColumnId)
            Dim row() As DataRow = dsStatuses.Tables("Statuses").Select(sFilter, "[index] asc")
            If row.Length > 0 Then
                For i As Integer = 0 To row.Length - 1
                    Dim oState As New StateClass
                    oState.Caption = row(i).Item("Caption")
                    oState.Expression = row(i).Item("Expression")
                    oState.BackgroundColor = row(i).Item("BackgroundColor")
                    oState.ForegroundColor = row(i).Item("ForegroundColor")
                    oState.Else = row(i).Item("Else")
                    m_oCopyClass.oStates.Add(i, oState)
                Next
            End If
            ' Only the pushbutton variant stores the status type and all thirty register boxes.
            ' Plain caption feedback carries just its states.
            If m_oCopyClass.sColumnType = "Caption PB Feedback" Then
                m_oCopyClass.sStatusType = cboStatusType.Text
                m_oCopyClass.sRegister1 = txtRegister1.Text
                m_oCopyClass.sRegister2 = txtRegister2.Text
                m_oCopyClass.sRegister3 = txtRegister3.Text
                m_oCopyClass.sRegister4 = txtRegister4.Text
                m_oCopyClass.sRegister5 = txtRegister5.Text
                m_oCopyClass.sRegister6 = txtRegister6.Text
                m_oCopyClass.sRegister7 = txtRegister7.Text
                m_oCopyClass.sRegister8 = txtRegister8.Text
                m_oCopyClass.sRegister9 = txtRegister9.Text
                m_oCopyClass.sRegister10 = txtRegister10.Text
                m_oCopyClass.sRegister11 = txtRegister11.Text
                m_oCopyClass.sRegister12 = txtRegister12.Text
                m_oCopyClass.sRegister13 = txtRegister13.Text
                m_oCopyClass.sRegister14 = txtRegister14.Text
                m_oCopyClass.sRegister15 = txtRegister15.Text
                m_oCopyClass.sRegister16 = txtRegister16.Text
                m_oCopyClass.sRegister17 = txtRegister17.Text
                m_oCopyClass.sRegister18 = txtRegister18.Text
                m_oCopyClass.sRegister19 = txtRegister19.Text
                m_oCopyClass.sRegister20 = txtRegister20.Text
                m_oCopyClass.sRegister21 = txtRegister21.Text
                m_oCopyClass.sRegister22 = txtRegister22.Text
                m_oCopyClass.sRegister23 = txtRegister23.Text
                m_oCopyClass.sRegister24 = txtRegister24.Text
                m_oCopyClass.sRegister25 = txtRegister25.Text
                m_oCopyClass.sRegister26 = txtRegister26.Text
                m_oCopyClass.sRegister27 = txtRegister27.Text
                m_oCopyClass.sRegister28 = txtRegister28.Text
                m_oCopyClass.sRegister29 = txtRegister29.Text
                m_oCopyClass.sRegister30 = txtRegister30.Text
            End If
        End If

    End Sub


End Class
