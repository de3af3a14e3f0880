Imports FendaToCommon.Security

Namespace UHMIControls

    ''' <summary>
    ''' Who is logged in to which UHMI server, and that user's rights. A user (Users) holds the
    ''' rights whose UserRights.Bit is set in Users.RightsBitMask; the password is checked against
    ''' Users.PasswordHash, the MD5 hash of Encryption.MD5Hash.
    ''' </summary>
    Public Class Login

        ''' <summary>Called after every successful login.</summary>
        Public Shared goLoginChanged As EventHandler

        ''' <summary>Rights of the logged-in user, by server name.</summary>
        Private Shared ReadOnly oRightsByServer As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

        ''' <summary>True when a user is logged in to sServerName and holds the right named sRight.</summary>
        Public Shared Function CurrentlyLoggedInUserHasRight(ByVal sServerName As String, ByVal sRight As String) As Boolean
            Dim oRights As List(Of String) = Nothing
            If Not oRightsByServer.TryGetValue(If(sServerName, ""), oRights) Then Return False
            Return oRights.Exists(Function(s) String.Equals(s, sRight, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Checks user name (any case) and password against the Users rows of server nServerId.
        ''' On success the user becomes the one logged in to sServerName and goLoginChanged runs;
        ''' on failure nothing changes.
        ''' </summary>
        Public Shared Function LogIn(ByVal nServerId As Integer, ByVal sServerName As String, ByVal sConnectionString As String, ByVal sUserName As String, ByVal sPassword As String) As Boolean
            Dim sHash As String = New Encryption().MD5Hash(sPassword)
            Dim nMask As Long = -1
            Using oConnection As New SqlConnection(sConnectionString)
                oConnection.Open()
                Dim oCommand As New SqlCommand("Select UserName, PasswordHash, RightsBitMask From Users Where ServerId=@ServerId", oConnection)
                oCommand.Parameters.AddWithValue("@ServerId", nServerId)
                Using oReader As SqlDataReader = oCommand.ExecuteReader()
                    Do While oReader.Read()
                        If String.Equals(FendaToCommon.GetCleanValue(oReader("UserName")), sUserName, StringComparison.OrdinalIgnoreCase) AndAlso
                                String.Equals(FendaToCommon.GetCleanValue(oReader("PasswordHash")), sHash, StringComparison.OrdinalIgnoreCase) Then
                            nMask = FendaToCommon.GetCleanIntegerValue(oReader("RightsBitMask")) And &HFFFFFFFFL
                            Exit Do
                        End If
                    Loop
                End Using
                If nMask = -1 Then Return False
                Dim oRights As New List(Of String)
                oCommand = New SqlCommand("Select Name, Bit From UserRights Where ServerId=@ServerId", oConnection)
                oCommand.Parameters.AddWithValue("@ServerId", nServerId)
                Using oReader As SqlDataReader = oCommand.ExecuteReader()
                    Do While oReader.Read()
                        Dim nBit As Integer = FendaToCommon.GetCleanIDValue(oReader("Bit"))
                        If nBit >= 0 AndAlso nBit < 32 AndAlso (nMask And (1L << nBit)) <> 0 Then oRights.Add(FendaToCommon.GetCleanValue(oReader("Name")))
                    Loop
                End Using
                oRightsByServer(If(sServerName, "")) = oRights
            End Using
            If goLoginChanged IsNot Nothing Then goLoginChanged(Nothing, EventArgs.Empty)
            Return True
        End Function

    End Class

    Partial Public Module [Global]

        ''' <summary>Asks for user name and password and logs the user in to the server.</summary>
        Public Sub OnLogin(ByVal nServerId As Integer, ByVal sServerName As String, ByVal sConnectionString As String)
            Using frm As New frmLogin(sServerName)
                Do While frm.ShowDialog() = DialogResult.OK
                    If Login.LogIn(nServerId, sServerName, sConnectionString, frm.txtUserName.Text, frm.txtPassword.Text) Then Exit Do
                    MsgBox("Unknown user name or wrong password.")
                    frm.txtPassword.Text = ""
                Loop
            End Using
        End Sub

    End Module

    ''' <summary>The login dialog: user name and password.</summary>
    Public Class frmLogin
        Inherits Form

        Public ReadOnly txtUserName As New TextBox
        Public ReadOnly txtPassword As New TextBox

        Public Sub New(ByVal sServerName As String)
            Text = "Login - " & sServerName
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            ClientSize = New Size(300, 110)
            txtPassword.UseSystemPasswordChar = True
            AddRow(Me, "User Name", txtUserName, 10)
            AddRow(Me, "Password", txtPassword, 40)
            AddButtons(Me, 75)
        End Sub

        ''' <summary>A label at the left and the box at the right, at height nTop.</summary>
        Friend Shared Sub AddRow(ByVal frm As Form, ByVal sCaption As String, ByVal oBox As Control, ByVal nTop As Integer)
            frm.Controls.Add(New Label With {.Text = sCaption, .Left = 10, .Top = nTop + 3, .Width = 90})
            oBox.SetBounds(105, nTop, frm.ClientSize.Width - 115, 22)
            frm.Controls.Add(oBox)
        End Sub

        ''' <summary>OK and Cancel at the bottom right, at height nTop.</summary>
        Friend Shared Sub AddButtons(ByVal frm As Form, ByVal nTop As Integer)
            Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Top = nTop, .Left = frm.ClientSize.Width - 170, .Width = 75}
            Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Top = nTop, .Left = frm.ClientSize.Width - 85, .Width = 75}
            frm.Controls.AddRange(New Control() {btnOK, btnCancel})
            frm.AcceptButton = btnOK
            frm.CancelButton = btnCancel
        End Sub
    End Class

End Namespace
