Imports System.Security.Cryptography
Imports System.Text

Namespace FendaToCommon.Security

    Public Class Encryption

        ''' <summary>
        ''' The MD5 hash of the text's UTF-8 bytes as 32 lower-case hex digits, the form
        ''' Users.PasswordHash holds. Stored hashes are compared without regard to case (Login), so
        ''' hashes typed or imported in upper case match as well.
        ''' </summary>
        Public Function MD5Hash(ByVal sText As String) As String
            Using oMD5 As MD5 = MD5.Create()
                Dim abHash() As Byte = oMD5.ComputeHash(Encoding.UTF8.GetBytes(If(sText, "")))
                Dim oBuilder As New StringBuilder
                For Each b As Byte In abHash
                    oBuilder.Append(b.ToString("x2"))
                Next
                Return oBuilder.ToString()
            End Using
        End Function

    End Class

End Namespace
