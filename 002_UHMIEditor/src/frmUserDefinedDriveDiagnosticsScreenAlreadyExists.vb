' Asks what to do when a user-defined drive diagnostics screen name already exists, and leaves the
' choice in nResponse for the caller. The value is 1 to insert under the name in txtNewName, 2 to
' overwrite, and 0 when the form is closed by Ignore or any other way. The form's position is read
' from the per-user registry on Load and written back when its window handle is destroyed, so it
' reopens where it was left.
Imports FendaToCommon.RegistryFunctions
Public Class frmUserDefinedDriveDiagnosticsScreenAlreadyExists
    ''' <summary>
    ''' Any close other than Insert or Overwrite leaves 0, so callers must treat 0 as "do nothing".
    ''' </summary>
    Public nResponse As Integer = 0
    Private Sub btnInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInsert.Click
        ' Only an empty name is refused; a blank-looking or clashing name still gets through.
        If txtNewName.Text = "" Then
            MsgBox("You must supply a new name to use for this screen.")
            Exit Sub
        End If
        nResponse = 1
        Me.Close()
    End Sub

    Private Sub btnOverwrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOverwrite.Click
        nResponse = 2
        Me.Close()
    End Sub

    Private Sub btnIgnore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIgnore.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Saving here rather than in a button handler records the position however the form is closed.
    ''' </summary>
    Private Sub frmUserDefinedDriveDiagnosticsScreenAlreadyExists_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        '==========================================================
        'Save location of the form.
        '==========================================================
        SetUserRegistryValue("UHMI\Editor\UserDefinedDriveScreenExists", "Left", Me.Left)
        SetUserRegistryValue("UHMI\Editor\UserDefinedDriveScreenExists", "Top", Me.Top)
    End Sub

    ''' <summary>
    ''' The designer's Left and Top values serve as defaults when nothing is stored yet.
    ''' </summary>
    Private Sub frmUserDefinedDriveDiagnosticsScreenAlreadyExists_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '==========================================================
        'Get location of the form.
        '==========================================================
        Me.Left = GetUserRegistryValue("UHMI\Editor\UserDefinedDriveScreenExists", "Left", Me.Left, False)
        Me.Top = GetUserRegistryValue("UHMI\Editor\UserDefinedDriveScreenExists", "Top", Me.Top, False)
    End Sub
End Class
