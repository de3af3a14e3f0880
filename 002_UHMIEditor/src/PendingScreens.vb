''' <summary>
''' Screens the menus open whose own issues are still to come: plain forms for now, each showing
''' its title; the screen of its own issue replaces it.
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

''' <summary>Imports tags from an RA Logix export over EthernetIP messages.</summary>
Public Class frmImportEthernetIP
    Inherits PendingScreen
    Public Sub New()
        MyBase.New("RA Logix EthernetIP Import")
    End Sub
End Class

''' <summary>Imports tags from a generic CSV file.</summary>
Public Class frmImportGenericCSV
    Inherits PendingScreen
    Public Sub New()
        MyBase.New("Generic CSV Tag Import")
    End Sub
End Class

''' <summary>Imports tags from SLC source files.</summary>
Public Class frmImportSLC
    Inherits PendingScreen
    Public Sub New()
        MyBase.New("Import from SLC Source Files")
    End Sub
End Class

''' <summary>Imports tags from AutoMAX source files.</summary>
Public Class frmImportAutoMAX
    Inherits PendingScreen
    Public Sub New()
        MyBase.New("Import from AutoMAX Source Files")
    End Sub
End Class
