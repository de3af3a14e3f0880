''' <summary>
''' Edits two bits of an integer flag set with check boxes: the caller sets nFlags and optionally
''' oLocation, Load shows the bits, OK rebuilds nFlags.
''' </summary>
Public Class frmFlagsPopup

    Public nFlags As Integer = 0
    Public oLocation As Point

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' Starting from zero clears any other bits the incoming value had.
        nFlags = 0
        If chkDisplay.Checked Then nFlags += 2 ^ nVisibleBitNumber
        If chkSQLEvent.Checked Then nFlags += 2 ^ nSQLEventBitNumber
    End Sub

    Private Sub frmFlagsPopup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A location of exactly (0,0) counts as empty, so the form keeps its default position.
        If Not oLocation.IsEmpty Then
            Me.Location = oLocation
        End If
        chkDisplay.Checked = (nFlags And (2 ^ nVisibleBitNumber)) > 0
        chkSQLEvent.Checked = (nFlags And (2 ^ nSQLEventBitNumber)) > 0
    End Sub
End Class
