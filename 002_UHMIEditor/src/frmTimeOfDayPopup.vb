''' <summary>
''' Edits a comma-separated list of times of day held in sTime. The caller sets sTime, and
''' optionally oLocation, before showing the form. Load splits sTime, keeps only the pieces IsDate
''' accepts and lists each one as HH:mm:ss. The Add button collects one more time from frmDateTime,
''' and OK joins the list back into sTime.
''' </summary>
Public Class frmTimeOfDayPopup
    Public sTime As String = ""
    Public oLocation As System.Drawing.Point
    Private Sub btnAddTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddTime.Click
        Dim Dlg As frmDateTime
        Dlg = New frmDateTime
        ' Passes this form's position so the picker dialog can open over it.
        Dlg.oLocation = Me.Location
        If Dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            lstTimes.Items.Add(Dlg.DateTimePicker1.Value.ToString("HH:mm:ss"))
        End If
        Dlg.Dispose()
    End Sub
    Private Sub btnRemoveTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveTime.Click
        ' SelectedIndex is -1 when nothing is selected, and RemoveAt(-1) would throw.
        If lstTimes.SelectedIndex = -1 Then
            Exit Sub
        End If
        lstTimes.Items.RemoveAt(lstTimes.SelectedIndex)
    End Sub
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim sTmp As String
        sTime = ""
        For Each sTmp In lstTimes.Items
            ' The comma goes before every item except the first, so 08:00:00 and 17:30:00 give
            ' "08:00:00,17:30:00" with no trailing comma.
            If sTime <> "" Then
                sTime &= ","
            End If
            sTime &= sTmp
        Next sTmp
    End Sub
    Private Sub frmTimeOfDayPopup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A Point that was never set is (0,0), which IsEmpty reports, so the form keeps its
        ' default position.
        If (Not (oLocation.IsEmpty)) Then
            Me.Location = oLocation
        End If
        lstTimes.Items.Clear()
        Dim sTemp As String
        Dim vTime As Object
        vTime = Split(sTime, ",")
        For Each sTemp In vTime
            ' Empty pieces come from an empty sTime or doubled commas; pieces IsDate rejects are
            ' dropped, so "8:05,abc" loads as one item, 08:05:00.
            If sTemp <> "" Then
                If IsDate(sTemp) Then
                    lstTimes.Items.Add(CDate(sTemp).ToString("HH:mm:ss"))
                End If
            End If
        Next sTemp
    End Sub
End Class
