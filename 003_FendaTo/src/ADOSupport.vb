Namespace FendaToCommon

    ''' <summary>
    ''' SqlClient helpers and the DBNull-safe conversions used on reader and row values. A NULL
    ''' (DBNull or Nothing) gives the type's empty value: "" for text, -1 for an id, 0 for numbers,
    ''' False for flags. An empty string counts as NULL for the numeric conversions. Any other value
    ''' goes through VB's conversion and throws when it cannot be converted, as the import code
    ''' expects (frmImportFullGenericCSV.Messages.vb skips a value that fails).
    ''' </summary>
    Public Module ADOSupport

        ''' <summary>Runs a statement that returns no rows, on its own connection.</summary>
        Public Sub ExecuteSQL(ByVal sSQL As String, ByVal sConnectionString As String)
            ExecuteSQLWithRowsAffected(sSQL, sConnectionString)
        End Sub

        Public Function ExecuteSQLWithRowsAffected(ByVal sSQL As String, ByVal sConnectionString As String) As Integer
            Using oConnection As New SqlConnection(sConnectionString)
                Dim oCommand As New SqlCommand(sSQL, oConnection)
                oConnection.Open()
                Return oCommand.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' Returns an open reader that owns its connection: closing the reader closes the
        ''' connection. nTimeout is the command timeout in seconds.
        ''' </summary>
        Public Function ExecuteSQLWithReturn(ByVal sSQL As String, ByVal sConnectionString As String, Optional ByVal nTimeout As Integer = 30) As SqlDataReader
            Dim oConnection As New SqlConnection(sConnectionString)
            Try
                Dim oCommand As New SqlCommand(sSQL, oConnection)
                oCommand.CommandTimeout = nTimeout
                oConnection.Open()
                Return oCommand.ExecuteReader(CommandBehavior.CloseConnection)
            Catch
                oConnection.Close()
                Throw
            End Try
        End Function

        Private Function IsNullValue(ByVal oValue As Object) As Boolean
            Return oValue Is Nothing OrElse IsDBNull(oValue)
        End Function

        Private Function IsEmptyValue(ByVal oValue As Object) As Boolean
            Return IsNullValue(oValue) OrElse (TypeOf oValue Is String AndAlso Trim(CStr(oValue)) = "")
        End Function

        Public Function GetCleanValue(ByVal oValue As Object) As String
            If IsNullValue(oValue) Then Return ""
            Return CStr(oValue)
        End Function

        ''' <summary>NULL gives -1, the "no row" id the callers test for.</summary>
        Public Function GetCleanIDValue(ByVal oValue As Object) As Integer
            If IsEmptyValue(oValue) Then Return -1
            Return CInt(oValue)
        End Function

        Public Function GetCleanIntegerValue(ByVal oValue As Object) As Integer
            If IsEmptyValue(oValue) Then Return 0
            Return CInt(oValue)
        End Function

        Public Function GetCleanLongValue(ByVal oValue As Object) As Long
            If IsEmptyValue(oValue) Then Return 0
            Return CLng(oValue)
        End Function

        Public Function GetCleanShortValue(ByVal oValue As Object) As Short
            If IsEmptyValue(oValue) Then Return 0
            Return CShort(oValue)
        End Function

        Public Function GetCleanUShortValue(ByVal oValue As Object) As UShort
            If IsEmptyValue(oValue) Then Return 0
            Return CUShort(oValue)
        End Function

        Public Function GetCleanByteValue(ByVal oValue As Object) As Byte
            If IsEmptyValue(oValue) Then Return 0
            Return CByte(oValue)
        End Function

        Public Function GetCleanSingleValue(ByVal oValue As Object) As Single
            If IsEmptyValue(oValue) Then Return 0
            Return CSng(oValue)
        End Function

        Public Function GetCleanDoubleValue(ByVal oValue As Object) As Double
            If IsEmptyValue(oValue) Then Return 0
            Return CDbl(oValue)
        End Function

        ''' <summary>SQL real / float columns, as a Double.</summary>
        Public Function GetCleanRealValue(ByVal oValue As Object) As Double
            Return GetCleanDoubleValue(oValue)
        End Function

        Public Function GetCleanBooleanValue(ByVal oValue As Object) As Boolean
            If IsEmptyValue(oValue) Then Return False
            Return CBool(oValue)
        End Function

        ''' <summary>A bit column.</summary>
        Public Function GetCleanBitValue(ByVal oValue As Object) As Boolean
            Return GetCleanBooleanValue(oValue)
        End Function

        ''' <summary>
        ''' Flags kept as text (dBase logical fields read through OLE DB): "T", "True", "Y", "Yes" in any
        ''' case, or a non-zero number, are True; anything else is False.
        ''' </summary>
        Public Function GetCleanBooleanValueFromString(ByVal oValue As Object) As Boolean
            If IsNullValue(oValue) Then Return False
            If TypeOf oValue Is Boolean Then Return CBool(oValue)
            Dim sValue As String = UCase(Trim(CStr(oValue)))
            Select Case sValue
                Case "T", "TRUE", "Y", "YES"
                    Return True
                Case Else
                    Return IsNumeric(sValue) AndAlso Val(sValue) <> 0
            End Select
        End Function

    End Module

End Namespace
