''' <summary>
''' Places the form at the point a caller stores in oLocation before it loads, otherwise keeping
''' default placement.
''' </summary>
Public Class frmDateTime

    Public oLocation As System.Drawing.Point

    Private Sub frmDateTime_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' IsEmpty is true at (0,0), so that exact point leaves the default placement.
        If Not oLocation.IsEmpty Then
            Location = oLocation
        End If
    End Sub
End Class
