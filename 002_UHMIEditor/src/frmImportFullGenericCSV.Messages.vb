' Turns CSV import lines for messages, event categories and feedback-values overview screens into
' rows in the SQL Server database. Each Insert routine checks its fixed columns and gathers every
' problem into one comma-separated log message. It builds and runs an INSERT only when no problem
' was found. The new row's identity is read back with SCOPE_IDENTITY and stored, keyed by the
' lower-cased name, in a form-level collection. Message records of most protocol types also carry
' a binary Info block that GetInfo packs from name=value fields and that is sent as the @Info
' VarBinary parameter.
Option Explicit On
Option Infer On

Imports FendaToCommon
Imports System.Data.SqlClient
Imports System.Xml

Partial Public Class frmImportFullGenericCSV
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Packs the protocol-specific settings of a message line into a fixed-layout byte block. The
    ''' block's layout comes from the XML item list of the interface for nRecordType: each item's
    ''' Bytes attribute gives its width, and items are laid out back to back in list order. Bytes
    ''' for an item that is absent, unparsable or of an unknown type stay zero. nLine is not read
    ''' here.
    ''' </summary>
    Private Function GetInfo(ByVal nLine As Integer, ByVal sLine As String(), ByVal nRecordType As Integer) As Byte()

        Dim oInterface As InterfaceClass = oInterfaces.Item(nRecordType)

        'Get length in bytes of info block
        Dim nLenInfo As Integer = 0
        ' The total width is the sum of every item's Bytes attribute, so items of widths 4, 2 and
        ' 16 give a 22-byte block with offsets 0, 4 and 6.
        For Each oXMLNode As XmlNode In oInterface.oXMLItemList
            nLenInfo += oXMLNode.Attributes("Bytes").Value
        Next
        ' A one-element placeholder; it is only resized and returned when the layout has a nonzero
        ' width.
        Dim bInfo(0) As Byte
        Dim nCurrentOffset As Integer = 0
        If nLenInfo > 0 Then
            ReDim bInfo(nLenInfo - 1)
            For Each oXMLNode As XmlNode In oInterface.oXMLItemList
                'Step through and find the item on the CSV record
                '  They will not be in order
                Dim sType As String = oXMLNode.Attributes("Type").Value
                Dim nLen As Integer = CInt(oXMLNode.Attributes("Bytes").Value)
                Dim sCaption As String = oXMLNode.Attributes("Caption").Value
                ' Indexes 0 through 11 are the fixed columns that InsertMessage reads, so
                ' name=value fields are searched only from index 12 on, in any order.
                For nIndex As Integer = 12 To UBound(sLine)
                    ' Only the text between the first and second "=" is used as the value, so
                    ' "Path=a=b" yields "a". A field with no "=" gives a one-element array.
                    Dim sValuePair As Object = Split(sLine(nIndex), "=")
                    ' Captions match without regard to case. Because of the Exit For below, the
                    ' first matching field wins and later duplicates are ignored.
                    If LCase(sValuePair(0)) = LCase(sCaption) Then
                        'Found it,  Handle based on type
                        Select Case Trim(UCase(sType))
                            ' BYTE always writes exactly one byte at the current offset, whatever
                            ' the item's width. A parse failure, or a missing value after "=", is
                            ' swallowed and leaves the zero already there.
                            Case "BYTE"
                                Try
                                    Dim bVal As Byte = GetCleanByteValue(sValuePair(1))
                                    bInfo(nCurrentOffset) = bVal
                                Catch ex As Exception
                                End Try
                            Case "SHORT"
                                Try
                                    Dim nVal As Short = GetCleanShortValue(sValuePair(1))
                                    ' Copies only the first nLen bytes of the BitConverter result,
                                    ' in the machine's byte order. For example, SHORT 258 with
                                    ' Bytes=2 gives 02 01 on a little-endian machine. A width
                                    ' larger than the type's size makes Array.Copy throw, and the
                                    ' Catch leaves the slot zeroed.
                                    Array.Copy(BitConverter.GetBytes(nVal), 0, bInfo, nCurrentOffset, nLen)
                                Catch ex As Exception
                                End Try
                            Case "USHORT"
                                Try
                                    Dim nVal As UShort = GetCleanUShortValue(sValuePair(1))
                                    Array.Copy(BitConverter.GetBytes(nVal), 0, bInfo, nCurrentOffset, nLen)
                                Catch ex As Exception
                                End Try
                            Case "LONG"
                                Try
                                    ' The LONG value is narrowed to a 32-bit Integer before
                                    ' conversion, so at most 4 bytes are available to copy.
                                    Dim nVal As Integer = CInt(GetCleanLongValue(sValuePair(1)))
                                    Array.Copy(BitConverter.GetBytes(nVal), 0, bInfo, nCurrentOffset, nLen)
                                Catch ex As Exception
                                End Try
                            Case "SINGLE"
                                Try
                                    Dim nVal As Single = GetCleanSingleValue(sValuePair(1))
                                    Array.Copy(BitConverter.GetBytes(nVal), 0, bInfo, nCurrentOffset, nLen)
                                Catch ex As Exception
                                End Try
                            Case "DOUBLE"
                                Try
                                    Dim nVal As Double = GetCleanDoubleValue(sValuePair(1))
                                    Array.Copy(BitConverter.GetBytes(nVal), 0, bInfo, nCurrentOffset, nLen)
                                Catch ex As Exception
                                End Try
                            Case "STRING"
                                ' Unlike the numeric cases, STRING checks for a value part itself,
                                ' and an empty string fills the slot with zeros.
                                Dim sTmp As String = If(UBound(sValuePair) >= 1, GetCleanValue(sValuePair(1)), "")
                                Dim nTmpIndex As Integer
                                For nTmpIndex = 0 To nLen - 1 Step 1
                                    If nTmpIndex < Len(sTmp) Then
                                        ' Each character becomes one byte taken from its Asc code.
                                        ' Strings longer than the width are cut off and shorter
                                        ' ones are zero-padded, so "AB" in a 4-byte slot gives 41
                                        ' 42 00 00.
                                        bInfo(nCurrentOffset + nTmpIndex) = CByte(Asc(Mid(sTmp, nTmpIndex + 1)))
                                    Else
                                        bInfo(nCurrentOffset + nTmpIndex) = 0
                                    End If
                                Next
                            Case Else
                                '  Do Nothing
                        End Select
                        Exit For
                    End If
                Next nIndex
                ' The offset advances by the item's width even when no field matched, which keeps
                ' every later item at its fixed position.
                nCurrentOffset += nLen
            Next
            Return bInfo
        Else
            ' A layout of zero total width returns Nothing rather than an empty array.
            Return Nothing
        End If

    End Function

    Private Function ExecuteSQLWithBinaryInfoWithReturn(ByVal sSQL As String, ByVal bInfo() As Byte, ByVal sDSN As String) As SqlDataReader
        Dim oConn As SqlConnection = Nothing
        Try
            LogError(sSQL)

            oConn = New SqlConnection(sDSN)
            Dim oCommand As New SqlCommand(sSQL, oConn)
            oCommand.CommandType = CommandType.Text
            Dim oInfoParam As New SqlParameter("@Info", SqlDbType.VarBinary)
            oInfoParam.Value = bInfo
            oCommand.Parameters.Add(oInfoParam)
            oConn.Open()
            ' CloseConnection makes closing the reader close the connection too. The caller owns
            ' the reader and must close it, as InsertMessage does in its Finally.
            Return oCommand.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            ' A state of 0 is ConnectionState.Closed. The connection is closed here only on
            ' failure, since on success the returned reader keeps it open.
            If oConn IsNot Nothing AndAlso oConn.State <> 0 Then oConn.Close()
            ExecuteSQLWithBinaryInfoWithReturn = Nothing
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same binding as the reader variant, but returns the affected-row count from ExecuteNonQuery.
    ''' The Finally closes the connection whether the command succeeds or fails.
    ''' </summary>
    Private Function ExecuteSQLWithBinaryInfo(ByVal sSQL As String, ByVal bInfo() As Byte, ByVal sDSN As String) As Integer
        Dim oConn As SqlConnection = Nothing
        Try
            LogError(sSQL)

            oConn = New SqlConnection(sDSN)
            Dim oCommand As New SqlCommand(sSQL, oConn)
            oCommand.CommandType = CommandType.Text
            Dim oInfoParam As New SqlParameter("@Info", SqlDbType.VarBinary)
            oInfoParam.Value = bInfo
            oCommand.Parameters.Add(oInfoParam)
            oConn.Open()
            Return oCommand.ExecuteNonQuery
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing AndAlso oConn.State <> 0 Then oConn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Validates and inserts one Message line. Its fixed columns are 1 name, 2 message type, 3
    ''' enabled flag, 4 description, and 5 through 11 numeric sizes and rates. Later name=value
    ''' fields feed GetInfo.
    ''' </summary>
    Private Sub InsertMessage(ByVal nLine As Integer, ByVal sLine As String())
        Dim sErrors As String
        Dim sSQL As String
        Dim bHasInfo As Boolean
        Dim aInfo As Byte()
        Dim nMessageType As Integer
        Dim bOriginalEnable As Boolean
        Dim oMessageRecord As SqlDataReader

        'Check for validity (too many, too few, some we ignore -- will still return Nothing 
        sErrors = ""
        ' Every check also fails when the line is too short, so any line with fewer than 12 fields
        ' is rejected. That guarantees sLine(4) through sLine(11) exist on the insert path. A line
        ' holding only a name and "Memory" logs "Bad Enabled Flag,Bad Input Buffer Size,..." and
        ' so on.
        If sLine.Length < 2 OrElse sLine(1) = "" Then sErrors = "No name"
        If sLine.Length < 3 OrElse (sLine(2) = "" Or IsMessageType(sLine(2)) = False) Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Message Type"
        End If
        If sLine.Length < 4 OrElse (sLine(3) = "" Or IsBoolean(sLine(3)) = False) Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Enabled Flag"
        End If
        ' Columns 5 through 11 are only checked with IsNumeric and are later written into the SQL
        ' text unquoted.
        If sLine.Length < 6 OrElse (sLine(5) = "" Or IsNumeric(sLine(5)) = False) Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Input Buffer Size"
        End If
        If sLine.Length < 7 OrElse (sLine(6) = "" Or IsNumeric(sLine(6)) = False) Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Output Buffer Size"
        End If
        If sLine.Length < 8 OrElse (sLine(7) = "" Or IsNumeric(sLine(7)) = False) Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Input Rate"
        End If
        If sLine.Length < 9 OrElse (sLine(8) = "" Or IsNumeric(sLine(8)) = False) Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Output Rate"
        End If
        If sLine.Length < 10 OrElse (sLine(9) = "" Or IsNumeric(sLine(9)) = False) Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Input Status Buffer Size"
        End If
        If sLine.Length < 11 OrElse (sLine(10) = "" Or IsNumeric(sLine(10)) = False) Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Output Status Buffer Size"
        End If
        If sLine.Length < 12 OrElse (sLine(11) = "" Or IsNumeric(sLine(11)) = False) Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Config Buffer Size"
        End If

        bHasInfo = False
        aInfo = Nothing
        nMessageType = 0
        ' Any value other than "false", in any case, counts as enabled.
        bOriginalEnable = (sLine.Length > 3 AndAlso LCase(sLine(3)) <> "false")
        ' The type decides both the RecordType value and whether an Info block is built. GetInfo
        ' runs here, before the error check, so it runs even for lines that will be rejected.
        ' Memory messages carry no Info, and an unmatched type leaves nMessageType at 0 with no
        ' Info.
        Select Case If(sLine.Length > 2, LCase(sLine(2)), "")
            Case "memory"
                nMessageType = crRecordType.Memory
            Case "ethernetip"
                nMessageType = crRecordType.EthernetIP
                aInfo = GetInfo(nLine, sLine, crRecordType.EthernetIP)
                bHasInfo = True
            Case "plc5"
                'PLC-5 Record
                nMessageType = crRecordType.PLC5_Talker
                aInfo = GetInfo(nLine, sLine, crRecordType.PLC5_Talker)
                bHasInfo = True
            Case "generic"
                'Generic Record
                nMessageType = crRecordType.Generic
                aInfo = GetInfo(nLine, sLine, crRecordType.Generic)
                bHasInfo = True
            Case "egd"
                nMessageType = crRecordType.EGD
                aInfo = GetInfo(nLine, sLine, crRecordType.EGD)
                bHasInfo = True
            Case "abbvip"
                nMessageType = crRecordType.ABB_VIP
                aInfo = GetInfo(nLine, sLine, crRecordType.ABB_VIP)
                bHasInfo = True
            Case "abbudp"
                nMessageType = crRecordType.ABB_UDP
                aInfo = GetInfo(nLine, sLine, crRecordType.ABB_UDP)
                bHasInfo = True
            ' Both spellings map to the same RAWUDP record type and layout.
            Case "s7udp", "rawudp"
                nMessageType = crRecordType.RAWUDP
                aInfo = GetInfo(nLine, sLine, crRecordType.RAWUDP)
                bHasInfo = True
            Case "gereflectivememory"
                nMessageType = crRecordType.GE_Reflective_Memory
                aInfo = GetInfo(nLine, sLine, crRecordType.GE_Reflective_Memory)
                bHasInfo = True
            Case Else
        End Select

        If sErrors <> "" Then
            Log("Error: Bad 'Message' record at line # " & nLine & vbCrLf & "  " & sErrors, False)
        Else


            'Now insert the record line
            sSQL = ""
            oMessageRecord = Nothing
            Try
                If bHasInfo = True Then
                    ' The batch inserts the row and then selects SCOPE_IDENTITY, so the reader's
                    ' first result set is the single row holding the new Messages id.
                    sSQL &= "Insert Messages (ServerId,Name,RecordType,Enabled,Description,InputSize,OutputSize,InputRateMs,OutputRateMs,InputStatusSize,OutputStatusSize,ConfigSize,Info) Values ("
                    sSQL &= CStr(gnServerId) & ","
                    sSQL &= "'" & Replace(sLine(1), "'", "''") & "',"
                    sSQL &= CStr(nMessageType) & ","
                    sSQL &= IIf(bOriginalEnable = True, 1, 0) & ","
                    sSQL &= "'" & Replace(sLine(4), "'", "''") & "',"
                    sSQL &= sLine(5) & ","
                    sSQL &= sLine(6) & ","
                    sSQL &= sLine(7) & ","
                    sSQL &= sLine(8) & ","
                    sSQL &= sLine(9) & ","
                    sSQL &= sLine(10) & ","
                    sSQL &= sLine(11) & ","
                    sSQL &= "@Info"
                    sSQL &= ");"
                    sSQL &= "Select SCOPE_IDENTITY();"

                    'Log what we are doing
                    Log("Inserting Message '" & sLine(1) & "'", False)

                    oMessageRecord = ExecuteSQLWithBinaryInfoWithReturn(sSQL, aInfo, gsConnectionString)
                    If oMessageRecord.Read Then
                        ' Keyed by the lower-cased name so the id can be found by name without
                        ' regard to case. SCOPE_IDENTITY returns a numeric value, so CInt converts
                        ' it.
                        oMessages.Add(LCase(sLine(1)), CInt(oMessageRecord(0)))
                    End If
                Else
                    sSQL &= "Insert Messages (ServerId,Name,RecordType,Enabled,Description,InputSize,OutputSize,InputRateMs,OutputRateMs,InputStatusSize,OutputStatusSize,ConfigSize) Values ("
                    sSQL &= CStr(gnServerId) & ","
                    sSQL &= "'" & Replace(sLine(1), "'", "''") & "',"
                    sSQL &= CStr(nMessageType) & ","
                    sSQL &= IIf(bOriginalEnable = True, 1, 0) & ","
                    sSQL &= "'" & Replace(sLine(4), "'", "''") & "',"
                    sSQL &= sLine(5) & ","
                    sSQL &= sLine(6) & ","
                    sSQL &= sLine(7) & ","
                    sSQL &= sLine(8) & ","
                    sSQL &= sLine(9) & ","
                    sSQL &= sLine(10) & ","
                    sSQL &= sLine(11)
                    sSQL &= ");"
                    sSQL &= "Select SCOPE_IDENTITY();"

                    'Log what we are doing
                    Log("Inserting Message '" & sLine(1) & "'", False)

                    ' The non-Info path goes through ExecuteSQLWithReturnLog with a 30 second
                    ' argument instead of the @Info binder.
                    oMessageRecord = ExecuteSQLWithReturnLog(sSQL, gsConnectionString, 30)
                    If oMessageRecord.Read Then
                        oMessages.Add(LCase(sLine(1)), CInt(oMessageRecord(0)))
                    End If

                End If
            Catch ex As Exception
                Log("Error: Failed to insert 'Message' record at line # " & nLine & vbCrLf & "  " & ex.Message, False)
            Finally
                ' The reader is closed on every path. For the Info path this also closes its
                ' connection because of CloseConnection.
                If Not oMessageRecord Is Nothing Then
                    If Not oMessageRecord.IsClosed Then
                        oMessageRecord.Close()
                    End If
                End If
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Validates and inserts one Event Category line. Its columns are 1 name, 2 and 3 colors, 4
    ''' numeric flags, 5 short name and 6 numeric sort order; as with messages, a short line fails
    ''' the checks.
    ''' </summary>
    Private Sub InsertEventCategory(ByVal nLine As Integer, ByVal sLine As String())
        Dim sErrors As String
        Dim sSQL As String
        Dim oEventCategoryRecord As SqlDataReader

        'Check for validity (too many, too few, some we ignore -- will still return Nothing 
        sErrors = ""
        If sLine.Length < 2 OrElse sLine(1) = "" Then sErrors = "No name"
        If sLine.Length < 3 OrElse (sLine(2) = "" Or IsColor(sLine(2)) = False) Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Foreground Color"
        End If
        If sLine.Length < 4 OrElse (sLine(3) = "" Or IsColor(sLine(3)) = False) Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Background Color"
        End If
        If sLine.Length < 5 OrElse (sLine(4) = "" Or IsNumeric(sLine(4)) = False) Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Flags"
        End If
        If sLine.Length < 6 OrElse sLine(5) = "" Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Short Name"
        End If
        If sLine.Length < 7 OrElse (sLine(6) = "" Or IsNumeric(sLine(6)) = False) Then
            If sErrors <> "" Then
                sErrors &= ","
            End If
            sErrors &= "Bad Sort Order"
        End If

        If sErrors <> "" Then
            Log("Error: Bad 'Event Category' record at line # " & nLine & vbCrLf & "  " & sErrors, False)
        Else


            'Now insert the record line
            sSQL = ""
            oEventCategoryRecord = Nothing
            Try
                ' Colors and names are stored as quoted text with single quotes doubled, while
                ' flags and sort order go in unquoted.
                sSQL &= "Insert EventCategories (ServerId,Name,ForeColor,BackColor,Flags,Shortname,SortOrder) Values ("
                sSQL &= CStr(gnServerId) & ","
                sSQL &= "'" & Replace(sLine(1), "'", "''") & "',"
                sSQL &= "'" & Replace(sLine(2), "'", "''") & "',"
                sSQL &= "'" & Replace(sLine(3), "'", "''") & "',"
                sSQL &= sLine(4) & ","
                sSQL &= "'" & Replace(sLine(5), "'", "''") & "',"
                sSQL &= sLine(6)
                sSQL &= ");"
                sSQL &= "Select SCOPE_IDENTITY();"

                'Log what we are doing
                Log("Inserting Event Category '" & sLine(1) & "'", False)

                oEventCategoryRecord = ExecuteSQLWithReturnLog(sSQL, gsConnectionString, 30)
                If oEventCategoryRecord.Read Then
                    ' A failure in this Try is caught without a log entry, unlike InsertMessage,
                    ' so only the "Inserting" line shows in the log.
                    oEventCategories.Add(LCase(sLine(1)), CInt(oEventCategoryRecord(0)))
                End If
            Catch ex As Exception
            Finally
                If Not oEventCategoryRecord Is Nothing Then
                    If Not oEventCategoryRecord.IsClosed Then
                        oEventCategoryRecord.Close()
                    End If
                End If
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Inserts one overview screen under sScreenName. The new id is recorded under the lower-cased
    ''' sLine(1), which can differ from the stored screen name.
    ''' </summary>
    Private Sub InsertFeedbackValuesOverviewScreen(ByVal nLine As Integer, ByVal sScreenName As String, ByVal sLine As String())
        Dim sSQL As String
        Dim nOrigLen As Integer
        Dim bHasError As Boolean = False
        Dim sErrors As String = ""
        Dim oReader As SqlDataReader

        If sLine.Length < 2 Then
            nOrigLen = sLine.Length
            ' Pads a short line to two elements of "" so sLine(1) can be read. Because sLine is
            ' ByVal, the resized array replaces only the local reference, not the caller's
            ' variable. A one-field line becomes {field, ""}.
            ReDim Preserve sLine(1)
            For nIndex As Integer = nOrigLen To 1
                sLine(nIndex) = ""
            Next
        End If

        ' Any error sets bHasError, so the Exit Sub below always runs when a name is missing.
        If sLine(1) = "" Or sScreenName = "" Then
            sErrors = "No name"
            bHasError = True
        End If

        If sErrors <> "" Then
            Log("Error: Bad 'Feedback Values Overview Screen' record at line # " & nLine & vbCrLf & "  " & sErrors, bHasError)
            If bHasError = True Then Exit Sub
        End If

        'Now insert the record line
        sSQL = ""
        sSQL = "Insert FeedbackValuesOverviewScreens (ServerId,Name) Values ("
        sSQL &= CStr(gnServerId) & ","
        sSQL &= "'" & Replace(sScreenName, "'", "''") & "'"
        ' The Id alias names the identity column, but the value is read by position 0.
        sSQL &= "); Select SCOPE_IDENTITY() As Id;"

        'Log what we are doing
        Log("Inserting Feedback Values Overview Screen '" & sScreenName & "'", False)

        oReader = Nothing
        Try
            oReader = ExecuteSQLWithReturnLog(sSQL, gsConnectionString, 30)
            If oReader.Read Then
                Dim oScreen As New FeedbackValuesScreen
                oScreen.Name = sScreenName
                oScreen.Id = CInt(oReader.Item(0))
                ' Keeps the screen's name and new Id together so both can be found by the line's
                ' lower-cased name. A failure here is caught without a log entry.
                oFeedbackValuesOverviewInsert.Add(LCase(sLine(1)), oScreen)
            End If
        Catch ex As Exception
        Finally
            If Not oReader Is Nothing Then
                If Not oReader.IsClosed Then
                    oReader.Close()
                End If
            End If
        End Try
    End Sub

End Class
