' Stand-in for Microsoft SQL Server for the UHMI Database Editor: the TDS 7.4 side of one client
' connection as Mono's System.Data.SqlClient speaks it: PRELOGIN (encryption not supported),
' LOGIN7 with a SQL login, SQL batches, RPC sp_executesql with typed input and output parameters,
' result and message tokens, attention, and the reset of a pooled connection.
Public Class TdsSession
    Inherits Session
    Private ReadOnly oStream As Stream
    Private ReadOnly oOut As New MemoryStream
    Private ReadOnly oW As New BinaryWriter(oOut)
    Private nPacketSize As Integer = 4096
    ' SQL_Latin1_General_CP1_CI_AS: code page 1252, case-insensitive.
    Private Shared ReadOnly bCollation() As Byte = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly oAnsi As Encoding = GetAnsi()
    Private Shared ReadOnly oInvariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    Private Shared Function GetAnsi() As Encoding
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Return Encoding.GetEncoding(1252)
    End Function

    Public Sub New(ByVal oClient As TcpClient)
        oClient.NoDelay = True
        oStream = oClient.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim nType, nStatus As Integer
                Dim b() As Byte = ReadMessage(nType, nStatus)
                If b Is Nothing Then Exit Do
                bFailed = False : nLevel = 0
                If (nStatus And 8) <> 0 Then Reset()
                Select Case nType
                    Case 18 : Prelogin()
                    Case 16 : Login(b)
                    Case 1
                        Dim nSkip As Integer = BitConverter.ToInt32(b, 0)
                        ExecuteBatch(Encoding.Unicode.GetString(b, nSkip, b.Length - nSkip))
                        Done(&HFD, If(bFailed, 2, 0), 0, 0)
                    Case 3 : Rpc(b)
                    Case 6 : Done(&HFD, &H20, 0, 0)
                    Case Else : Fail(New SqlFault(4002, "The incoming tabular data stream (TDS) protocol stream is incorrect.")) : Done(&HFD, 2, 0, 0)
                End Select
                Flush()
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            If oDb IsNot Nothing Then oDb.Dispose()
            oStream.Dispose()
        End Try
    End Sub

#Region "Packets"
    ''' <summary>One message: the payloads of its packets up to the one marked end of message; Nothing when the client has gone.</summary>
    Private Function ReadMessage(ByRef nType As Integer, ByRef nStatus As Integer) As Byte()
        Dim oMessage As New MemoryStream, bHeader(7) As Byte, bFirst As Boolean = True
        Do
            If Not ReadFull(bHeader) Then Return Nothing
            If bFirst Then nType = bHeader(0) : nStatus = bHeader(1) : bFirst = False
            Dim bData((bHeader(2) * 256 + bHeader(3)) - 9) As Byte
            If Not ReadFull(bData) Then Return Nothing
            oMessage.Write(bData, 0, bData.Length)
        Loop While (bHeader(1) And 1) = 0
        Return oMessage.ToArray()
    End Function

    Private Function ReadFull(ByVal b() As Byte) As Boolean
        Dim n As Integer = 0
        While n < b.Length
            Dim k As Integer = oStream.Read(b, n, b.Length - n)
            If k = 0 Then Return False
            n += k
        End While
        Return True
    End Function

    ''' <summary>Sends the tokens written so far as a reply, split into packets of the agreed size.</summary>
    Private Sub Flush()
        Dim b() As Byte = oOut.ToArray(), nPos As Integer = 0, nPacket As Byte = 1
        If b.Length = 0 Then Return
        Do
            Dim nLength As Integer = Math.Min(nPacketSize - 8, b.Length - nPos)
            Dim bLast As Boolean = (nPos + nLength = b.Length)
            Dim bPacket() As Byte = New Byte() {4, CByte(If(bLast, 1, 0)), CByte((nLength + 8) >> 8), CByte((nLength + 8) And 255), 0, 52, nPacket, 0}.Concat(b.Skip(nPos).Take(nLength)).ToArray()
            oStream.Write(bPacket, 0, bPacket.Length)
            nPos += nLength : nPacket = CByte((nPacket + 1) And 255)
            If bLast Then Exit Do
        Loop
        oOut.SetLength(0)
    End Sub

    ''' <summary>Bytes of numbers as they are typed, strings as UTF-16, byte arrays as they are.</summary>
    Private Shared Function Bytes(ParamArray oParts() As Object) As Byte()
        Using o As New MemoryStream, w As New BinaryWriter(o)
            For Each p As Object In oParts
                If TypeOf p Is String Then w.Write(Encoding.Unicode.GetBytes(CStr(p))) Else w.Write(p)
            Next
            Return o.ToArray()
        End Using
    End Function

    ''' <summary>A token with a two-byte length before its body.</summary>
    Private Sub Token(ByVal nToken As Byte, ParamArray oParts() As Object)
        Dim b() As Byte = Bytes(oParts)
        oW.Write(nToken) : oW.Write(CUShort(b.Length)) : oW.Write(b)
    End Sub

    Private Sub Done(ByVal nToken As Byte, ByVal nStatus As Integer, ByVal nCommand As Integer, ByVal nRows As Long)
        oW.Write(nToken) : oW.Write(CUShort(nStatus)) : oW.Write(CUShort(nCommand)) : oW.Write(nRows)
    End Sub
