' Turns parsed import-file records of three kinds into database rows: layout caption statuses,
' layout setpoints and layout section controls. Each method first pads the field array to the
' width expected for nImportFileVersion. It then resolves the screen name through oScreens, and
' the section and column through per-screen dictionaries: by name for older files, by numeric ID
' for version 4 and later. Problems are gathered into one comma-separated message and logged with
' the record's line number, and a fatal problem stops that record. Surviving records become INSERT
' statements built as text, with single quotes doubled, and are run through ExecuteSQLLog on the
' global connection string.
Imports System.Windows.Forms
Imports FendaTo.Common.modDatabaseFunctions

Partial Public Class frmImportFullGenericCSV
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Validates one caption-status record and inserts it as a single OverviewDriveInfo row. The
    ''' fault type comes from the text in field 4, thirty register values come from fields 5 to 34,
    ''' and field 35 names a user-defined screen. nLine is used only in log messages.
    ''' </summary>
    Private Sub InsertLayoutCaptionStatus(ByVal nLine As Integer, ByVal sLine() As String)
        Dim sErrors As String = ""
        Dim bFatalError As Boolean = False
        ' Version 4 and later files append a section ID and a column ID in fields 36 and 37, so
        ' two more columns are expected than in older files.
        Dim nExpectedColumns As Integer = 36
        If nImportFileVersion >= 4 Then
            nExpectedColumns = 38
        End If
        ' Short rows are padded rather than rejected, so trailing empty cells may be missing from
        ' the file. sLine is passed ByVal, so ReDim Preserve replaces only the local reference and
        ' the caller's array keeps its length. Example: a version 4 row of 30 fields gets indices
        ' 30 through 37 filled.
        If sLine.Length < nExpectedColumns Then
            Dim nLength As Integer = sLine.Length
            ReDim Preserve sLine(nExpectedColumns - 1)
            ' Each added slot is set to "" so that later tests such as sLine(36) = "" and the
            ' register concatenations treat missing cells exactly like blank ones.
            For i As Integer = nLength To CInt(nExpectedColumns - 1)
                sLine(i) = ""
            Next
        End If

        Dim nScreenID As Integer = -1
        If sLine(1) = "" Then
            sErrors = "No screen"
            bFatalError = True
        Else
            ' Screen names are matched case-insensitively by lowering the field before the
            ' oScreens lookup, so the dictionary keys must be stored in lowercase.
            If oScreens.ContainsKey(LCase(sLine(1))) Then
                nScreenID = oScreens.Item(LCase(sLine(1)))
            Else
                ' With the interactive option checked, a record whose screen is not in oScreens is
                ' dropped silently, with nothing logged and nothing inserted. An empty screen
                ' field is still reported as a fatal error regardless of the option.
                If chkDriveOverviewInteractive.Checked = True Then
                    Exit Sub
                End If
                If sErrors <> "" Then
                    sErrors = sErrors & ","
                End If
                sErrors = sErrors & "Unknown Screen Name"
                bFatalError = True
            End If
        End If

        Dim nSectionID As Integer = -1
        Dim nColumnID As Integer = -1
        ' Version 4 and later files identify section and column by numeric ID, mapped through
        ' oSectionsById and oColumnsById. Older files give names in fields 2 and 3, matched in
        ' lowercase against oSections and oColumns. In both paths the outer dictionary is keyed by
        ' the screen ID resolved above, so the same section ID or name can mean different sections
        ' on different screens.
        If nImportFileVersion >= 4 Then
            If sLine(36) = "" Then
                sErrors = "No section id"
                bFatalError = True
            Else
                If oSectionsById.ContainsKey(nScreenID) = True Then
                    ' AndAlso keeps CInt from running on non-numeric text, where it would throw.
                    ' Such text falls through to the Unknown Section Name error instead.
                    If IsNumeric(sLine(36)) AndAlso oSectionsById.Item(nScreenID).ContainsKey(CInt(sLine(36))) = True Then
                        nSectionID = oSectionsById.Item(nScreenID).Item(CInt(sLine(36)))
                    Else
                        If sErrors <> "" Then
                            sErrors = sErrors & ","
                        End If
                        sErrors = sErrors & "Unknown Section Name"
                        bFatalError = True
                    End If
                Else
                    If sErrors <> "" Then
                        sErrors = sErrors & ","
                    End If
                    sErrors = sErrors & "Unknown Screen Name"
                    bFatalError = True
                End If
            End If
            If sLine(37) = "" Then
                If sErrors <> "" Then sErrors = sErrors & ","
                sErrors = sErrors & "No column id"
                bFatalError = True
            Else
                If oColumnsById.ContainsKey(nScreenID) = True Then
                    ' The same guard applies to the column ID. A non-numeric value is reported as
                    ' Unknown Column Name rather than raising an exception.
                    If IsNumeric(sLine(37)) AndAlso oColumnsById.Item(nScreenID).ContainsKey(CInt(sLine(37))) = True Then
                        nColumnID = oColumnsById.Item(nScreenID).Item(CInt(sLine(37)))
                    Else
                        If sErrors <> "" Then
                            sErrors = sErrors & ","
                        End If
                        sErrors = sErrors & "Unknown Column Name"
                        bFatalError = True
                    End If
                Else
                    If sErrors <> "" Then
                        sErrors = sErrors & ","
                    End If
                    sErrors = sErrors & "Unknown Screen Name"
                    bFatalError = True
                End If
            End If
        Else

            If sLine(2) = "" Then
                sErrors = "No section"
                bFatalError = True
            Else
                If oSections.ContainsKey(nScreenID) = True Then
                    If oSections.Item(nScreenID).ContainsKey(LCase(sLine(2))) = True Then
                        nSectionID = oSections.Item(nScreenID).Item(LCase(sLine(2)))
                    Else
                        If sErrors <> "" Then
                            sErrors = sErrors & ","
                        End If
                        sErrors = sErrors & "Unknown Section Name"
                        bFatalError = True
                    End If
                Else
                    If sErrors <> "" Then
                        sErrors = sErrors & ","
                    End If
                    sErrors = sErrors & "Unknown Screen Name"
                    bFatalError = True
                End If
            End If
            If sLine(3) = "" Then
                sErrors = "No column"
                bFatalError = True
            Else
                If oColumns.ContainsKey(nScreenID) = True Then
                    If oColumns.Item(nScreenID).ContainsKey(LCase(sLine(3))) = True Then
                        nColumnID = oColumns.Item(nScreenID).Item(LCase(sLine(3)))
                    Else
                        If sErrors <> "" Then
                            sErrors = sErrors & ","
                        End If
                        sErrors = sErrors & "Unknown Column Name"
                        bFatalError = True
                    End If
                Else
                    If sErrors <> "" Then
                        sErrors = sErrors & ","
                    End If
                    sErrors = sErrors & "Unknown Screen Name"
                    bFatalError = True
                End If
            End If
        End If

        ' The fault type defaults to "1" when field 4 is blank. It is kept as text because it is
        ' pasted unquoted into the SQL as a number.
        Dim sFaultType As String = "1"
        If sLine(4) <> "" Then
            ' Both sides of each Case are lowered, so letter case in the file does not matter, but
            ' spacing and punctuation must match exactly. Any other text is a fatal error. No case
            ' here yields 10 or 11; those two codes are the fixed values written by the setpoint
            ' and section-control methods below.
            Select Case LCase(sLine(4))
                Case LCase("None")
                    sFaultType = "0"
                Case LCase("Events")
                    sFaultType = "1"
                Case LCase("ACS800 - Standard")
                    sFaultType = "2"
                Case LCase("DCS800")
                    sFaultType = "3"
                Case LCase("ACS800 - Systems")
                    sFaultType = "4"
                Case LCase(".Net Custom")
                    sFaultType = "5"
                Case LCase("GPP 4 Card Set")
                    sFaultType = "6"
                Case LCase("GV 3000")
                    sFaultType = "7"
                Case LCase("SD3000 Non-Regenerative")
                    sFaultType = "8"
                Case LCase("SD3000 Regenerative")
                    sFaultType = "9"
                Case LCase("ACS800 - Systems With Control And Status Words")
                    sFaultType = "12"
                Case LCase("SA 3000")
                    sFaultType = "13"
                Case LCase("SA 3000 Parallel 2")
                    sFaultType = "14"
                Case LCase("PowerFlex 700S")
                    sFaultType = "15"
                Case LCase("PowerFlex 700SII")
                    sFaultType = "16"
                Case LCase("PowerFlex 700VC")
                    sFaultType = "17"
                Case LCase("PowerFlex 755")
                    sFaultType = "18"
                Case LCase("SA 3000 Parallel 1")
                    sFaultType = "19"
                Case LCase("SA 3000 Parallel 3")
                    sFaultType = "20"
                Case LCase("SB 3000 Parallel 1")
                    sFaultType = "21"
                Case LCase("SB 3000 Parallel 2")
                    sFaultType = "22"
                Case LCase("SB 3000 Parallel 3")
                    sFaultType = "23"
                Case LCase("SD3000 Plus Non-Regenerative")
                    sFaultType = "24"
                Case LCase("SD3000 Plus Regenerative")
                    sFaultType = "25"
                Case LCase("FP 3000")
                    sFaultType = "26"
                Case LCase("SIGMA Custom")
                    sFaultType = "27"
                Case LCase("ACS800 - Supply")
                    sFaultType = "28"
                Case LCase("GE Vacon LV 7000 Drive")
                    sFaultType = "29"
                Case LCase("GE Vacon LV 7000 Source")
                    sFaultType = "30"
                Case LCase("Power Flex 700 DC")
                    sFaultType = "31"
                Case LCase("User Defined")
                    sFaultType = "32"
                Case Else
                    If sErrors <> "" Then
                        sErrors = sErrors & ","
                    End If
                    sErrors = sErrors & "Unknown Fault Type"
                    bFatalError = True
            End Select
        End If
        ' The user-defined type (code "32") expects field 35 to name an existing screen. These
        ' messages are added without setting bFatalError, so they are logged with the flag False.
        ' The row is still inserted with whatever field 35 holds.
        If sFaultType = "32" Then
            If sLine(35) = "" Then
                sErrors &= "User Defined Screen Record has no User Defined Screen Name (column 35, AJ)"
            Else
                If UserDefinedDriveDiagnosticsScreenExists(sLine(35)) = False Then
                    sErrors &= "User Defined Screen Record has invalid User Defined Screen Name '" & sLine(35) & "' in column 35 (AJ).  You can import it seperately or manually enter it, but until you do, this status item will not display correctly."
                End If
            End If
        End If


        ' Only fatal problems stop the insert, and in this method the only non-fatal messages are
        ' the user-defined screen checks above. Every failed screen, section or column lookup sets
        ' bFatalError, so past this point all three IDs came from the lookup dictionaries.
        If sErrors <> "" Then
            Log("Error: Bad 'Layout Caption Status' record at line # " & CStr(nLine) & vbNewLine & "  " & sErrors, bFatalError)
            If bFatalError = True Then
                Exit Sub
            End If
        End If

        Dim sSQL As String = ""

        ' The column list and the value list are built by matching loops. Both must stay at thirty
        ' registers in the same order, or the INSERT will have unequal column and value counts.
        sSQL = "Insert OverviewDriveInfo (ColumnId, SectionId, FaultType, UserDefinedDriveDiagnosticsScreenName"
        For i As Integer = 1 To 30
            sSQL = sSQL & ", Register" & CStr(i)
        Next
        sSQL = sSQL & ") Values ("
        sSQL = sSQL & CStr(nColumnID) & ","
        sSQL = sSQL & CStr(nSectionID) & ","
        sSQL = sSQL & sFaultType & ","
        ' Text values are quoted with embedded single quotes doubled, so a quote in a cell cannot
        ' end the SQL literal. For example, Motor 'A' becomes 'Motor ''A'''. The numeric IDs and
        ' the fault code go in unquoted.
        sSQL = sSQL & "'" & Replace(sLine(35), "'", "''") & "'"
        For i As Integer = 1 To 30
            ' Register i takes field 4 + i, so Register1 is field 5 and Register30 is field 34. A
            ' blank cell is written as an empty string, not NULL.
            sSQL = sSQL & ",'" & Replace(sLine(4 + i), "'", "''") & "'"
        Next
        sSQL = sSQL & ")"

        ' The label logged is field 5, the same value stored in Register1.
        Log("Inserting Layout Caption Status '" & sLine(5) & "' (Screen=" & CStr(nScreenID) & ", Section=" & CStr(nSectionID) & ", Column=" & CStr(nColumnID) & ")", False)
        ExecuteSQLLog(sSQL, UHMIEditorGlobal.gsConnectionString)

    End Sub

    ''' <summary>
    ''' Validates one setpoint record and writes two rows. The first is an OverviewDriveInfo row
    ''' with the fixed fault type 10 and fourteen register values. The second is an
    ''' OverviewSectionVColumn row holding the expressions, units and format for the same section
    ''' and column.
    ''' </summary>
    Private Sub InsertLayoutSetpoint(ByVal nLine As Integer, ByVal sLine() As String)
        Dim sErrors As String = ""
        Dim bFatalError As Boolean = False
        ' Version 4 and later files add the section ID in field 22 and the column ID in field 23.
        Dim nExpectedColumns As Integer = 22
        If nImportFileVersion >= 4 Then
            nExpectedColumns = 24
        End If
        If sLine.Length < nExpectedColumns Then
            Dim nLength As Integer = sLine.Length
            ReDim Preserve sLine(nExpectedColumns - 1)
            For i As Integer = nLength To nExpectedColumns - 1
                sLine(i) = ""
            Next
        End If

        Dim nScreenID As Integer = -1
        If sLine(1) = "" Then
            sErrors = "No screen"
            bFatalError = True
        Else
            If oScreens.ContainsKey(LCase(sLine(1))) Then
                nScreenID = oScreens.Item(LCase(sLine(1)))
            Else
                ' As in the caption-status method, the interactive option makes an unknown screen
                ' skip the record without any log entry.
                If chkDriveOverviewInteractive.Checked = True Then
                    Exit Sub
                End If
                If sErrors <> "" Then
                    sErrors = sErrors & ","
                End If
                sErrors = sErrors & "Unknown Screen Name"
                bFatalError = True
            End If
        End If

        Dim nSectionID As Integer = -1
        Dim nColumnID As Integer = -1
        ' This is the same choice between ID and name lookup as in the caption-status method, but
        ' the IDs sit in fields 22 and 23 here.
        If nImportFileVersion >= 4 Then

            If sLine(22) = "" Then
                sErrors = "No section id"
                bFatalError = True
            Else
                If oSectionsById.ContainsKey(nScreenID) = True Then
                    If IsNumeric(sLine(22)) AndAlso oSectionsById.Item(nScreenID).ContainsKey(CInt(sLine(22))) = True Then
                        nSectionID = oSectionsById.Item(nScreenID).Item(CInt(sLine(22)))
                    Else
                        If sErrors <> "" Then
                            sErrors = sErrors & ","
                        End If
                        sErrors = sErrors & "Unknown Section Name"
                        bFatalError = True
                    End If
                Else
                    If sErrors <> "" Then
                        sErrors = sErrors & ","
                    End If
                    sErrors = sErrors & "Unknown Screen Name"
                    bFatalError = True
                End If
            End If
            If sLine(23) = "" Then
                If sErrors <> "" Then sErrors = sErrors & ","
                sErrors = sErrors & "No column id"
                bFatalError = True
            Else
                If oColumnsById.ContainsKey(nScreenID) = True Then
                    If IsNumeric(sLine(23)) AndAlso oColumnsById.Item(nScreenID).ContainsKey(CInt(sLine(23))) = True Then
                        nColumnID = oColumnsById.Item(nScreenID).Item(CInt(sLine(23)))
                    Else
                        If sErrors <> "" Then
                            sErrors = sErrors & ","
                        End If
                        sErrors = sErrors & "Unknown Column Name"
                        bFatalError = True
                    End If
                Else
                    If sErrors <> "" Then
                        sErrors = sErrors & ","
                    End If
                    sErrors = sErrors & "Unknown Screen Name"
                    bFatalError = True
                End If
            End If

        Else

            If sLine(2) = "" Then
                sErrors = "No section"
                bFatalError = True
            Else
                If oSections.ContainsKey(nScreenID) = True Then
                    If oSections.Item(nScreenID).ContainsKey(LCase(sLine(2))) = True Then
                        nSectionID = oSections.Item(nScreenID).Item(LCase(sLine(2)))
                    Else
                        If sErrors <> "" Then
                            sErrors = sErrors & ","
                        End If
                        sErrors = sErrors & "Unknown Section Name"
                        bFatalError = True
                    End If
                Else
                    If sErrors <> "" Then
                        sErrors = sErrors & ","
                    End If
                    sErrors = sErrors & "Unknown Screen Name"
                    bFatalError = True
                End If
            End If
            If sLine(3) = "" Then
                sErrors = "No column"
                bFatalError = True
            Else
                If oColumns.ContainsKey(nScreenID) = True Then
                    If oColumns.Item(nScreenID).ContainsKey(LCase(sLine(3))) = True Then
                        nColumnID = oColumns.Item(nScreenID).Item(LCase(sLine(3)))
                    Else
                        If sErrors <> "" Then
                            sErrors = sErrors & ","
                        End If
                        sErrors = sErrors & "Unknown Column Name"
                        bFatalError = True
                    End If
                Else
                    If sErrors <> "" Then
                        sErrors = sErrors & ","
                    End If
                    sErrors = sErrors & "Unknown Screen Name"
                    bFatalError = True
                End If
            End If
        End If

        'Optional initial settings
        Dim sExpression As String = "NULL"
        ' Optional fields become the bare SQL keyword NULL when blank; otherwise they become a
        ' quoted literal with quotes doubled. The second INSERT concatenates these values
        ' directly, so NULL must not be wrapped in quotes there.
        If sLine(4) <> "" Then sExpression = "'" & Replace(sLine(4), "'", "''") & "'"
        Dim sSetpointExpression As String = "NULL"
        If sLine(5) <> "" Then sSetpointExpression = "'" & Replace(sLine(5), "'", "''") & "'"
        Dim sUnits As String = "NULL"
        If sLine(16) <> "" Then sUnits = "'" & Replace(sLine(16), "'", "''") & "'"
        Dim sFormatString As String = "NULL"
        ' Each capital Z in the format field becomes 0 before quoting, so ZZ.Z is stored as
        ' '00.0'. Replace compares case-sensitively by default here, so a lowercase z is left
        ' unchanged.
        If sLine(17) <> "" Then sFormatString = "'" & Replace(Replace(sLine(17), "Z", "0"), "'", "''") & "'"
        Dim sDatabaseStorage As String = "0"
        ' The storage flag stays "0" unless IsBoolean accepts field 18. In that case any accepted
        ' value other than "false", in any letter case, gives "1". The flag is later written as a
        ' quoted string into Register12.
        If IsBoolean(sLine(18)) = True Then sDatabaseStorage = IIf(LCase(sLine(18)) <> "false", "1", "0")
        ' Every row from this method gets the fixed fault code "10"; it is not read from the file.
        Dim sFaultType As String = "10"
        ' Every error path in this method sets bFatalError, so any message here means the record
        ' is logged and skipped.
        If sErrors <> "" Then
            Log("Error: Bad 'Layout Setpoint' record at line # " & CStr(nLine) & vbNewLine & "  " & sErrors, bFatalError)
            If bFatalError = True Then
                Exit Sub
            End If
        End If

        Dim sSQL As String = ""

        sSQL = "Insert OverviewDriveInfo (ColumnId, SectionId, FaultType"
        For i As Integer = 1 To 10
            sSQL = sSQL & ", Register" & CStr(i)
        Next
        ' Columns are listed out of numeric order on purpose. Register12 gets the database storage
        ' flag, Register11 gets field 19, Register13 gets field 20 and Register14 gets field 21.
        ' Keep this list and the values below aligned.
        sSQL = sSQL & ", Register12, Register11, Register13, Register14"
        sSQL = sSQL & ") Values ("
        sSQL = sSQL & CStr(nColumnID) & ","
        sSQL = sSQL & CStr(nSectionID) & ","
        sSQL = sSQL & sFaultType
        ' Register i takes field 5 + i, so Register1 through Register10 come from fields 6 to 15.
        ' Fields 4 and 5 are not registers; they go to the second table as expressions.
        For i As Integer = 1 To 10
            sSQL = sSQL & ",'" & Replace(sLine(5 + i), "'", "''") & "'"
        Next
        sSQL = sSQL & ",'" & sDatabaseStorage & "'"
        sSQL = sSQL & ",'" & Replace(sLine(19), "'", "''") & "'"
        sSQL = sSQL & ",'" & Replace(sLine(20), "'", "''") & "'"
        sSQL = sSQL & ",'" & Replace(sLine(21), "'", "''") & "'"
        sSQL = sSQL & ")"

        Log("Inserting Layout Setpoint '" & sLine(4) & "' (Screen=" & CStr(nScreenID) & ", Section=" & CStr(nSectionID) & ", Column=" & CStr(nColumnID) & ")", False)
        ' This first insert is outside the Try, so an exception from it propagates to the caller
        ' and the second insert never runs.
        ExecuteSQLLog(sSQL, UHMIEditorGlobal.gsConnectionString)

        ' A failure of the second insert is caught and logged with the full exception text and the
        ' fatal flag. Nothing here removes the OverviewDriveInfo row already written, so that
        ' section and column can end up with a register row but no OverviewSectionVColumn row.
        Try
            sSQL = "Insert OverviewSectionVColumn (SectionId, ColumnId, Expression, SetpointExpression, Units, FormatString) Values (" & CStr(nSectionID) & ", " & CStr(nColumnID) & ", " & sExpression & ", " & sSetpointExpression & ", " & sUnits & ", " & sFormatString & ")"
            ExecuteSQLLog(sSQL, UHMIEditorGlobal.gsConnectionString)
        Catch Ex As Exception
            Log("Error: 'Layout Setpoint' record at line # " & CStr(nLine) & vbNewLine & "  " & Ex.ToString, True)
        End Try

    End Sub

    ''' <summary>
    ''' Validates one section-control record and writes an OverviewDriveInfo row with the fixed
    ''' fault type 11 and fifteen registers taken from fields 4 to 18. It then writes an
    ''' OverviewSectionVColumn row that holds only the units from field 19 and the format from field
    ''' 20.
    ''' </summary>
    Private Sub InsertLayoutSectionControl(ByVal nLine As Integer, ByVal sLine() As String)
        Dim sErrors As String = ""
        Dim bFatalError As Boolean = False
        ' Version 4 and later files append the section ID in field 21 and the column ID in field
        ' 22, immediately after the units and format fields.
        Dim nExpectedColumns As Integer = 21
        If nImportFileVersion >= 4 Then
            nExpectedColumns = 23
        End If
        If sLine.Length < nExpectedColumns Then
            Dim nLength As Integer = sLine.Length
            ReDim Preserve sLine(nExpectedColumns - 1)
            For i As Integer = nLength To nExpectedColumns - 1
                sLine(i) = ""
            Next
        End If

        Dim nScreenID As Integer = -1
        If sLine(1) = "" Then
            sErrors = "No screen"
            bFatalError = True
        Else
            If oScreens.ContainsKey(LCase(sLine(1))) Then
                nScreenID = oScreens.Item(LCase(sLine(1)))
            Else
                If chkDriveOverviewInteractive.Checked = True Then
                    Exit Sub
                End If
                If sErrors <> "" Then
                    sErrors = sErrors & ","
                End If
                sErrors = sErrors & "Unknown Screen Name"
                bFatalError = True
            End If
        End If

        Dim nSectionID As Integer = -1
        Dim nColumnID As Integer = -1
        If nImportFileVersion >= 4 Then

            If sLine(21) = "" Then
                sErrors = "No section id"
                bFatalError = True
            Else
                If oSectionsById.ContainsKey(nScreenID) = True Then
                    If IsNumeric(sLine(21)) AndAlso oSectionsById.Item(nScreenID).ContainsKey(CInt(sLine(21))) = True Then
                        nSectionID = oSectionsById.Item(nScreenID).Item(CInt(sLine(21)))
                    Else
                        If sErrors <> "" Then
                            sErrors = sErrors & ","
                        End If
                        sErrors = sErrors & "Unknown Section Name"
                        bFatalError = True
                    End If
                Else
                    If sErrors <> "" Then
                        sErrors = sErrors & ","
                    End If
                    sErrors = sErrors & "Unknown Screen Name"
                    bFatalError = True
                End If
            End If
            If sLine(22) = "" Then
                If sErrors <> "" Then sErrors = sErrors & ","
                sErrors = sErrors & "No column id"
                bFatalError = True
            Else
                If oColumnsById.ContainsKey(nScreenID) = True Then
                    If IsNumeric(sLine(22)) AndAlso oColumnsById.Item(nScreenID).ContainsKey(CInt(sLine(22))) = True Then
                        nColumnID = oColumnsById.Item(nScreenID).Item(CInt(sLine(22)))
                    Else
                        If sErrors <> "" Then
                            sErrors = sErrors & ","
                        End If
                        sErrors = sErrors & "Unknown Column Name"
                        bFatalError = True
                    End If
                Else
                    If sErrors <> "" Then
                        sErrors = sErrors & ","
                    End If
                    sErrors = sErrors & "Unknown Screen Name"
                    bFatalError = True
                End If
            End If

        Else

            If sLine(2) = "" Then
                sErrors = "No section"
                bFatalError = True
            Else
                If oSections.ContainsKey(nScreenID) = True Then
                    If oSections.Item(nScreenID).ContainsKey(LCase(sLine(2))) = True Then
                        nSectionID = oSections.Item(nScreenID).Item(LCase(sLine(2)))
                    Else
                        If sErrors <> "" Then
                            sErrors = sErrors & ","
                        End If
                        sErrors = sErrors & "Unknown Section Name"
                        bFatalError = True
                    End If
                Else
                    If sErrors <> "" Then
                        sErrors = sErrors & ","
                    End If
                    sErrors = sErrors & "Unknown Screen Name"
                    bFatalError = True
                End If
            End If
            If sLine(3) = "" Then
                sErrors = "No column"
                bFatalError = True
            Else
                If oColumns.ContainsKey(nScreenID) = True Then
                    If oColumns.Item(nScreenID).ContainsKey(LCase(sLine(3))) = True Then
                        nColumnID = oColumns.Item(nScreenID).Item(LCase(sLine(3)))
                    Else
                        If sErrors <> "" Then
                            sErrors = sErrors & ","
                        End If
                        sErrors = sErrors & "Unknown Column Name"
                        bFatalError = True
                    End If
                Else
                    If sErrors <> "" Then
                        sErrors = sErrors & ","
                    End If
                    sErrors = sErrors & "Unknown Screen Name"
                    bFatalError = True
                End If
            End If
        End If

        ' The fixed code "11" marks every row from this method. As in the setpoint method, every
        ' error path sets bFatalError, so any message stops the record.
        Dim sFaultType As String = "11"
        If sErrors <> "" Then
            Log("Error: Bad 'Layout Sectional Control' record at line # " & CStr(nLine) & vbNewLine & "  " & sErrors, bFatalError)
            If bFatalError = True Then
                Exit Sub
            End If
        End If

        Dim sSQL As String = ""

        sSQL = "Insert OverviewDriveInfo (ColumnId, SectionId, FaultType"
        For i As Integer = 1 To 15
            sSQL = sSQL & ", Register" & CStr(i)
        Next
        sSQL = sSQL & ") Values ("
        sSQL = sSQL & CStr(nColumnID) & ","
        sSQL = sSQL & CStr(nSectionID) & ","
        sSQL = sSQL & sFaultType
        For i As Integer = 1 To 15
            ' Register i takes field 3 + i, so Register1 is field 4 and Register15 is field 18.
            ' Field 4 is also the label written to the log below.
            sSQL = sSQL & ",'" & Replace(sLine(3 + i), "'", "''") & "'"
        Next
        sSQL = sSQL & ")"

        Log("Inserting Layout Sectional Control '" & sLine(4) & "' (Screen=" & CStr(nScreenID) & ", Section=" & CStr(nSectionID) & ", Column=" & CStr(nColumnID) & ")", False)
        ExecuteSQLLog(sSQL, UHMIEditorGlobal.gsConnectionString)

        Dim sUnits As String = "NULL"
        If sLine(19) <> "" Then sUnits = "'" & Replace(sLine(19), "'", "''") & "'"
        Dim sFormatString As String = "NULL"
        ' Capital Z becomes 0 in the format here too, so the format strings from both methods are
        ' stored in the same form.
        If sLine(20) <> "" Then sFormatString = "'" & Replace(Replace(sLine(20), "Z", "0"), "'", "''") & "'"

        ' Unlike the setpoint method, this second insert is not wrapped in a Try, so a failure
        ' propagates after the OverviewDriveInfo row already exists. Its column list names
        ' ColumnId before SectionId, and the values follow that order.
        sSQL = "Insert OverviewSectionVColumn (ColumnId, SectionId, Units, FormatString) Values ("
        sSQL = sSQL & CStr(nColumnID) & ","
        sSQL = sSQL & CStr(nSectionID) & ","
        sSQL = sSQL & sUnits & ","
        sSQL = sSQL & sFormatString
        sSQL = sSQL & ")"
        ExecuteSQLLog(sSQL, UHMIEditorGlobal.gsConnectionString)

    End Sub

End Class
