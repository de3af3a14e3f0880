Imports Microsoft.Win32

Namespace FendaToCommon

    ''' <summary>
    ''' Settings of the current user, kept in HKEY_CURRENT_USER\Software\FendaTo\&lt;sKey&gt;. sKey may
    ''' hold several levels separated by "\", for example "UHMI\Editor\NonMdiMain".
    ''' </summary>
    Public Module RegistryFunctions

        Friend Const sRootKey As String = "Software\FendaTo\"

        ''' <summary>
        ''' The stored value, or oDefault when the key or value is missing. With bWriteDefault True a
        ''' missing value is stored as oDefault, so it shows in the registry from then on.
        ''' </summary>
        Public Function GetUserRegistryValue(ByVal sKey As String, ByVal sName As String, ByVal oDefault As Object, ByVal bWriteDefault As Boolean) As Object
            Return GetRegistryValue(Registry.CurrentUser, sKey, sName, oDefault, bWriteDefault)
        End Function

        ''' <summary>Integers are stored as DWORD values, anything else as its text.</summary>
        Public Sub SetUserRegistryValue(ByVal sKey As String, ByVal sName As String, ByVal oValue As Object)
            SetRegistryValue(Registry.CurrentUser, sKey, sName, oValue)
        End Sub

        Friend Function GetRegistryValue(ByVal oHive As RegistryKey, ByVal sKey As String, ByVal sName As String, ByVal oDefault As Object, ByVal bWriteDefault As Boolean) As Object
            Using oKey As RegistryKey = oHive.OpenSubKey(sRootKey & sKey)
                Dim oValue As Object = Nothing
                If oKey IsNot Nothing Then oValue = oKey.GetValue(sName)
                If oValue IsNot Nothing Then Return oValue
            End Using
            If bWriteDefault Then SetRegistryValue(oHive, sKey, sName, oDefault)
            Return oDefault
        End Function

        Friend Sub SetRegistryValue(ByVal oHive As RegistryKey, ByVal sKey As String, ByVal sName As String, ByVal oValue As Object)
            Using oKey As RegistryKey = oHive.CreateSubKey(sRootKey & sKey)
                If TypeOf oValue Is Integer OrElse TypeOf oValue Is Short OrElse TypeOf oValue Is Byte Then
                    oKey.SetValue(sName, CInt(oValue), RegistryValueKind.DWord)
                Else
                    oKey.SetValue(sName, CStr(oValue), RegistryValueKind.String)
                End If
            End Using
        End Sub

    End Module

    ''' <summary>
    ''' Settings of the machine (HKEY_LOCAL_MACHINE\Software\FendaTo\&lt;sKey&gt;), such as the UHMI
    ''' feature switches and the log file name.
    ''' </summary>
    Public Module mUHMISetting

        Public Function GetSystemRegistryValue(ByVal sKey As String, ByVal sName As String, ByVal oDefault As Object, ByVal bWriteDefault As Boolean) As Object
            Return GetRegistryValue(Registry.LocalMachine, sKey, sName, oDefault, bWriteDefault)
        End Function

    End Module

End Namespace
