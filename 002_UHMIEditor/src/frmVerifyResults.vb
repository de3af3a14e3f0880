' Restores this window's position and size from the user registry when it loads, and saves them
' back when it closes. On each resize, the OK button is kept centred near the bottom, with the
' results text box filling the space above it.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports FendaToCommon

Public Class frmVerifyResults

    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left = GetUserRegistryValue("UHMI\Editor\frmVerifyResults", "Left", Me.Left, False)
        Me.Top = GetUserRegistryValue("UHMI\Editor\frmVerifyResults", "Top", Me.Top, False)
        Me.Width = GetUserRegistryValue("UHMI\Editor\frmVerifyResults", "Width", Me.Width, False)
        Me.Height = GetUserRegistryValue("UHMI\Editor\frmVerifyResults", "Height", Me.Height, False)
        FixLeftTop(Me)
    End Sub

    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        SetUserRegistryValue("UHMI\Editor\frmVerifyResults", "Left", Me.Left)
        SetUserRegistryValue("UHMI\Editor\frmVerifyResults", "Top", Me.Top)
        SetUserRegistryValue("UHMI\Editor\frmVerifyResults", "Width", Me.Width)
        SetUserRegistryValue("UHMI\Editor\frmVerifyResults", "Height", Me.Height)
    End Sub

    Private Sub frmVerifyResults_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Puts the button 35 pixels plus its own height above the form's outer bottom edge. For
        ' example, Height 400 and button height 23 give Top 342, which makes the text box 337
        ' tall.
        btnOk.Top = Me.Height - btnOk.Height - 5 - 30
        ' The division by 2 yields a Double that is rounded on assignment, so odd widths may
        ' centre off by one pixel.
        btnOk.Left = (Me.Width / 2) - (btnOk.Width / 2)
        txtResults.Height = btnOk.Top - 5
    End Sub
End Class
