Imports FendaToCommon

''' <summary>
''' Changes a user's password: the old one must match sOldPasswordHash and the new one be typed
''' twice. On OK, sNewPasswordHash holds the new hash.
''' </summary>
Public Class frmNewPassword
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The caller sets this before showing the form; btnOk_Click compares it, ignoring case,
    ''' against MD5Hash of the typed old password.
    ''' </summary>
    Public sOldPasswordHash As String = ""
    ''' <summary>
    ''' Stays as it is unless OK passes both checks, so callers should read it only after ShowDialog
    ''' returns OK.
    ''' </summary>
    Public sNewPasswordHash As String = ""

    ''' <summary>
    ''' lblUser's text is never set in this form; being Friend, other code in the assembly can fill
    ''' it before the form is shown.
    ''' </summary>
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents txtOldPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtNewPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtConfirmPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    Public Sub New()
        lblUser = New Label()
        txtOldPassword = New TextBox()
        txtNewPassword = New TextBox()
        txtConfirmPassword = New TextBox()
        btnOk = New Button()
        btnCancel = New Button()
        lblUser.Location = New Point(12, 12)
        lblUser.AutoSize = True
        ' Each field row sits 30 pixels below the last, with its label 3 pixels lower. Three rows
        ' leave nTop at 130, which puts the buttons at 140 and makes the client height 175.
        Dim nTop As Integer = 40
        For Each oPair As KeyValuePair(Of String, TextBox) In New Dictionary(Of String, TextBox) From {{"Old Password:", txtOldPassword}, {"New Password:", txtNewPassword}, {"Confirm Password:", txtConfirmPassword}}
            Dim oLabel As New Label With {.Text = oPair.Key, .Location = New Point(12, nTop + 3), .AutoSize = True}
            oPair.Value.Location = New Point(130, nTop)
            oPair.Value.Width = 180
            oPair.Value.UseSystemPasswordChar = True
            Me.Controls.Add(oLabel)
            Me.Controls.Add(oPair.Value)
            nTop += 30
        Next
        txtOldPassword.Name = "txtOldPassword"
        txtNewPassword.Name = "txtNewPassword"
        txtConfirmPassword.Name = "txtConfirmPassword"
        btnOk.Text = "OK"
        btnOk.Location = New Point(154, nTop + 10)
        btnCancel.Text = "Cancel"
        ' Only Cancel closes the dialog by itself. OK has no DialogResult, so btnOk_Click keeps
        ' the form open after a failed check and sets OK only on success.
        btnCancel.DialogResult = DialogResult.Cancel
        btnCancel.Location = New Point(235, nTop + 10)
        Me.Controls.AddRange(New Control() {lblUser, btnOk, btnCancel})
        Me.AcceptButton = btnOk
        Me.CancelButton = btnCancel
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ClientSize = New Size(325, nTop + 45)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Name = "frmNewPassword"
        Me.Text = "Change Password"
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim oEncryption As New Security.Encryption()
        ' Letter case of the stored hash does not matter.
        If Not String.Equals(oEncryption.MD5Hash(txtOldPassword.Text), sOldPasswordHash, StringComparison.OrdinalIgnoreCase) Then
            MsgBox("The old password is not correct.")
            Exit Sub
        End If
        ' There is no rule on length, so an empty new password that matches its empty confirmation
        ' passes.
        If txtNewPassword.Text <> txtConfirmPassword.Text Then
            MsgBox("The new password and its confirmation differ.")
            Exit Sub
        End If
        sNewPasswordHash = oEncryption.MD5Hash(txtNewPassword.Text)
        DialogResult = DialogResult.OK
    End Sub
End Class
