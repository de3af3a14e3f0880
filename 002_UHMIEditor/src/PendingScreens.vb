''' <summary>
''' A plain form showing its title, for a screen that the program opens but whose job nothing in
''' the files describes.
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
''' Imports tags from AutoMAX source files. Nothing in the files describes those files, and no menu
''' command reaches it (only NonMdiMain.OnImportAutoMAX opens it), so it stays a plain form.
''' </summary>
Public Class frmImportAutoMAX
    Inherits PendingScreen
    Public Sub New()
        MyBase.New("Import from AutoMAX Source Files")
    End Sub
End Class
