''' <summary>
''' Pairs a group name with an integer ID; ToString returns the name alone.
''' </summary>
Public Class VarGroups
    Public GroupName As String
    Public ID As Integer

    Public Overrides Function ToString() As String
        Return GroupName
    End Function

End Class
