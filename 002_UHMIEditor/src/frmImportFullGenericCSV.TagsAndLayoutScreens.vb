' Imports rows from a generic CSV as tags and overview layout records. Each routine takes a row as
' a string array, pads it to a fixed column count, and collects every validation message into one
' comma-separated error string. It logs that string and inserts a row only when no check has
' marked it invalid. Per-import dictionaries shared across calls (oMessages, oTrends,
' oEventCategories, oDataTypes, oTags, oScreens, oSections, oSectionsById) map lowercased names to
' database ids. So a screen row must be imported before any section row that refers to it.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports FendaToCommon.ADOSupport

Partial Public Class frmImportFullGenericCSV
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks the oMessages cache first, keyed by the lowercased name, so each message name is
    ''' queried at most once per import while it resolves. On a database hit the Id is cached, and
    ''' InsertTag later reads it back from the cache.
    ''' </summary>
    Private Function ValidMessage(sInput As String) As Boolean
        If oMessages.ContainsKey(LCase(sInput)) Then Return True

        Dim oData As SqlDataReader = Nothing
        Try
            ' Single quotes are doubled so that a name such as O'Neil stays inside the SQL
            ' literal. The lookup is limited to the current server through gnServerId.
            oData = ExecuteSQLWithReturn("Select * From Messages Where Name='" & Replace(sInput, "'", "''") & "' And ServerId = " & gnServerId, gsConnectionString, 30)
            If oData.Read Then
                oMessages.Add(LCase(sInput), oData("Id"))
                Return True
            End If
        Catch ex As Exception
            'OK to return not valid because not found
        Finally
            ' The reader is closed here on every path, including the early Return True inside the
            ' Try.
            If oData IsNot Nothing AndAlso Not oData.IsClosed Then
                oData.Close()
            End If
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Same cache-then-query pattern as ValidMessage, against the Trends table. A hit leaves the
    ''' trend Id in oTrends for the insert step.
    ''' </summary>
    Private Function ValidTrend(sInput As String) As Boolean
        If oTrends.ContainsKey(LCase(sInput)) Then Return True

        Dim oData As SqlDataReader = Nothing
        Try
            oData = ExecuteSQLWithReturn("Select * From Trends Where Name='" & Replace(sInput, "'", "''") & "' And ServerId = " & gnServerId, gsConnectionString, 30)
            If oData.Read Then
                oTrends.Add(LCase(sInput), oData("Id"))
                Return True
            End If
        Catch ex As Exception
            'OK to return not valid because not found
        Finally
            If oData IsNot Nothing AndAlso Not oData.IsClosed Then
                oData.Close()
            End If
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Same cache-then-query pattern, against EventCategories. InsertTag relies on a hit being
    ''' cached in oEventCategories when it fills EventCategoryId.
    ''' </summary>
    Private Function ValidEvent(sInput As String) As Boolean
        If oEventCategories.ContainsKey(LCase(sInput)) Then Return True

        Dim oData As SqlDataReader = Nothing
        Try
            oData = ExecuteSQLWithReturn("Select * From EventCategories Where Name='" & Replace(sInput, "'", "''") & "' And ServerId = " & gnServerId, gsConnectionString, 30)
            If oData.Read Then
                oEventCategories.Add(LCase(sInput), oData("Id"))
                Return True
            End If
        Catch ex As Exception
            'OK to return not valid because not found
        Finally
            If oData IsNot Nothing AndAlso Not oData.IsClosed Then
                oData.Close()
            End If
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Unlike the other lookups this one never queries the database. Data types are valid only if
    ''' oDataTypes was filled before any tag row is processed.
    ''' </summary>
    Private Function ValidDataType(sInput As String) As Boolean
        If oDataTypes.ContainsKey(LCase(sInput)) Then Return True

        Return False
    End Function

    Private Function IsAlphaNumeric(ByVal sInput As String) As Boolean
        ' The class matches any character other than a dot, underscore, ASCII letter or digit.
        ' "Pump_1.Speed" has no match and returns True, while "Pump-1" matches the dash and
        ' returns False. An empty string has no match and counts as alphanumeric.
        Dim regex As New System.Text.RegularExpressions.Regex("[^\._a-zA-Z0-9]")
        Return Not regex.IsMatch(sInput)
    End Function

    ''' <summary>
    ''' Validates one tag row and inserts it into Variables. Columns 1 to 20 are name, description,
    ''' message, data type, byte offset, bit offset, group, units, scale factor, scale offset,
    ''' flags, event category, event text, event flags, event class mask, two user items, raw min,
    ''' raw max and trend. Column 0 is not read.
    ''' </summary>
    Private Sub InsertTag(nLine As Integer, sLine() As String)
        Dim sError As String
        Dim bInvalid As Boolean
        Dim nGroup As Integer
        Dim sNewTag As String
        Dim sEventCategory As String
        Dim sTrend As String

        sError = ""
        bInvalid = False

        ' Short rows are padded to 21 entries, indices 0 to 20, so every optional column can be
        ' read as an empty string without bounds checks.
        If sLine.Length < 21 Then
            Dim nLength As Integer
            nLength = sLine.Length
            ReDim Preserve sLine(20)
            'Need to init the new members
            For i = nLength To 20
                sLine(i) = ""
            Next
        End If

        'Validate data
        'Tag Name
        If sLine(1) = "" Then
            sError = "No name"
            bInvalid = True
        Else
            ' These name checks are independent, so one name can collect several messages. "9-x"
            ' gets both "starts with a number" and "not alphanumeric", joined by a comma.
            If Strings.Left(sLine(1), 1) = "." Then
                If sError <> "" Then sError += ","
                sError += "Tag Name is Invalid because it starts with a decimal.  Decimals are allowed in other positions."
                bInvalid = True
            End If

            If IsNumeric(Strings.Left(sLine(1), 1)) Then
                If sError <> "" Then sError += ","
                sError += "Tag Name is Invalid because it starts with a number."
                bInvalid = True
            End If

            If Not IsAlphaNumeric(sLine(1)) Then
                If sError <> "" Then sError += ","
                sError += "Tag Name is Invalid because it is not alphanumeric."
                bInvalid = True
            End If

            ' Tag names are limited to 48 characters.
            If Len(sLine(1)) > 48 Then
                If sError <> "" Then sError += ","
                sError += "Tag Name is Too Long, Max = 48 characters"
                bInvalid = True
            End If
        End If

        'Message Name
        If sLine(3) = "" OrElse Not ValidMessage(sLine(3)) Then
            If sError <> "" Then sError += ","
            sError += "Bad Message Name"
            bInvalid = True
        End If

        'DataType
        If sLine(4) = "" OrElse Not ValidDataType(sLine(4)) Then
            If sError <> "" Then sError += ","
            sError += "Bad Data Type"
            bInvalid = True
        End If

        'ByteOffset
        If sLine(5) = "" Or Not IsNumeric(sLine(5)) Then
            If sError <> "" Then sError += ","
            sError += "Bad Byte Offset"
            bInvalid = True
        End If

        'BitOffset
        If sLine(6) = "" Or Not IsNumeric(sLine(6)) Then
            ' A blank optional numeric column is replaced by its default and is not an error. Only
            ' a non-blank, non-numeric value marks the row invalid.
            If (sLine(6) = "") Then
                sLine(6) = "0"
            Else
                If sError <> "" Then sError += ","
                sError += "Bad Bit Offset"
                bInvalid = True
            End If
        End If

        'Scale Factor
        If sLine(9) = "" Or Not IsNumeric(sLine(9)) Then
            If (sLine(9) = "") Then
                ' Under Option Strict Off the Double 1.0 is stored into the string array as "1".
                ' The neutral scale factor is 1, while the offsets below default to 0.
                sLine(9) = 1.0
            Else
                If sError <> "" Then sError += ","
                sError += "Bad Scale Factor"
                bInvalid = True
            End If
        End If

        'Scale Offset
        If sLine(10) = "" Or Not IsNumeric(sLine(10)) Then
            If (sLine(10) = "") Then
                sLine(10) = 0.0
            Else
                If sError <> "" Then sError += ","
                sError += "Bad Scale Offset"
                bInvalid = True
            End If
        End If

        'Flags
        If sLine(11) = "" Or Not IsNumeric(sLine(11)) Then
            If (sLine(11) = "") Then
                sLine(11) = 0
            Else
                If sError <> "" Then sError += ","
                sError += "Bad Flags"
                bInvalid = True
            End If
        End If

        'Event Name
        If sLine(12) <> "" AndAlso Not ValidEvent(sLine(12)) Then
            If sError <> "" Then sError += ","
            sError += "Bad Event Name"
        End If

        'Event Text
        If sLine(13) = "" Then
            If sLine(2) = "" Then
                sLine(13) = sLine(1)
            Else
                sLine(13) = sLine(2)
            End If
        End If

        'Event Flags
        If sLine(14) = "" Or Not IsNumeric(sLine(14)) Then
            If (sLine(14) = "") Then
                sLine(14) = 0
            Else
                If sError <> "" Then sError += ","
                sError += "Bad Event Flags"
                bInvalid = True
            End If
        End If

        'Event Mask
        If sLine(15) = "" Or Not IsNumeric(sLine(15)) Then
            If (sLine(15) = "") Then
                sLine(15) = 0
            Else
                If sError <> "" Then sError += ","
                sError += "Bad Event Class Mask"
                bInvalid = True
            End If
        End If

        'Raw Min
        If sLine(18) = "" Or Not IsNumeric(sLine(18)) Then
            If (sLine(18) = "") Then
                sLine(18) = 0
            Else
                If sError <> "" Then sError += ","
                sError += "Bad Raw Min"
                bInvalid = True
            End If
        End If

        'Raw Max
        If sLine(19) = "" Or Not IsNumeric(sLine(19)) Then
            If (sLine(19) = "") Then
                sLine(19) = 0
            Else
                If sError <> "" Then sError += ","
                sError += "Bad Raw Max"
                bInvalid = True
            End If
        End If

        'Trend Name
        If sLine(20) <> "" AndAlso Not ValidTrend(sLine(20)) Then
            If sError <> "" Then sError += ","
            sError += "Bad Trend Name"
        End If

        'Validate that this tag name doesn't already exist
        Dim bDuplicate As Boolean
        ' oTags holds the lowercased names seen so far in this import, so "Temp1" and "TEMP1"
        ' collide. The first occurrence is added even if the row later fails validation, and only
        ' later rows are reported as duplicates.
        bDuplicate = False
        Dim sCleanTagName As String = LCase(sLine(1))
        If oTags.Contains(sCleanTagName) Then
            sError += "Duplicate Tag Name"
            ' bDuplicateTag is form-level state; it stays set for the rest of the import once any
            ' duplicate appears. Each duplicate's original name and line number are kept in
            ' oDuplicateTags.
            bDuplicateTag = True
            bDuplicate = True
            oDuplicateTags.Add(New DuplicateTagClass(sLine(1), nLine))
        Else
            oTags.Add(sCleanTagName)
        End If

        ' Messages that do not set bInvalid (event, trend, duplicate) are logged and the row is
        ' still inserted, with no event category or trend where its name is unknown.
        If sError <> "" Then    'Don't need to do any more validation, just display the error
            ' The second Log argument is True for invalid rows and for duplicates. A duplicate
            ' alone does not stop the insert.
            Log("Error: Bad 'Tag' record at line # " & nLine & "(" & sLine(1) & ")" & vbCrLf & "  " & sError, bInvalid Or bDuplicate)
            If bInvalid Then Return
        End If

        'Data is valid, add the tag to the project
        nGroup = InsertFullGroup(sLine(7))
        sNewTag = ""
        sEventCategory = ""
        ' A blank or unknown category name is not in the cache, so the literal NULL is
        ' concatenated into the SQL unquoted.
        If oEventCategories.ContainsKey(LCase(sLine(12))) Then
            sEventCategory = oEventCategories(LCase(sLine(12)))
        Else
            sEventCategory = "NULL"
        End If

        sTrend = ""
        If oTrends.ContainsKey(LCase(sLine(20))) Then
            sTrend = oTrends(LCase(sLine(20)))
        Else
            sTrend = "NULL"
        End If

        'Insert Detail record
        sNewTag = "Insert Variables (ServerId, Type, Unresolved, Name, Description, MessageId, DataTypeId, ByteOffset, BitOffset, Parent, Units, ScaleFactor, ScaleOffset, "
        sNewTag = sNewTag & "Flags, EventCategoryId, EventText, EventFlags, EventClassMask, UserItem1, UserItem2, RawMin, RawMax, TrendId) Values ("
        sNewTag = sNewTag & gnServerId & ","
        sNewTag = sNewTag & "0,"
        sNewTag = sNewTag & "0,"
        sNewTag = sNewTag & "'" & sLine(1) & "',"
        sNewTag = sNewTag & "'" & Replace(sLine(2), "'", "''") & "',"
        ' Indexing the caches directly is only reached after ValidMessage and ValidDataType
        ' returned True, which guarantees both keys are present.
        sNewTag = sNewTag & oMessages(LCase(sLine(3))) & ","
        sNewTag = sNewTag & oDataTypes(LCase(sLine(4))) & ","
        sNewTag = sNewTag & SqlNumber(sLine(5)) & ","
        sNewTag = sNewTag & SqlNumber(sLine(6)) & ","
        sNewTag = sNewTag & nGroup & ","
        sNewTag = sNewTag & "'" + Replace(sLine(8), "'", "''") & "',"
        sNewTag = sNewTag & SqlNumber(sLine(9)) & ","
        sNewTag = sNewTag & SqlNumber(sLine(10)) & ","
        sNewTag = sNewTag & SqlNumber(sLine(11)) & ","
        sNewTag = sNewTag & sEventCategory & ","
        sNewTag = sNewTag & "'" & Replace(sLine(13), "'", "''") & "',"
        sNewTag = sNewTag & SqlNumber(sLine(14)) & ","
        sNewTag = sNewTag & SqlNumber(sLine(15)) & ","
        sNewTag = sNewTag & "'" + Replace(sLine(16), "'", "''") & "',"
        sNewTag = sNewTag & "'" + Replace(sLine(17), "'", "''") & "',"
        sNewTag = sNewTag & SqlNumber(sLine(18)) & ","
        sNewTag = sNewTag & SqlNumber(sLine(19)) & ","
        sNewTag = sNewTag & sTrend
        sNewTag = sNewTag & ")"

        Log("Inserting Tag '" & sLine(1) & "'", False)

        ExecuteSQLLog(sNewTag, gsConnectionString)
    End Sub

    ''' <summary>
    ''' Returns the UserRights Id for the name on this server, converted to a string under Option
    ''' Strict Off. It returns the literal "NULL" when nothing matches or the query fails, so the
    ''' result can be placed straight into SQL. Results are not cached.
    ''' </summary>
    Private Function ValidRight(sRight As String) As String
        Dim oTempData As SqlDataReader = Nothing

        Try
            oTempData = ExecuteSQLWithReturnLog("Select * From UserRights Where ServerId = " & gnServerId & " And Name = '" & Replace(sRight, "'", "''") & "'", gsConnectionString, 30)
            If oTempData.Read Then
                Return oTempData("Id")
            End If
        Catch ex As Exception

        Finally
            If oTempData IsNot Nothing AndAlso Not oTempData.IsClosed Then
                oTempData.Close()
            End If
        End Try

        Return "NULL"
    End Function

    ''' <summary>
    ''' Validates a layout screen row (name, user right name, and sort order from file version 4)
    ''' and inserts it into OverviewScreens. Short rows are padded to four entries.
    ''' </summary>
    Private Sub InsertLayoutScreen(nLine As Integer, sLine() As String, Optional sScreenName As String = "")
        Dim sError As String = ""
        Dim bInvalid As Boolean = False
        Dim nMinLength As Integer = 4

        If sLine.Length < nMinLength Then
            Dim nStart As Integer = sLine.Length
            ReDim Preserve sLine(nMinLength - 1)
            For i = nStart To nMinLength - 1
                sLine(i) = ""
            Next
        End If

        'Validate screen
        'Screen Name
        If sLine(1) = "" Then
            sError = "No name"
            bInvalid = True
        End If

        'Right ID
        Dim sRightId As String = "NULL"
        ' A blank right means no restriction and stays NULL. A right name that does not resolve
        ' rejects the row.
        If Not sLine(2) = "" Then
            sRightId = ValidRight(sLine(2))
            If sRightId = "NULL" Then
                If Not sError = "" Then sError += ","
                sError += "Bad Setpoint Rights Field"
                bInvalid = True
            End If
        End If

        'Sort order
        Dim sSortOrderValue As String = "NULL"
        ' Sort order is read only from file version 4 onward. A non-numeric value logs a message
        ' but does not reject the row, and the column stays NULL.
        If nImportFileVersion >= 4 Then
            If Not sLine(3) = "" Then
                If IsNumeric(sLine(3)) Then
                    sSortOrderValue = SqlNumber(sLine(3))
                Else
                    If Not sError = "" Then sError += ","
                    sError += "Bad Sort Order"
                End If
            End If
        End If

        If sError <> "" Then    'Don't need to do any more validation, just display the error
            Log("Error: Bad 'Layout Screen' record at line # " & nLine & vbCrLf & "  " & sError, bInvalid)
            If bInvalid Then Return
        End If

        'The screen name may come from the function parameters
        Dim sInsertSQL As String = ""
        Dim sScreenNameValue As String = sLine(1)
        ' The caller can override the name that is stored. The oScreens key below still comes from
        ' column 1, so section rows must refer to the name from the CSV.
        If Not sScreenName = "" Then sScreenNameValue = sScreenName
        If nImportFileVersion >= 4 Then
            sInsertSQL = "Insert OverviewScreens (ServerId, Name, UserRightsId, SortOrder) Values ("
            sInsertSQL = sInsertSQL & gnServerId & ","
            sInsertSQL = sInsertSQL & "'" + Replace(sScreenNameValue, "'", "''") & "',"
            sInsertSQL = sInsertSQL & sRightId & ","
            sInsertSQL = sInsertSQL & sSortOrderValue
            ' The insert and SCOPE_IDENTITY run as one batch, so the reader's first row carries
            ' the new screen's identity value.
            sInsertSQL = sInsertSQL & "); Select SCOPE_IDENTITY() As Id;"
        Else
            sInsertSQL = "Insert OverviewScreens (ServerId, Name, UserRightsId) Values ("
            sInsertSQL = sInsertSQL & gnServerId & ","
            sInsertSQL = sInsertSQL & "'" + Replace(sScreenNameValue, "'", "''") & "',"
            sInsertSQL = sInsertSQL & sRightId
            sInsertSQL = sInsertSQL & "); Select SCOPE_IDENTITY() As Id;"
        End If

        Log("Inserting Layout Screen '" & sScreenNameValue & "'", False)

        Dim oTempData As SqlDataReader = Nothing
        Try
            oTempData = ExecuteSQLWithReturnLog(sInsertSQL, gsConnectionString, 30)
            If oTempData.Read Then
                ' The new screen id is recorded under the lowercased CSV name for
                ' InsertLayoutSection to resolve. Any exception here is swallowed, so a screen
                ' that was not recorded makes its sections report "Unknown Screen Name".
                oScreens.Add(LCase(sLine(1)), oTempData(0))
            End If
        Catch ex As Exception

        Finally
            If oTempData IsNot Nothing AndAlso Not oTempData.IsClosed Then
                oTempData.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Validates a layout section row and inserts it into OverviewSections under a screen already
    ''' recorded in oScreens. Columns are screen name, section name, sort order, prefix, suffix and
    ''' roll calibration, plus a section id in column 7 from version 4. Rows are padded to 7 or 8
    ''' entries to match.
    ''' </summary>
    Private Sub InsertLayoutSection(nLine As Integer, sLine() As String)
        Dim sError As String
        Dim bInvalid As Boolean = False
        Dim nMinLength As Integer

        sError = ""
        bInvalid = False
        nMinLength = 7
        If Not nImportFileVersion < 4 Then nMinLength = 8

        If sLine.Length < nMinLength Then
            Dim nStart As Integer
            nStart = sLine.Length
            ReDim Preserve sLine(nMinLength - 1)
            For i = nStart To nMinLength - 1
                sLine(i) = ""
            Next
        End If

        'Validate screen
        'Screen Name
        Dim nScreenId As Integer = -1
        If sLine(1) = "" Then
            sError = "No screen"
            bInvalid = True
        Else
            If oScreens.ContainsKey(LCase(sLine(1))) Then
                nScreenId = oScreens(LCase(sLine(1)))
            Else
                ' With chkDriveOverviewInteractive checked, a section whose screen is unknown is
                ' skipped silently, with no log entry.
                If chkDriveOverviewInteractive.Checked Then Return
                If sError <> "" Then sError += ","
                sError += "Unknown Screen Name"
                bInvalid = True
            End If
        End If

        'Section Name
        Dim sSectionName = sLine(2)
        ' From version 4 a section is identified by the id in column 7, and its name may be blank.
        ' Older files require the name, which then serves as the section's key.
        If Not nImportFileVersion < 4 Then
            If sLine(7) = "" Then
                If sError <> "" Then sError += ","
                sError += "No Section Id"
                bInvalid = True
            End If
        Else
            'Validate section name is not empty for versions below 4
            If sSectionName = "" Then
                If sError <> "" Then sError += ","
                sError += "No Section Name"
                bInvalid = True
            End If
        End If

        'Sort order
        Dim sSortOrderValue As String = "NULL"
        If Not sLine(3) = "" Then
            If IsNumeric(sLine(3)) Then
                sSortOrderValue = SqlNumber(sLine(3))
            Else
                If sError <> "" Then sError += ","
                sError += "Bad Sort Order"
            End If
        End If

        'Prefix
        Dim sPrefixValue As String = "NULL"
        ' Blank prefix and suffix become SQL NULL; otherwise they are quoted with embedded quotes
        ' doubled.
        If Not sLine(4) = "" Then
            sPrefixValue = "'" + Replace(sLine(4), "'", "''") + "'"
        End If

        'Suffix
        Dim sSuffixValue As String = "NULL"
        If Not sLine(5) = "" Then
            sSuffixValue = "'" + Replace(sLine(5), "'", "''") + "'"
        End If

        'Roll Calibration
        Dim sRollCalibrationValue As String = "NULL"
        ' When IsBoolean accepts the value, anything other than a case-insensitive "false" maps to
        ' 1. "TRUE" gives 1, "False" gives 0, and a value IsBoolean rejects leaves NULL.
        If IsBoolean(sLine(6)) Then
            sRollCalibrationValue = IIf(LCase(sLine(6)) <> "false", "1", "0")
        End If

        If sError <> "" Then    'Don't need to do any more validation, just display the error
            Log("Error: Bad 'Layout Screen' record at line # " & nLine & vbCrLf & "  " & sError, bInvalid)
            ' An invalid row returns before the insert, so the placeholder screen id of -1 is
            ' never written.
            If bInvalid Then Return
        End If

        Dim sInsertSQL As String = ""

        sInsertSQL = "Insert OverviewSections (ServerId, ScreenId, Name, SortOrder, Prefix, Suffix, RollCalibration) Values ("
        sInsertSQL += gnServerId & ","
        sInsertSQL += nScreenId & ","
        sInsertSQL += "'" & Replace(sSectionName, "'", "''") & "',"
        sInsertSQL += sSortOrderValue & ","
        sInsertSQL += sPrefixValue & ","
        sInsertSQL += sSuffixValue & ","
        sInsertSQL += sRollCalibrationValue
        sInsertSQL += "); Select SCOPE_IDENTITY() As Id;"

        Log("Inserting Layout Section '" & sLine(2) & "'", False)

        Dim oTempData As SqlDataReader = Nothing
        Try
            oTempData = ExecuteSQLWithReturnLog(sInsertSQL, gsConnectionString, 30)
            If oTempData.Read Then
                ' The new section's identity is recorded per screen in a sorted dictionary. From
                ' version 4 it is keyed by the column 7 id, converted to Integer under Option
                ' Strict Off. Older files key it by the lowercased section name.
                If Not nImportFileVersion < 4 Then
                    If Not oSectionsById.ContainsKey(nScreenId) Then
                        oSectionsById.Add(nScreenId, New SortedDictionary(Of Integer, Integer))
                    End If
                    oSectionsById(nScreenId).Add(sLine(7), oTempData(0))
                Else
                    If Not oSections.ContainsKey(nScreenId) Then
                        oSections.Add(nScreenId, New SortedDictionary(Of String, Integer))
                    End If
                    oSections(nScreenId).Add(LCase(sSectionName), oTempData(0))
                End If
            End If
        Catch ex As Exception

        Finally
            If oTempData IsNot Nothing AndAlso Not oTempData.IsClosed Then
                oTempData.Close()
            End If
        End Try
    End Sub

End Class
