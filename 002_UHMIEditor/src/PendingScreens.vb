''' <summary>
''' A plain form that shows only its title, standing in for a screen that is not implemented.
''' </summary>
Public Class PendingScreen
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblTitle As System.Windows.Forms.Label

    Public Sub New(ByVal sTitle As String)
        lblTitle = New System.Windows.Forms.Label()
        lblTitle.AutoSize = True
        lblTitle.Location = New System.Drawing.Point(12, 12)
        lblTitle.Name = "lblTitle"
        lblTitle.Text = sTitle
        Me.Controls.Add(lblTitle)
        Me.Text = sTitle
    End Sub
End Class

''' <summary>
''' Import of tags from AutoMAX source files. Not implemented: shows only its title. Only
''' NonMdiMain.OnImportAutoMAX opens it.
''' </summary>
Public Class frmImportAutoMAX
    Inherits PendingScreen
    Public Sub New()
        MyBase.New("Import from AutoMAX Source Files")
    End Sub
End Class
