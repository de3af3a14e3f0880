' Turns parsed rows of a generic CSV import into SQL inserts for overview layouts: column
' definitions, caption control states and value cells. Each insert method pads the row to a
' file-version-dependent length. It then resolves the screen name through oScreens and validates
' the fields, joining every problem into one comma-separated message. Fatal problems stop the
' insert, while minor ones only fall back to defaults. InsertLayoutColumn records each new
' database column id per screen in oColumnsById (version 4 and later) or oColumns (older files).
' The state and value rows resolve their columns through those maps, so column rows must be
' processed before the rows that refer to them. Section ids are only read here, from oSectionsById
' or oSections, which must already hold the screen's sections.
Imports FendaTo.Common
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class frmImportFullGenericCSV
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Produces a numeric SQL literal: CDbl parses with the current culture, and the "R" round-trip
    ''' format with InvariantCulture always writes a period as decimal separator, so "2.50" becomes
    ''' "2.5". Callers check IsNumeric before calling, because CDbl throws on text it cannot parse.
    ''' </summary>
    Private Shared Function SqlNumber(ByVal sValue As String) As String
        Return CDbl(sValue).ToString("R", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Quotes text for SQL by doubling each embedded single quote, so it's becomes 'it''s' and the
    ''' value stays a single literal.
    ''' </summary>
    Private Shared Function SqlText(ByVal sValue As String) As String
        Return "'" & Replace(sValue, "'", "''") & "'"
    End Function

    ''' <summary>
    ''' Validates one layout column row, inserts an OverviewColumns record and remembers the new
    ''' identity under the row's column key for its screen. Only problems that set bError block the
    ''' insert; a bad sort order, color or bar graph limit is logged and the default is used
    ''' instead.
    ''' </summary>
    Private Sub InsertLayoutColumn(ByVal nLine As Integer, ByVal sLine() As String)

        'Confirms:
        '0 = ServerId Set
        '1 = Screen Name Set
        '2 = ColumnName set
        '5 = Column Type Set 
        '10 = Bar Graph Min Is number
        '11 = Bar Graph Max is number
        '14 = Column Id Set

        Dim sError As String = ""
        ' sError gathers every message for the row, for example "No Column Type,Bad Sort Order";
        ' bError is set only by problems that must stop the insert.
        Dim bError As Boolean = False

        Dim nColumnStringId As Integer = 13
        ' Version 4 files carry a numeric column id at field 14, while older files end at the SPAD
        ' flag in field 13.
        If nImportFileVersion >= 4 Then
            nColumnStringId = 14
        End If

        'if too small, extend it.
        If sLine.Length < nColumnStringId + 1 Then
            ' Pads short rows with empty fields so later fixed-index reads cannot go out of range;
            ' a version 4 row with 10 fields grows to 15, with fields 10 to 14 set to "". ReDim
            ' Preserve builds a new array bound to the local parameter, so the caller's array
            ' keeps its length.
            Dim nLen = sLine.Length
            ReDim Preserve sLine(nColumnStringId)
            For i As Integer = nLen To nColumnStringId
                sLine(i) = ""
            Next
        End If

        'Turn Screen Name into Screen Id.
        Dim nScreenId As Integer = -1
        ' An empty screen is the first check, so it assigns the message directly instead of
        ' appending.
        If sLine(1) = "" Then
            sError = "No screen"
            bError = True
        ElseIf oScreens.ContainsKey(LCase(sLine(1))) Then
            ' oScreens is keyed by lowercased names, which makes the screen lookup
            ' case-insensitive.
            nScreenId = oScreens.Item(LCase(sLine(1)))
        Else
            'This variation is not loaded... because we didn't construct it based on the desired screen)
            If chkDriveOverviewInteractive.Checked Then Return
            ' Reached only when the interactive checkbox is clear; with it checked the row was
            ' dropped above without any log entry.
            If sError <> "" Then sError = sError & ","
            sError = sError & "Unknown Screen Name"
            bError = True
        End If

        ' The name is always written as the column Title, and in older files it is also the key
        ' that later rows use to find this column.
        Dim sName As String = sLine(2)

        ' Each file version requires the field it will later key the column by: the numeric id in
        ' version 4, the name before that.
        If nImportFileVersion >= 4 Then
            If sLine(nColumnStringId) = "" Then
                If sError <> "" Then sError = sError & ","
                sError = sError & "No column Id"
                bError = True
            End If
        Else
            If sName = "" Then
                If sError <> "" Then sError = sError & ","
                sError = sError & "No Column Name"
                bError = True
            End If
        End If

        ' Empty units become SQL NULL; otherwise the text is quoted with embedded quotes doubled.
        Dim sUnits As String = "NULL"
        If sLine(3) <> "" Then sUnits = "'" & Replace(sLine(3), "'", "''") & "'"

        Dim sFormatString As String = "NULL"
        ' Every uppercase Z in the format string becomes 0 before quoting, so "ZZ9.9" is stored as
        ' "009.9".
        If sLine(4) <> "" Then sFormatString = "'" & Replace(Replace(sLine(4), "Z", "0"), "'", "''") & "'" 'prevent Sql errors.

        'Change Column Types to Id:
        ' Caption Feedback 
        ' Value Feedback
        ' Caption PB Feedback        
        ' Setpoint
        ' Sectional Controls
        Dim nColumnType As Integer = -1
        ' Matching is case-insensitive and the texts must equal the Case strings exactly, so the
        ' type must read "sectional control", singular; anything else is fatal.
        If sLine(5) = "" Then
            If sError <> "" Then sError = sError & ","
            sError = sError & "No Column Type"
            bError = True
        Else
            Select Case LCase(sLine(5))
                Case "caption feedback"
                    nColumnType = CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.CaptionFeedback)
                Case "value feedback"
                    nColumnType = CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.ValueFeedback)
                Case "caption pb feedback"
                    nColumnType = CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.CaptionPushbutton)
                Case "setpoint"
                    nColumnType = CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.Setpoint)
                Case "sectional control"
                    nColumnType = CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.SectionControl)
                Case Else
                    If sError <> "" Then sError = sError & ","
                    sError = sError & "Invalid Column Type"
                    bError = True
            End Select
        End If

        ' A non-numeric sort order is only a warning, so the column is still inserted with a NULL
        ' SortOrder.
        Dim sSortOrder As String = "NULL"
        If sLine(6) <> "" Then
            If IsNumeric(sLine(6)) Then
                sSortOrder = SqlNumber(sLine(6))
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Bad Sort Order"
            End If
        End If


        'Validate ForeColor
        Dim sForeColor As String = "'ControlText'"
        ' IsColor decides validity; an empty or rejected color leaves the 'ControlText' default,
        ' and a rejected one is logged without stopping the insert.
        If sLine(7) <> "" Then
            If IsColor(sLine(7)) Then
                sForeColor = SqlText(sLine(7))
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Bad Foreground Color"
            End If
        End If

        'Validate BackColor        
        Dim sBackColor As String = "'Control'"
        ' The same rule applies to the background, with 'Control' as the default.
        If sLine(8) <> "" Then
            If IsColor(sLine(8)) Then
                sBackColor = SqlText(sLine(8))
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Bad Background Color"
            End If
        End If

        Dim sBarGraphEnabled As String = "NULL"
        ' For a field that IsBoolean accepts, any spelling other than "false" (case-insensitive)
        ' gives 1, so "TRUE" gives 1 and "False" gives 0. Empty or non-boolean text leaves NULL
        ' without any message.
        If IsBoolean(sLine(9)) Then sBarGraphEnabled = IIf(LCase(sLine(9)) <> "false", "1", "0")

        ' Bar graph limits are checked independently of each other and of the enabled flag; a bad
        ' value is only a warning and stays NULL.
        Dim sBarGraphMin As String = "NULL"
        If sLine(10) <> "" Then
            If IsNumeric(sLine(10)) Then
                sBarGraphMin = SqlNumber(sLine(10))
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Bad Bar Graph Min"
            End If
        End If

        Dim sBarGraphMax As String = "NULL"
        If sLine(11) <> "" Then
            If IsNumeric(sLine(11)) Then
                sBarGraphMax = SqlNumber(sLine(11))
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Bad Bar Graph Max"
            End If
        End If

        Dim sRollCalibration As String = "NULL"
        If IsBoolean(sLine(12)) Then sRollCalibration = IIf(LCase(sLine(12)) <> "false", "1", "0")

        Dim sSpad As String = "NULL"
        ' The SPAD flag is read from field 13 in every version, which is why older rows are padded
        ' to at least 14 fields.
        If IsBoolean(sLine(13)) Then sSpad = IIf(LCase(sLine(13)) <> "false", "1", "0")

        'Display our errors.
        If sError <> "" Then
            ' The accumulated message is logged once per row; the row is abandoned only if a fatal
            ' problem was found.
            Log("Error: Bad 'Layout Column' record at line # " & nLine & vbCrLf & "  " & sError, bError)
            If bError Then Return
        End If

        'Create OverviewColums record.
        Dim sSql As String = ""
        ' SPAD comes before SortOrder in this column list, so the values below are appended in
        ' exactly that order.
        sSql = "Insert OverviewColumns (ServerId, ScreenId, OverviewColumnTypeId, Title, Units, FormatString, ForegroundColor, BackgroundColor, BargraphEnabled, BargraphMin, BargraphMax, SPAD, SortOrder, RollCalibration) Values ("
        ' Ids and numeric literals go in unquoted; text fields were already quoted when they were
        ' prepared. Since fatal errors returned earlier, nScreenId and nColumnType hold resolved
        ' values here.
        sSql = sSql & gnServerId & ","
        sSql = sSql & nScreenId & ","
        sSql = sSql & nColumnType & ","
        sSql = sSql & "'" & Replace(sName, "'", "''") & "',"
        sSql = sSql & sUnits & ","
        sSql = sSql & sFormatString & ","
        sSql = sSql & sForeColor & ","
        sSql = sSql & sBackColor & ","
        sSql = sSql & sBarGraphEnabled & ","
        sSql = sSql & sBarGraphMin & ","
        sSql = sSql & sBarGraphMax & ","
        sSql = sSql & sSpad & ","
        sSql = sSql & sSortOrder & ","
        sSql = sSql & sRollCalibration
        ' The SELECT SCOPE_IDENTITY() in the same batch returns the identity of the row just
        ' inserted, read below as column 0.
        sSql = sSql & "); Select SCOPE_IDENTITY() As Id;"
        Log("Inserting Layout Column '" & sLine(2) & "'", False)
        Dim oReader As SqlDataReader = Nothing
        Try
            oReader = ExecuteSQLWithReturnLog(sSql, gsConnectionString, 30)

            'Add the details.
            If oReader.Read Then

                ' Version 4 maps the file's numeric column id to the database id per screen; older
                ' files map the lowercased column name instead. A repeated key for the same
                ' screen, or a non-numeric id passed to CInt, throws inside the Try and ends up in
                ' the empty Catch. The row stays inserted, and the existing mapping is kept.
                If nImportFileVersion >= 4 Then

                    If Not oColumnsById.ContainsKey(nScreenId) Then
                        oColumnsById.Add(nScreenId, New SortedDictionary(Of Integer, Integer))
                    End If
                    oColumnsById.Item(nScreenId).Add(CInt(sLine(nColumnStringId)), CInt(oReader(0)))

                Else

                    If Not oColumns.ContainsKey(nScreenId) Then
                        oColumns.Add(nScreenId, New SortedDictionary(Of String, Integer))
                    End If
                    oColumns.Item(nScreenId).Add(LCase(sName), CInt(oReader(0)))

                End If

            End If

        Catch ex As Exception

        Finally
            ' Closes the reader whether or not the mapping step threw, so the connection behind it
            ' is not left with an open reader.
            If oReader IsNot Nothing Then
                If Not oReader.IsClosed Then oReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Validates one caption control state row, resolves its screen, section and column to database
    ''' ids, and inserts an OverviewStatuses record. The column must have been inserted earlier by
    ''' InsertLayoutColumn in this run, or the lookup fails.
    ''' </summary>
    Private Sub InsertLayoutCaptionControlState(ByVal nLine As Integer, ByVal sLine() As String)

        'Confirms:
        '0 = ServerId Set
        '1 = Screen Name Set
        '2 = Section Name Set
        '3 = Column Name Set
        '4 = Index Set
        '5 = Caption Set
        '6 = Forecolor Set
        '7 = BackColor Set
        '8 = Expression Set

        Dim sError As String = ""
        Dim bError As Boolean = False

        ' Older rows end at the expression in field 8; version 4 rows add a section id (field 9)
        ' and a column id (field 10).
        Dim nLastField As Integer = 8
        If nImportFileVersion >= 4 Then
            nLastField = 10
        End If

        'if too small, extend it.
        If sLine.Length < nLastField + 1 Then
            Dim nLen = sLine.Length
            ReDim Preserve sLine(nLastField)
            For i As Integer = nLen To nLastField
                sLine(i) = ""
            Next
        End If

        'Turn Screen Name into Screen Id.
        Dim nScreenId As Integer = -1
        If sLine(1) = "" Then
            sError = "No screen"
            bError = True
        ElseIf oScreens.ContainsKey(LCase(sLine(1))) Then
            nScreenId = oScreens.Item(LCase(sLine(1)))
        Else
            'This variation is not loaded... because we didn't construct it based on the desired screen)
            If chkDriveOverviewInteractive.Checked Then Return
            If sError <> "" Then sError = sError & ","
            sError = sError & "Unknown Screen Name"
            bError = True
        End If

        'Turn Section Name to Section Id.
        Dim nSectionId As Integer = -1
        Dim nColumnNameId As Integer = -1

        ' Version 4 resolves section and column by numeric ids from fields 9 and 10, with
        ' IsNumeric checked before CInt so bad text fails the lookup instead of throwing. Older
        ' files resolve them by the lowercased names in fields 2 and 3.
        If nImportFileVersion >= 4 Then
            If sLine(9) = "" Then
                sError = "No section id"
                bError = True
            ElseIf oSectionsById.ContainsKey(nScreenId) Then
                If IsNumeric(sLine(9)) AndAlso oSectionsById.Item(nScreenId).ContainsKey(CInt(sLine(9))) Then
                    nSectionId = oSectionsById.Item(nScreenId).Item(CInt(sLine(9)))
                Else
                    If sError <> "" Then sError = sError & ","
                    sError = sError & "Unknown Section Name"
                    bError = True
                End If
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Unknown Screen Name"
                bError = True
            End If

            If sLine(10) = "" Then
                If sError <> "" Then sError = sError & ","
                sError = sError & "No column id"
                bError = True
            ElseIf oColumnsById.ContainsKey(nScreenId) Then
                If IsNumeric(sLine(10)) AndAlso oColumnsById.Item(nScreenId).ContainsKey(CInt(sLine(10))) Then
                    nColumnNameId = oColumnsById.Item(nScreenId).Item(CInt(sLine(10)))
                Else
                    If sError <> "" Then sError = sError & ","
                    sError = sError & "Unknown Column Name"
                    bError = True
                End If
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Unknown Screen Name"
                bError = True
            End If
        Else
            If sLine(2) = "" Then
                sError = "No section"
                bError = True
            ElseIf oSections.ContainsKey(nScreenId) Then
                If oSections.Item(nScreenId).ContainsKey(LCase(sLine(2))) Then
                    nSectionId = oSections.Item(nScreenId).Item(LCase(sLine(2)))
                Else
                    If sError <> "" Then sError = sError & ","
                    sError = sError & "Unknown Section Name"
                    bError = True
                End If
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Unknown Screen Name"
                bError = True
            End If

            If sLine(3) = "" Then
                sError = "No column"
                bError = True
            ElseIf oColumns.ContainsKey(nScreenId) Then
                If oColumns.Item(nScreenId).ContainsKey(LCase(sLine(3))) Then
                    nColumnNameId = oColumns.Item(nScreenId).Item(LCase(sLine(3)))
                Else
                    If sError <> "" Then sError = sError & ","
                    sError = sError & "Unknown Column Name"
                    bError = True
                End If
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Unknown Screen Name"
                bError = True
            End If
        End If

        'Get the Sort Order.
        Dim sIndex As String = "NULL"
        ' Unlike the column sort order, a non-numeric index is fatal for this record.
        If sLine(4) <> "" Then
            If IsNumeric(sLine(4)) Then
                sIndex = SqlNumber(sLine(4))
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Bad Order"
                bError = True
            End If
        End If

        Dim sCaption As String = "NULL"
        If sLine(5) <> "" Then sCaption = "'" & Replace(sLine(5), "'", "''") & "'"

        'Validate ForeColor
        Dim sForeColor As String = "'ControlText'"
        ' The colors follow the same default-and-warn rule as in InsertLayoutColumn.
        If sLine(6) <> "" Then
            If IsColor(sLine(6)) Then
                sForeColor = SqlText(sLine(6))
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Bad Foreground Color"
            End If
        End If

        'Validate BackColor        
        Dim sBackColor As String = "'Control'"
        If sLine(7) <> "" Then
            If IsColor(sLine(7)) Then
                sBackColor = SqlText(sLine(7))
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Bad Background Color"
            End If
        End If

        ' The expression is stored verbatim apart from quote doubling; it is not validated here.
        Dim sExpression As String = "NULL"
        If sLine(8) <> "" Then sExpression = "'" & Replace(sLine(8), "'", "''") & "'"

        'Display our errors.
        If sError <> "" Then
            ' The row is abandoned only if a fatal problem was found; warnings alone still insert.
            Log("Error: Bad 'Layout Caption Control State' record at line # " & nLine & vbCrLf & "  " & sError, bError)
            If bError Then Return
        End If

        'Create OverviewStatuses.
        Dim sSql As String = ""
        ' Index is bracketed in the column list; the statement returns no identity, so nothing is
        ' recorded for later rows.
        sSql = "Insert OverviewStatuses (ServerId, ColumnId, SectionId, [Index], Caption, ForegroundColor, BackgroundColor, Expression) Values ("
        sSql = sSql & gnServerId & ","
        sSql = sSql & nColumnNameId & ","
        sSql = sSql & nSectionId & ","
        sSql = sSql & sIndex & ","
        sSql = sSql & sCaption & ","
        sSql = sSql & sForeColor & ","
        sSql = sSql & sBackColor & ","
        sSql = sSql & sExpression
        sSql = sSql & ")"
        Log("Inserting Layout Caption Control State '" & sLine(5) & "' (Screen=" & nScreenId & ", Section=" & nSectionId & ", Column=" & nColumnNameId & ")", False)
        ExecuteSQLLog(sSql, gsConnectionString)
    End Sub

    ''' <summary>
    ''' Validates one value row, resolves its screen, section and column, and inserts an
    ''' OverviewSectionVColumn record linking a value expression to that section and column. Like
    ''' the state rows, it depends on the column having been mapped earlier in the run.
    ''' </summary>
    Private Sub InsertLayoutValue(ByVal nLine As Integer, ByVal sLine() As String)

        'Confirms:
        '0 = ServerId Set
        '1 = Screen Name Set
        '2 = Section Name Set
        '3 = Column Name Set
        '4 = Value Set

        Dim sError As String = ""
        Dim bError As Boolean = False

        ' The last field index the row is padded to: 7 for the format string in older files,
        ' 9 for the column id in version 4.
        Dim nLastField As Integer = 7
        If nImportFileVersion >= 4 Then
            nLastField = 9
        End If

        'if too small, extend it.
        If sLine.Length < nLastField + 1 Then
            Dim nLen = sLine.Length
            ReDim Preserve sLine(nLastField)
            For i As Integer = nLen To nLastField
                sLine(i) = ""
            Next
        End If

        'Turn Screen Name into Screen Id.
        Dim nScreenId As Integer = -1
        If sLine(1) = "" Then
            sError = "No screen"
            bError = True
        ElseIf oScreens.ContainsKey(LCase(sLine(1))) Then
            nScreenId = oScreens.Item(LCase(sLine(1)))
        Else
            'This variation is not loaded... because we didn't construct it based on the desired screen)
            If chkDriveOverviewInteractive.Checked Then Return
            If sError <> "" Then sError = sError & ","
            sError = sError & "Unknown Screen Name"
            bError = True
        End If

        Dim nSectionId As Integer = -1
        Dim nColumnNameId As Integer = -1
        ' Version 4 takes the section id from field 8 and the column id from field 9, one position
        ' earlier than in caption state rows.
        If nImportFileVersion >= 4 Then
            If sLine(8) = "" Then
                sError = "No section id"
                bError = True
            ElseIf oSectionsById.ContainsKey(nScreenId) Then
                If IsNumeric(sLine(8)) AndAlso oSectionsById.Item(nScreenId).ContainsKey(CInt(sLine(8))) Then
                    nSectionId = oSectionsById.Item(nScreenId).Item(CInt(sLine(8)))
                Else
                    If sError <> "" Then sError = sError & ","
                    sError = sError & "Unknown Section Name"
                    bError = True
                End If
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Unknown Screen Name"
                bError = True
            End If

            If sLine(9) = "" Then
                If sError <> "" Then sError = sError & ","
                sError = sError & "No column id"
                bError = True
            ElseIf oColumnsById.ContainsKey(nScreenId) Then
                If IsNumeric(sLine(9)) AndAlso oColumnsById.Item(nScreenId).ContainsKey(CInt(sLine(9))) Then
                    nColumnNameId = oColumnsById.Item(nScreenId).Item(CInt(sLine(9)))
                Else
                    If sError <> "" Then sError = sError & ","
                    sError = sError & "Unknown Column Name"
                    bError = True
                End If
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Unknown Screen Name"
                bError = True
            End If
        Else
            If sLine(2) = "" Then
                sError = "No section"
                bError = True
            ElseIf oSections.ContainsKey(nScreenId) Then
                If oSections.Item(nScreenId).ContainsKey(LCase(sLine(2))) Then
                    nSectionId = oSections.Item(nScreenId).Item(LCase(sLine(2)))
                Else
                    If sError <> "" Then sError = sError & ","
                    sError = sError & "Unknown Section Name"
                    bError = True
                End If
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Unknown Screen Name"
                bError = True
            End If

            If sLine(3) = "" Then
                sError = "No column"
                bError = True
            ElseIf oColumns.ContainsKey(nScreenId) Then
                If oColumns.Item(nScreenId).ContainsKey(LCase(sLine(3))) Then
                    nColumnNameId = oColumns.Item(nScreenId).Item(LCase(sLine(3)))
                Else
                    If sError <> "" Then sError = sError & ","
                    sError = sError & "Unknown Column Name"
                    bError = True
                End If
            Else
                If sError <> "" Then sError = sError & ","
                sError = sError & "Unknown Screen Name"
                bError = True
            End If
        End If

        ' Field 4 holds the value text and is stored in the Expression column.
        Dim sValue As String = "NULL"
        If sLine(4) <> "" Then sValue = "'" & Replace(sLine(4), "'", "''") & "'"

        Dim sSetpointExpression As String = "NULL"
        If sLine(5) <> "" Then sSetpointExpression = "'" & Replace(sLine(5), "'", "''") & "'"

        Dim sUnits As String = "NULL"
        If sLine(6) <> "" Then sUnits = "'" & Replace(sLine(6), "'", "''") & "'"

        Dim sFormatString As String = "NULL"
        ' The same Z-to-0 substitution as for column format strings, so "ZZ.Z" becomes "00.0".
        If sLine(7) <> "" Then sFormatString = "'" & Replace(Replace(sLine(7), "Z", "0"), "'", "''") & "'" 'prevent Sql errors.

        'Display our errors.
        If sError <> "" Then
            Log("Error: Bad 'Layout Value' record at line # " & nLine & vbCrLf & "  " & sError, bError)
            If bError Then Return
        End If

        Dim sSql As String = ""
        ' The values are appended in the order of this column list (Expression, Units,
        ' FormatString, SetpointExpression), not in field order; no ServerId is written for this
        ' table.
        sSql = "Insert OverviewSectionVColumn (ColumnId, SectionId, Expression, Units, FormatString, SetpointExpression) Values ("
        sSql = sSql & nColumnNameId & ","
        sSql = sSql & nSectionId & ","
        sSql = sSql & sValue & ","
        sSql = sSql & sUnits & ","
        sSql = sSql & sFormatString & ","
        sSql = sSql & sSetpointExpression
        sSql = sSql & ")"
        ' The logged value is the quoted SQL form, or NULL when field 4 was empty.
        Log("Inserting Layout Value '" & sValue & "' (Screen=" & nScreenId & ", Section=" & nSectionId & ", Column=" & nColumnNameId & ")", False)
        ExecuteSQLLog(sSql, gsConnectionString)
    End Sub

End Class