#End Region

#Region "Login"
    Private Sub Prelogin()
        ' VERSION 12.0.2000, ENCRYPTION 2 (not supported), INSTOPT, THREADID, MARS off.
        oW.Write(New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF, 12, 0, 7, &HD0, 0, 0, 2, 0, 0})
    End Sub

    Private Sub Login(ByVal b() As Byte)
        Dim ReadString = Function(nAt As Integer) Encoding.Unicode.GetString(b, BitConverter.ToUInt16(b, nAt), BitConverter.ToUInt16(b, nAt + 2) * 2)
        ' The user name is used only in messages and no password is checked, so any SQL login
        ' succeeds here, where SQL Server refuses an unknown login or a wrong password.
        Dim nRequested As Integer = BitConverter.ToInt32(b, 8), sUser As String = ReadString(40), sDb As String = ReadString(68)
        ' A login carrying SSPI data is refused here, where SQL Server can accept Windows
        ' integrated authentication.
        If BitConverter.ToUInt16(b, 80) > 0 Then
            SendMessage(True, 18452, "Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.")
            Done(&HFD, 2, 0, 0) : Return
        End If
        Try
            UseDatabase(If(sDb = "", "master", sDb))
        Catch ex As SqlFault
            SendMessage(True, 4060, "Cannot open database """ & sDb & """ requested by the login. The login failed.")
            SendMessage(True, 18456, "Login failed for user '" & sUser & "'.")
            Done(&HFD, 2, 0, 0) : Return
        End Try
        sLoginDatabase = sDatabase
        Token(&HE3, CByte(7), CByte(5), bCollation, CByte(0))
        Token(&HE3, CByte(2), CByte(10), "us_english", CByte(0))
        SendMessage(False, 5703, "Changed language setting to us_english.")
        Token(&HAD, CByte(1), New Byte() {&H74, 0, 0, 4}, CByte(20), "Microsoft SQL Server", New Byte() {12, 0, 7, &HD0})
        Dim sSize As String = CStr(If(nRequested >= 512 AndAlso nRequested <= 32767, nRequested, 4096))
        Token(&HE3, CByte(4), CByte(sSize.Length), sSize, CByte(4), "4096")
        Done(&HFD, 0, 0, 0)
        Flush()
        nPacketSize = CInt(sSize)
    End Sub
#End Region

#Region "RPC"
    ''' <summary>sp_executesql: the statement, its parameter declarations, then the typed parameters.</summary>
    Private Sub Rpc(ByVal b() As Byte)
        Dim nPos As Integer = BitConverter.ToInt32(b, 0), sProc As String = ""
        Dim nNameLength As Integer = BitConverter.ToUInt16(b, nPos)
        If nNameLength = &HFFFF Then
            sProc = If(BitConverter.ToUInt16(b, nPos + 2) = 10, "sp_executesql", "") : nPos += 4
        Else
            sProc = Encoding.Unicode.GetString(b, nPos + 2, nNameLength * 2) : nPos += 2 + nNameLength * 2
        End If
        nPos += 2
        Dim oParams As New List(Of Var)
        Try
            While nPos < b.Length AndAlso b(nPos) < &H80
                Dim o As New Var With {.Ordinal = oParams.Count}
                Dim sName As String = Encoding.Unicode.GetString(b, nPos + 1, b(nPos) * 2)
                nPos += 1 + b(nPos) * 2
                o.Output = (b(nPos) And 1) <> 0 : nPos += 1
                o.Col = ReadType(b, nPos)
                o.Col.Name = sName
                o.Value = ReadValue(b, nPos, o.Col)
                oParams.Add(o)
            End While
            ' Only sp_executesql runs; any other procedure name gives error 2812 here, where SQL
            ' Server would run that stored procedure.
            If Not String.Equals(sProc, "sp_executesql", StringComparison.OrdinalIgnoreCase) Then Throw New SqlFault(2812, "Could not find stored procedure '" & sProc & "'.")
            oVars.Clear()
            For Each o As Var In oParams.Skip(2) : oVars(o.Col.Name) = o : Next
            RunScoped(CStr(oParams(0).Value))
        Catch ex As Exception
            Fail(ex)
        End Try
        oW.Write(CByte(&H79)) : oW.Write(0)
        For Each o As Var In oParams.Where(Function(x) x.Output)
            oW.Write(CByte(&HAC)) : oW.Write(CUShort(o.Ordinal)) : oW.Write(CByte(o.Col.Name.Length)) : oW.Write(Encoding.Unicode.GetBytes(o.Col.Name))
            oW.Write(CByte(1)) : oW.Write(0) : oW.Write(CUShort(1))
            WriteType(o.Col, True)
            WriteValue(o.Col, True, o.Value)
        Next
        Done(&HFE, If(bFailed, 2, 0), 0, 0)
    End Sub

    ''' <summary>The TYPE_INFO of a parameter.</summary>
    Private Shared Function ReadType(ByVal b() As Byte, ByRef nPos As Integer) As Col
        Dim nType As Byte = b(nPos), o As New Col With {.Size = 0}
        nPos += 1
        Select Case nType
            Case &H26, &H68, &H6D
                o.Size = b(nPos) : nPos += 1
                o.Type = If(nType = &H26, If(o.Size = 8, "bigint", "int"), If(nType = &H68, "bit", If(o.Size = 4, "real", "float")))
            Case &H6A, &H6C
                o.Type = "decimal" : o.Prec = b(nPos + 1) : o.Scale = b(nPos + 2) : nPos += 3
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                Dim nMax As Integer = BitConverter.ToUInt16(b, nPos)
                o.Type = If(nType = &HA5 OrElse nType = &HAD, "varbinary", If(nType = &HE7 OrElse nType = &HEF, "nvarchar", "varchar"))
                o.Size = If(nMax = &HFFFF, -1, If(o.Type = "nvarchar", nMax \ 2, nMax))
                nPos += If(o.Type = "varbinary", 2, 7)
            Case &H23, &H63, &H22
                o.Type = If(nType = &H22, "varbinary", If(nType = &H63, "nvarchar", "varchar")) : o.Size = -2
                nPos += If(nType = &H22, 4, 9)
            ' Parameter types outside this list, such as datetime, date or uniqueidentifier, are
            ' rejected with error 8016 here, though SQL Server accepts them.
            Case Else
                Throw New SqlFault(8016, "The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Parameter has an unknown type (" & nType & ").")
        End Select
        Return o
    End Function

    ''' <summary>A parameter's value as SQLite takes it: Long, Double, String, Byte() or DBNull.</summary>
    Private Shared Function ReadValue(ByVal b() As Byte, ByRef nPos As Integer, ByVal o As Col) As Object
        Dim bData() As Byte = Nothing
        Select Case o.Type
            Case "varchar", "nvarchar", "varbinary"
                If o.Size = -2 Then
                    Dim nLength As Integer = BitConverter.ToInt32(b, nPos) : nPos += 4
                    o.Size = -1
                    If nLength >= 0 Then bData = b.Skip(nPos).Take(nLength).ToArray() : nPos += nLength
                ElseIf o.Size = -1 Then
                    Dim nTotal As ULong = BitConverter.ToUInt64(b, nPos) : nPos += 8
                    If nTotal <> ULong.MaxValue Then
                        Dim oData As New MemoryStream
                        Do
                            Dim nChunk As Integer = BitConverter.ToInt32(b, nPos) : nPos += 4
                            If nChunk = 0 Then Exit Do
                            oData.Write(b, nPos, nChunk) : nPos += nChunk
                        Loop
                        bData = oData.ToArray()
                    End If
                Else
                    Dim nLength As Integer = BitConverter.ToUInt16(b, nPos) : nPos += 2
                    If nLength <> &HFFFF Then bData = b.Skip(nPos).Take(nLength).ToArray() : nPos += nLength
                End If
                If bData Is Nothing Then Return DBNull.Value
                Return If(o.Type = "varbinary", bData, If(o.Type = "nvarchar", Encoding.Unicode.GetString(bData), oAnsi.GetString(bData)))
        End Select
        Dim nLen As Integer = b(nPos), n As Integer = nPos + 1
        nPos += 1 + nLen
        If nLen = 0 Then Return DBNull.Value
        Select Case o.Type
            Case "bit" : Return CLng(If(b(n) <> 0, 1, 0))
            Case "float", "real" : Return If(nLen = 4, CDbl(BitConverter.ToSingle(b, n)), BitConverter.ToDouble(b, n))
            Case "decimal"
                Dim nPart(2) As Integer
                For k As Integer = 0 To Math.Min(nLen - 2, 11) : nPart(k \ 4) = nPart(k \ 4) Or (CInt(b(n + 1 + k)) << (8 * (k Mod 4))) : Next
                ' A decimal parameter is passed on as a Double, so digits beyond about 15
                ' significant ones are lost, while SQL Server keeps the exact decimal value.
                Return CDbl(New Decimal(nPart(0), nPart(1), nPart(2), b(n) = 0, o.Scale))
            Case Else : Return If(nLen = 1, CLng(b(n)), If(nLen = 2, CLng(BitConverter.ToInt16(b, n)), If(nLen = 4, CLng(BitConverter.ToInt32(b, n)), BitConverter.ToInt64(b, n))))
        End Select
    End Function
#End Region

#Region "Results"
    Protected Overrides Sub SendResult(ByVal oCols As List(Of Col), ByVal oRows As List(Of Object()))
        oW.Write(CByte(&H81)) : oW.Write(CUShort(oCols.Count))
        For Each o As Col In oCols
            ' Flags: nullable, updatability "unknown" (0x08; table columns but identities), identity.
            oW.Write(0) : oW.Write(CUShort(If(o.Nullable, 1, 0) Or If(o.Table <> "" AndAlso Not o.Identity, 8, 0) Or If(o.Identity, &H10, 0)))
            WriteType(o, o.Nullable)
            oW.Write(CByte(o.Name.Length)) : oW.Write(Encoding.Unicode.GetBytes(o.Name))
        Next
        If bBrowse Then
            ' Browse information for SqlCommandBuilder and key-info schemas: base tables, then each column's table, key bit and base name.
            Dim oTables As List(Of String) = oCols.Where(Function(o) o.Table <> "").Select(Function(o) o.Table).Distinct(StringComparer.OrdinalIgnoreCase).ToList()
            Dim oParts As New List(Of Object)
            For Each s As String In oTables : oParts.AddRange({CByte(1), CUShort(s.Length), s}) : Next
            Token(&HA4, oParts.ToArray())
            oParts.Clear()
            For i As Integer = 0 To oCols.Count - 1
                Dim o As Col = oCols(i), bRenamed As Boolean = o.Table <> "" AndAlso o.BaseName <> o.Name
                oParts.AddRange({CByte(i + 1), CByte(oTables.FindIndex(Function(s) String.Equals(s, o.Table, StringComparison.OrdinalIgnoreCase)) + 1),
                                 CByte(If(o.Table = "", 4, 0) Or If(o.Key, 8, 0) Or If(bRenamed, &H20, 0))})
                If bRenamed Then oParts.AddRange({CByte(o.BaseName.Length), o.BaseName})
            Next
            Token(&HA5, oParts.ToArray())
        End If
        For Each a As Object() In oRows
            oW.Write(CByte(&HD1))
            For i As Integer = 0 To oCols.Count - 1 : WriteValue(oCols(i), oCols(i).Nullable, a(i)) : Next
        Next
    End Sub

    Private Shared Function IsMax(ByVal o As Col) As Boolean
        Return o.Size < 0 OrElse o.Size > If(o.Type = "nvarchar", 4000, 8000)
    End Function

    Private Sub WriteType(ByVal o As Col, ByVal bNullable As Boolean)
        Select Case o.Type
            Case "int", "bigint", "bit", "float", "real", "datetime"
                Dim n As Integer = Array.IndexOf({"int", "bigint", "bit", "float", "real", "datetime"}, o.Type)
                If bNullable Then oW.Write(New Byte() {&H26, &H26, &H68, &H6D, &H6D, &H6F}(n)) : oW.Write(New Byte() {4, 8, 1, 8, 4, 8}(n)) Else oW.Write(New Byte() {&H38, &H7F, &H32, &H3E, &H3B, &H3D}(n))
            Case "decimal" : oW.Write(New Byte() {&H6A, 17, If(o.Prec < o.Scale OrElse o.Prec = 0, CByte(18), o.Prec), o.Scale})
            Case Else
                oW.Write(CByte(If(o.Type = "varchar", &HA7, If(o.Type = "nvarchar", &HE7, &HA5))))
                oW.Write(CUShort(If(IsMax(o), &HFFFF, If(o.Type = "nvarchar", o.Size * 2, o.Size))))
                If o.Type <> "varbinary" Then oW.Write(bCollation)
        End Select
    End Sub

    Private Shared Function ToDouble(ByVal v As Object) As Double
        Dim f As Double
        ' A string that is not a number reads as 1 if it is "true" and as 0 otherwise, and a byte
        ' array reads as 0, where SQL Server raises a conversion error.
        If TypeOf v Is String AndAlso Not Double.TryParse(CStr(v), Globalization.NumberStyles.Float, oInvariant, f) Then Return If(CStr(v).ToLowerInvariant() = "true", 1, 0)
        Return If(TypeOf v Is Byte(), 0, Convert.ToDouble(v, oInvariant))
    End Function

    ''' <summary>A value in the column's type (SQLite may hold another kind than the declared one).</summary>
    Private Sub WriteValue(ByVal o As Col, ByVal bNullable As Boolean, ByVal v As Object)
        Dim bVariable As Boolean = (o.Type = "varchar" OrElse o.Type = "nvarchar" OrElse o.Type = "varbinary")
        If v Is Nothing OrElse TypeOf v Is DBNull Then
            If bVariable Then
                If IsMax(o) Then oW.Write(ULong.MaxValue) Else oW.Write(UShort.MaxValue)
            Else
                oW.Write(CByte(0))
            End If
            Return
        End If
        Select Case o.Type
            Case "int", "bigint"
                Dim n As Long = If(TypeOf v Is Long, CLng(v), CLng(Math.Truncate(ToDouble(v))))
                If o.Type = "int" Then
                    If bNullable Then oW.Write(CByte(4))
                    ' A value outside the int range is clamped to the nearest limit here; SQL
                    ' Server raises an arithmetic overflow error instead of returning it.
                    oW.Write(CInt(Math.Max(Math.Min(n, Integer.MaxValue), Integer.MinValue)))
                Else
                    If bNullable Then oW.Write(CByte(8))
                    oW.Write(n)
                End If
            Case "bit" : If bNullable Then oW.Write(CByte(1))
                oW.Write(CByte(If(ToDouble(v) <> 0, 1, 0)))
            Case "float" : If bNullable Then oW.Write(CByte(8))
                oW.Write(ToDouble(v))
            Case "real" : If bNullable Then oW.Write(CByte(4))
                oW.Write(CSng(ToDouble(v)))
            Case "datetime"
                Dim d As Date = Date.Parse(CStr(v), oInvariant)
                If bNullable Then oW.Write(CByte(8))
                oW.Write(CInt((d.Date - New Date(1900, 1, 1)).TotalDays)) : oW.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case "decimal"
                Dim m As Decimal = Math.Round(CDec(ToDouble(v)), o.Scale)
                Dim nBits() As Integer = Decimal.GetBits(Math.Truncate(Math.Abs(m) * CDec(Math.Pow(10, o.Scale))))
                oW.Write(CByte(17)) : oW.Write(CByte(If(m < 0, 0, 1))) : oW.Write(nBits(0)) : oW.Write(nBits(1)) : oW.Write(nBits(2)) : oW.Write(0)
            Case Else
                Dim s As String = If(TypeOf v Is Double, CDbl(v).ToString("R", oInvariant), If(TypeOf v Is Byte(), "", CStr(v)))
                Dim b() As Byte = If(TypeOf v Is Byte() AndAlso o.Type = "varbinary", CType(v, Byte()), If(o.Type = "nvarchar", Encoding.Unicode, If(o.Type = "varchar", oAnsi, Encoding.UTF8)).GetBytes(s))
                If IsMax(o) Then
                    oW.Write(CULng(b.Length))
                    If b.Length > 0 Then oW.Write(b.Length) : oW.Write(b)
                    oW.Write(0)
                Else
                    oW.Write(CUShort(b.Length)) : oW.Write(b)
                End If
        End Select
    End Sub

    Protected Overrides Sub SendDone(ByVal nRows As Long, ByVal bCount As Boolean, ByVal nCommand As Integer, Optional ByVal bError As Boolean = False)
        Done(If(nLevel > 0, &HFF, &HFD), 1 Or If(bCount AndAlso Not bNoCount, &H10, 0) Or If(bError, 2, 0), nCommand, nRows)
    End Sub

    Protected Overrides Sub SendProcEnd()
        oW.Write(CByte(&H79)) : oW.Write(0)
        Done(&HFE, 1, 0, 0)
    End Sub

    Protected Overrides Sub SendDatabaseChange(ByVal sOld As String, ByVal sNew As String)
        Token(&HE3, CByte(1), CByte(sNew.Length), sNew, CByte(sOld.Length), sOld)
        SendMessage(False, 5701, "Changed database context to '" & sNew & "'.")
    End Sub

    Protected Overrides Sub SendMessage(ByVal bError As Boolean, ByVal nNumber As Integer, ByVal sText As String)
        Token(CByte(If(bError, &HAA, &HAB)), nNumber, CByte(1), CByte(If(bError, 16, 0)), CUShort(sText.Length), sText, CByte(9), "SQLSERVER", CByte(0), 1)
    End Sub
#End Region
End Class
