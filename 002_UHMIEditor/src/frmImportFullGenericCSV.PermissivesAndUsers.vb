Imports System.Data.SqlClient
Imports System.IO

Partial Public Class frmImportFullGenericCSV
    Inherits System.Windows.Forms.Form

    'Screens
    'Sections per screen
    'Sections per screen by SectionsById

    Private Sub InsertLayoutSectionalControlFeedbackState(ByVal nLine As Integer, ByVal sLine() As String)

        ' Checks one feedback-state record and inserts it into OverviewStatuses. Each problem
        ' found is appended to sErrorMessage, separated by commas. bErrorFatal records whether any
        ' of those problems stops the insert, so one log entry can report every fault on the line
        ' at once.
        Dim sErrorMessage As String = ""
        Dim bErrorFatal As Boolean = False

        ' Version 4 files carry twelve fields (indexes 0 to 11) and older files carry ten. A short
        ' line is padded with empty strings so the fixed indexes below never go out of range. For
        ' example, a version 4 line with nine fields gets fields 9, 10 and 11 set to "".
        Dim nMaxSize As Integer = 10
        If nImportFileVersion >= 4 Then
            nMaxSize = 12
        End If
        If sLine.Length < nMaxSize Then
            Dim nSize As Integer = sLine.Length
            ReDim Preserve sLine(nMaxSize - 1)
            For i As Integer = nSize To nMaxSize - 1
                sLine(i) = ""
            Next i
        End If

        Dim nScreenID As Integer = -1
        If sLine(1) = "" Then
            sErrorMessage = "No screen"
            bErrorFatal = True
        Else
            ' Screen names are looked up in lower case, so "Main" and "MAIN" match the same entry
            ' in oScreens.
            If oScreens.ContainsKey(LCase(sLine(1))) Then
                nScreenID = oScreens.Item(LCase(sLine(1)))
            Else
                ' With the interactive drive-overview box checked, an unknown screen skips the
                ' record quietly, with no log entry and no insert.
                If Me.chkDriveOverviewInteractive.Checked Then Return
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Unknown Screen Name"
                bErrorFatal = True
            End If
        End If

        Dim nSectionID As Integer = -1
        Dim nColumnID As Integer = -1
        ' Version 4 and later identify the section and column by number in fields 10 and 11,
        ' through the per-screen oSectionsById and oColumnsById maps. Older files use names in
        ' fields 2 and 3, through oSections and oColumns. If the screen was not found, nScreenID
        ' is still -1, and the per-screen lookup reports the screen again unless -1 is a key.
        If nImportFileVersion >= 4 Then

            If sLine(10) = "" Then
                sErrorMessage = "No section id"
                bErrorFatal = True
            Else
                If oSectionsById.ContainsKey(nScreenID) Then
                    ' IsNumeric is tested before CInt, and AndAlso skips the CInt when the test
                    ' fails. A non-numeric id therefore lands in the "Unknown Section Name" branch
                    ' instead of throwing.
                    If IsNumeric(sLine(10)) AndAlso oSectionsById.Item(nScreenID).ContainsKey(CInt(sLine(10))) Then
                        nSectionID = oSectionsById.Item(nScreenID).Item(CInt(sLine(10)))
                    Else
                        If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                        sErrorMessage = sErrorMessage & "Unknown Section Name"
                        bErrorFatal = True
                    End If
                Else
                    If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                    sErrorMessage = sErrorMessage & "Unknown Screen Name"
                    bErrorFatal = True
                End If
            End If
            If sLine(11) = "" Then
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "No column id"
                bErrorFatal = True
            Else
                If oColumnsById.ContainsKey(nScreenID) Then
                    If IsNumeric(sLine(11)) AndAlso oColumnsById.Item(nScreenID).ContainsKey(CInt(sLine(11))) Then
                        nColumnID = oColumnsById.Item(nScreenID).Item(CInt(sLine(11)))
                    Else
                        If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                        sErrorMessage = sErrorMessage & "Unknown Column Name"
                        bErrorFatal = True
                    End If
                Else
                    If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                    sErrorMessage = sErrorMessage & "Unknown Screen Name"
                    bErrorFatal = True
                End If
            End If

        Else

            If sLine(2) = "" Then
                sErrorMessage = "No section"
                bErrorFatal = True
            Else
                ' For older files, the section name is lower-cased to match the keys of the inner
                ' per-screen map.
                If oSections.ContainsKey(nScreenID) Then
                    If oSections.Item(nScreenID).ContainsKey(LCase(sLine(2))) Then
                        nSectionID = oSections.Item(nScreenID).Item(LCase(sLine(2)))
                    Else
                        If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                        sErrorMessage = sErrorMessage & "Unknown Section Name"
                        bErrorFatal = True
                    End If
                Else
                    If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                    sErrorMessage = sErrorMessage & "Unknown Screen Name"
                    bErrorFatal = True
                End If
            End If
            If sLine(3) = "" Then
                sErrorMessage = "No column"
                bErrorFatal = True
            Else
                If oColumns.ContainsKey(nScreenID) Then
                    If oColumns.Item(nScreenID).ContainsKey(LCase(sLine(3))) Then
                        nColumnID = oColumns.Item(nScreenID).Item(LCase(sLine(3)))
                    Else
                        If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                        sErrorMessage = sErrorMessage & "Unknown Column Name"
                        bErrorFatal = True
                    End If
                Else
                    If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                    sErrorMessage = sErrorMessage & "Unknown Screen Name"
                    bErrorFatal = True
                End If
            End If

        End If

        Dim sPBIndex As String = ""
        ' Field 4 names a push button from PB1 to PB5, in any case. It is stored as a zero-based
        ' index in the OtherId column, so "PB3" becomes "2". Any other text, including empty, is
        ' fatal.
        Select Case LCase(sLine(4))
            Case "pb1"
                sPBIndex = "0"
            Case "pb2"
                sPBIndex = "1"
            Case "pb3"
                sPBIndex = "2"
            Case "pb4"
                sPBIndex = "3"
            Case "pb5"
                sPBIndex = "4"
            Case Else
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Unknown PB (1-5)"
                bErrorFatal = True
        End Select

        Dim sOrderIndex As String = ""
        If Not sLine(5) = "" Then
            If IsNumeric(sLine(5)) Then
                ' Val followed by an InvariantCulture ToString writes the number with a "."
                ' decimal point, which is what the SQL text needs whatever the machine's regional
                ' settings. The result goes into the [Index] column.
                sOrderIndex = Val(sLine(5)).ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Non-numeric Order"
                bErrorFatal = True
            End If
        Else
            If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
            sErrorMessage = sErrorMessage & "Unknown Order"
            bErrorFatal = True
        End If

        ' Colour values are written as quoted SQL literals. A colour that fails IsColor is
        ' reported but is not fatal, so the record is still inserted with the default colour
        ' ControlText (or Control for the background).
        Dim sForegroundColor As String = "'ControlText'"
        If Not sLine(7) = "" Then
            If IsColor(sLine(7)) Then
                sForegroundColor = "'" & sLine(7) & "'"
            Else
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Bad Foreground Color"
            End If
        End If

        Dim sBackgroundColor As String = "'Control'"
        If Not sLine(8) = "" Then
            If IsColor(sLine(8)) Then
                sBackgroundColor = "'" & sLine(8) & "'"
            Else
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Bad Background Color"
            End If
        End If

        ' An empty expression is stored as SQL NULL. Otherwise, single quotes are doubled so the
        ' text stays one T-SQL string literal.
        Dim sExpression As String = "NULL"
        If Not sLine(9) = "" Then
            sExpression = "'" & sLine(9).Replace("'", "''") & "'"
        End If

        ' Errors that are not fatal, such as bad colours, are logged and the insert still goes
        ' ahead. Only a fatal error ends the method here.
        If Not sErrorMessage = "" Then
            Log("Error: Bad 'Layout Sectional Control Feedback State' record at line # " & nLine & vbCrLf & "  " & sErrorMessage, bErrorFatal)
            If bErrorFatal Then Return
        End If

        Dim sSQLInsertStatement As String = ""
        ' The values are appended in the same order as this column list: server, column, section,
        ' push-button index as OtherId, order as [Index], caption from field 6, the two colours,
        ' and then the expression.
        sSQLInsertStatement = "Insert OverviewStatuses (ServerId, ColumnId, SectionId, OtherId, [Index], Caption, ForegroundColor, " & _
                                        "BackgroundColor, Expression) Values ("
        sSQLInsertStatement = sSQLInsertStatement & gnServerId & ","
        sSQLInsertStatement = sSQLInsertStatement & nColumnID & ","
        sSQLInsertStatement = sSQLInsertStatement & nSectionID & ","
        sSQLInsertStatement = sSQLInsertStatement & sPBIndex & ","
        sSQLInsertStatement = sSQLInsertStatement & sOrderIndex & ","
        sSQLInsertStatement = sSQLInsertStatement & "'" & sLine(6).Replace("'", "''") & "',"
        sSQLInsertStatement = sSQLInsertStatement & sForegroundColor & ","
        sSQLInsertStatement = sSQLInsertStatement & sBackgroundColor & ","
        sSQLInsertStatement = sSQLInsertStatement & sExpression
        sSQLInsertStatement = sSQLInsertStatement & ")"

        Log("Inserting Layout Sectional Control Feedback State '" & sLine(6) & "' (Screen=" & nScreenID & ", Section=" & nSectionID & ", Column=" & nColumnID & ")", False)
        ' No identity is read back, because no later record in this file refers to feedback
        ' states.
        ExecuteSQLLog(sSQLInsertStatement, gsConnectionString)
    End Sub

    Private Sub InsertPermissive(ByVal nLine As Integer, ByVal sLine() As String)

        ' Checks a permissive record and inserts it into Permissives. The fields are: 1 screen, 2
        ' file-local permissive id, 3 parent id, 4 name, 5 sort order, 6 IsBlank, 7 IsHeader, 8
        ' user help, 9 maintenance help, 10 external help flag and 11 external help location.
        Dim sErrorMessage As String = ""
        Dim bErrorFatal As Boolean = False

        If sLine.Length < 12 Then
            Dim nSize As Integer = sLine.Length
            ReDim Preserve sLine(11)
            For i As Integer = nSize To 11
                sLine(i) = ""
            Next i
        End If

        Dim nScreenID As Integer = -1
        If sLine(1) = "" Then
            sErrorMessage = "No screen"
            bErrorFatal = True
        Else
            ' The screen must already be in oPermissiveScreens. InsertPermissiveScreen fills that
            ' map, so permissive-screen records must come earlier in the import than the
            ' permissives that use them.
            If oPermissiveScreens.ContainsKey(LCase(sLine(1))) Then
                nScreenID = oPermissiveScreens.Item(LCase(sLine(1)))
            Else
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Unknown Screen Name"
                bErrorFatal = True
            End If
        End If

        If sLine(2) = "" Then
            If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
            sErrorMessage = sErrorMessage & "No Permissive Id"
            bErrorFatal = True
        Else
            ' oPermissives maps the id text from the file to the database identity. Here the raw
            ' text is used as the key, with no LCase. A repeated id is fatal, because the map can
            ' hold only one identity per key.
            If oPermissives.ContainsKey(sLine(2)) Then
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Duplicate Permissive Id"
                bErrorFatal = True
            End If
        End If

        ' An empty parent becomes NULL and "0" is written as 0. Any other value must name a
        ' permissive inserted earlier in the file, and it is replaced by that row's database
        ' identity. For example, parent "P1", inserted earlier with identity 57, gives ParentId
        ' 57.
        Dim sParentId As String = "NULL"
        If Not sLine(3) = "" Then
            If sLine(3) = "0" Then
                sParentId = "0"
            Else
                If oPermissives.ContainsKey(sLine(3)) = False Then
                    If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                    sErrorMessage = sErrorMessage & "Non Existant Parent Permissive Id"
                    bErrorFatal = True
                Else
                    sParentId = oPermissives.Item(sLine(3))
                End If
            End If
        End If

        ' Text fields default to an empty SQL string ('') rather than NULL. Single quotes inside
        ' them are doubled.
        Dim sName As String = "''"
        If sLine(4) <> "" Then
            sName = "'" & sLine(4).Replace("'", "''") & "'"
        End If

        Dim sSortOrder As String = "NULL"
        If Not sLine(5) = "" Then
            If IsNumeric(sLine(5)) Then
                sSortOrder = Val(sLine(5)).ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Bad Sort Order"
                bErrorFatal = True
            End If
        End If

        ' Only "true" or "false", in any case, are read as flags. Anything else, including empty,
        ' leaves 0 without any error. Once IsBoolean has passed, a value other than "false" can
        ' only be "true", which gives "1".
        Dim sIsBlank As String = "0"
        If IsBoolean(sLine(6)) Then
            sIsBlank = IIf(LCase(sLine(6)) <> "false", "1", "0")
        End If

        Dim sIsHeader As String = "0"
        If IsBoolean(sLine(7)) Then
            sIsHeader = IIf(LCase(sLine(7)) <> "false", "1", "0")
        End If

        Dim sUserHelp As String = "''"
        If sLine(8) <> "" Then
            sUserHelp = "'" & sLine(8).Replace("'", "''") & "'"
        End If

        Dim sMaintenanceHelp As String = "''"
        If sLine(9) <> "" Then
            sMaintenanceHelp = "'" & sLine(9).Replace("'", "''") & "'"
        End If

        ' The external help flag follows the same rule: an unrecognised value silently gives 0.
        Dim sExternalHelp As String = "0"
        If IsBoolean(sLine(10)) Then
            sExternalHelp = IIf(LCase(sLine(10)) <> "false", "1", "0")
        End If

        Dim sExternalHelpLocation As String = "''"
        If sLine(11) <> "" Then
            sExternalHelpLocation = "'" & sLine(11).Replace("'", "''") & "'"
        End If

        ' Every permissive error except a bad flag is fatal, so a logged permissive record is
        ' normally not inserted.
        If Not sErrorMessage = "" Then
            Log("Error: Bad 'Permissive' record at line # " & nLine & vbCrLf & "  " & sErrorMessage, bErrorFatal)
            If bErrorFatal Then Return
        End If

        Dim sSQLInsertStatement As String = ""
        sSQLInsertStatement = "Insert Permissives (ServerId, ScreenId, IsBlank, IsHeader, ParentId, " &
                                        "Name, UserHelp, MaintenanceHelp, ExternalHelp, ExternalHelpLocation, SortOrder ) " &
                                        "Values ("
        sSQLInsertStatement = sSQLInsertStatement & gnServerId & ","
        sSQLInsertStatement = sSQLInsertStatement & nScreenID & ","
        sSQLInsertStatement = sSQLInsertStatement & sIsBlank & ","
        sSQLInsertStatement = sSQLInsertStatement & sIsHeader & ","
        sSQLInsertStatement = sSQLInsertStatement & sParentId & ","
        sSQLInsertStatement = sSQLInsertStatement & sName & ","
        sSQLInsertStatement = sSQLInsertStatement & sUserHelp & ","
        sSQLInsertStatement = sSQLInsertStatement & sMaintenanceHelp & ","
        sSQLInsertStatement = sSQLInsertStatement & sExternalHelp & ","
        sSQLInsertStatement = sSQLInsertStatement & sExternalHelpLocation & ","
        sSQLInsertStatement = sSQLInsertStatement & sSortOrder
        ' SCOPE_IDENTITY in the same batch returns the identity of the row just inserted. That
        ' value is read back so later child permissives and state records can refer to this row
        ' through its file id.
        sSQLInsertStatement = sSQLInsertStatement & "); Select SCOPE_IDENTITY() As Id;"

        Log("Inserting Permissive '" & sName & "'", False)
        Dim oRet As SqlDataReader = Nothing
        Try
            oRet = ExecuteSQLWithReturnLog(sSQLInsertStatement, gsConnectionString, 30)
            ' If no row comes back, the file id is never recorded. Later records that name it then
            ' fail with "Permissive Id Not Found" or "Non Existant Parent Permissive Id".
            If oRet.Read Then
                oPermissives.Add(sLine(2), oRet.Item(0))
            End If
        Catch ex As Exception
            ' A database failure is logged but is not fatal, so the import moves on to the next
            ' line.
            Log("Error: Failed inserting 'Permissive' record at line # " & nLine & vbCrLf & "  " & ex.Message, False)
        Finally
            ' The reader is closed on every path, including after an exception, so the connection
            ' behind it is released.
            If oRet IsNot Nothing Then
                If oRet.IsClosed = False Then
                    oRet.Close()
                End If
            End If
        End Try
    End Sub

    Private Sub InsertPermissiveScreen(ByVal nLine As Integer, ByVal sLine() As String)

        ' Inserts a permissive screen, taking its name from field 1 and its sort order from field
        ' 2, and records the new identity under the lower-cased name. Only a missing name is
        ' fatal. A non-numeric sort order is logged and the row is inserted with a NULL SortOrder.
        Dim sErrorMessage As String = ""
        Dim bErrorFatal As Boolean = False

        If sLine.Length < 3 Then
            Dim nSize As Integer = sLine.Length
            ReDim Preserve sLine(2)
            For i As Integer = nSize To 2
                sLine(i) = ""
            Next i
        End If

        If sLine(1) = "" Then
            sErrorMessage = "No name"
            bErrorFatal = True
        End If

        Dim sSortOrder As String = "NULL"
        If Not sLine(2) = "" Then
            If IsNumeric(sLine(2)) Then
                sSortOrder = Val(sLine(2)).ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Bad Sort Order"
            End If
        End If

        If Not sErrorMessage = "" Then
            Log("Error: Bad 'Permissive Screen' record at line # " & nLine & vbCrLf & "  " & sErrorMessage, bErrorFatal)
            If bErrorFatal Then Return
        End If

        Dim sSQLInsertStatement As String = ""
        sSQLInsertStatement = "Insert PermissiveScreens (ServerId, Name, SortOrder) Values ("
        sSQLInsertStatement = sSQLInsertStatement & gnServerId & ","
        sSQLInsertStatement = sSQLInsertStatement & "'" & sLine(1).Replace("'", "''") & "',"
        sSQLInsertStatement = sSQLInsertStatement & sSortOrder
        ' The identity of the new screen row comes back from this same statement, so it can be
        ' stored in oPermissiveScreens.
        sSQLInsertStatement = sSQLInsertStatement & "); Select SCOPE_IDENTITY() As Id;"

        Log("Inserting Permissive Screen '" & sLine(1) & "'", False)
        Dim oRet As SqlDataReader = Nothing
        Try
            oRet = ExecuteSQLWithReturnLog(sSQLInsertStatement, gsConnectionString, 30)
            If oRet.Read Then
                ' The key is the lower-cased name, matching the LCase lookups in InsertPermissive
                ' and InsertPermissiveState. Any exception raised here, including one from Add, is
                ' caught and logged by the handler below.
                oPermissiveScreens.Add(LCase(sLine(1)), oRet.Item(0))
            End If
        Catch ex As Exception
            Log("Error: Failed inserting 'Permissive Screen' record at line # " & nLine & vbCrLf & "  " & ex.Message, False)
        Finally
            If oRet IsNot Nothing Then
                If oRet.IsClosed = False Then
                    oRet.Close()
                End If
            End If
        End Try
    End Sub

    Private Sub InsertPermissiveState(ByVal nLine As Integer, ByVal sLine() As String)

        ' Inserts one display state for a permissive that was already imported. The fields are: 1
        ' screen, 2 permissive id, 3 index, 4 caption, 5 foreground colour, 6 background colour
        ' and 7 expression. The screen is only checked; it is not written, because the row is
        ' linked through PermissiveId.
        Dim sErrorMessage As String = ""
        Dim bErrorFatal As Boolean = False

        If sLine.Length < 8 Then
            Dim nSize As Integer = sLine.Length
            ReDim Preserve sLine(7)
            For i As Integer = nSize To 7
                sLine(i) = ""
            Next i
        End If

        Dim nScreenID As Integer = -1
        If sLine(1) = "" Then
            sErrorMessage = "No screen"
            bErrorFatal = True
        Else
            If oPermissiveScreens.ContainsKey(LCase(sLine(1))) Then
                nScreenID = oPermissiveScreens.Item(LCase(sLine(1)))
            Else
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Unknown Screen Name"
                bErrorFatal = True
            End If
        End If

        Dim nPermissiveID As Integer = -1
        If sLine(2) = "" Then
            If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
            sErrorMessage = sErrorMessage & "No Permissive Id"
            bErrorFatal = True
        Else
            ' The permissive must have been inserted earlier in the file, with its identity
            ' captured in oPermissives. Otherwise the state has no parent row to point at.
            If Not oPermissives.ContainsKey(sLine(2)) Then
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Permissive Id Not Found"
                bErrorFatal = True
            End If
        End If

        ' An empty index is stored as NULL, while a non-numeric index is fatal.
        Dim sIndex As String = "NULL"
        If Not sLine(3) = "" Then
            If IsNumeric(sLine(3)) Then
                sIndex = Val(sLine(3)).ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Bad Index"
                bErrorFatal = True
            End If
        End If

        Dim sCaption As String = "''"
        If sLine(4) <> "" Then
            sCaption = "'" & sLine(4).Replace("'", "''") & "'"
        End If

        ' As with feedback states, a colour that fails IsColor is logged but not fatal, and the
        ' default colour is kept.
        Dim sForegroundColor As String = "'ControlText'"
        If Not sLine(5) = "" Then
            If IsColor(sLine(5)) Then
                sForegroundColor = "'" & sLine(5) & "'"
            Else
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Bad Foreground Color"
            End If
        End If

        Dim sBackgroundColor As String = "'Control'"
        If Not sLine(6) = "" Then
            If IsColor(sLine(6)) Then
                sBackgroundColor = "'" & sLine(6) & "'"
            Else
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Bad Background Color"
            End If
        End If

        Dim sExpression As String = "NULL"
        If Not sLine(7) = "" Then
            sExpression = "'" & sLine(7).Replace("'", "''") & "'"
        End If

        If Not sErrorMessage = "" Then
            Log("Error: Bad 'Permissive State' record at line # " & nLine & vbCrLf & "  " & sErrorMessage, bErrorFatal)
            If bErrorFatal Then Return
        End If

        Dim sSQLInsertStatement As String = ""
        sSQLInsertStatement = "Insert PermissiveStates (PermissiveId, [Index], Caption, ForegroundColor, " & _
                                        "BackgroundColor, Expression) Values ("
        ' The file id is turned into the database identity that InsertPermissive stored from
        ' SCOPE_IDENTITY.
        sSQLInsertStatement = sSQLInsertStatement & oPermissives(sLine(2)) & ","
        sSQLInsertStatement = sSQLInsertStatement & sIndex & ","
        sSQLInsertStatement = sSQLInsertStatement & sCaption & ","
        sSQLInsertStatement = sSQLInsertStatement & sForegroundColor & ","
        sSQLInsertStatement = sSQLInsertStatement & sBackgroundColor & ","
        sSQLInsertStatement = sSQLInsertStatement & sExpression
        sSQLInsertStatement = sSQLInsertStatement & ")"

        Log("Inserting Permissive State '" & sLine(2) & "' (Index=" & sIndex & ")", False)
        ExecuteSQLLog(sSQLInsertStatement, gsConnectionString)
    End Sub

    Private Sub InsertUserRight(ByVal nLine As Integer, ByVal sLine() As String)

        ' Inserts a named user right, with the name in field 1 and the bit number in field 2.
        Dim sErrorMessage As String = ""
        Dim bErrorFatal As Boolean = False

        If sLine.Length < 3 Then
            Dim nSize As Integer = sLine.Length
            ReDim Preserve sLine(2)
            For i As Integer = nSize To 2
                sLine(i) = ""
            Next i
        End If

        If sLine(1) = "" Then
            sErrorMessage = "No name"
            bErrorFatal = True
        End If

        Dim nBit As Integer = 0
        If Not IsNumeric(sLine(2)) Then
            If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
            sErrorMessage = sErrorMessage & "Bit Number is not a valid number."
            bErrorFatal = True
        Else
            ' Bits 0 to 31 cover the positions of a 32-bit Integer. Val returns a Double, and
            ' assigning it to an Integer rounds it, so "3.6" becomes bit 4. The range check is
            ' made after that rounding.
            nBit = Val(sLine(2))
            If nBit < 0 Or nBit > 31 Then
                If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
                sErrorMessage = sErrorMessage & "Bit Number is not a valid number."
                bErrorFatal = True
            End If
        End If
        If Not sErrorMessage = "" Then
            Log("Error: Bad 'User Right' record at line # " & nLine & vbCrLf & "  " & sErrorMessage, bErrorFatal)
            If bErrorFatal Then Return
        End If

        Dim sSQLInsertStatement As String = ""
        sSQLInsertStatement = "Insert UserRights (ServerId, Name, Bit) Values ("
        sSQLInsertStatement = sSQLInsertStatement & gnServerId & ","
        sSQLInsertStatement = sSQLInsertStatement & "'" & sLine(1).Replace("'", "''") & "',"
        sSQLInsertStatement = sSQLInsertStatement & nBit
        sSQLInsertStatement = sSQLInsertStatement & ")"

        Log("Inserting User Right '" & sLine(1) & "'", False)
        ExecuteSQLLog(sSQLInsertStatement, gsConnectionString)

    End Sub

    Private Sub InsertUser(ByVal nLine As Integer, ByVal sLine() As String)

        ' Inserts a user. The fields are: 1 user name, 2 rights bitmask, 3 an existing password
        ' hash and 4 a plain password. Exactly one of fields 3 and 4 must be filled in, and having
        ' neither or both is fatal.
        Dim sErrorMessage As String = ""
        Dim bErrorFatal As Boolean = False

        If sLine.Length < 5 Then
            Dim nSize As Integer = sLine.Length
            ReDim Preserve sLine(4)
            For i As Integer = nSize To 4
                sLine(i) = ""
            Next i
        End If

        If sLine(1) = "" Then
            sErrorMessage = "No name"
            bErrorFatal = True
        End If

        Dim nRightsBitMask As Integer = 0
        If Not IsNumeric(sLine(2)) Then
            If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
            sErrorMessage = sErrorMessage & "Rights BitMask is not a valid number."
            bErrorFatal = True
        Else
            ' The bitmask is written as a plain integer. Each set bit presumably matches a
            ' UserRights row with that bit number.
            nRightsBitMask = Val(sLine(2))
        End If

        If sLine(3) = "" And sLine(4) = "" Then
            If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
            sErrorMessage = sErrorMessage & "Either Hash or Password must be supplied"
            bErrorFatal = True
        ElseIf sLine(3) <> "" And sLine(4) <> "" Then
            If sErrorMessage <> "" Then sErrorMessage = sErrorMessage & ","
            sErrorMessage = sErrorMessage & "Either Hash or Password (but not both) must be supplied"
            bErrorFatal = True
        End If

        If Not sErrorMessage = "" Then
            Log("Error: Bad 'User' record at line # " & nLine & vbCrLf & "  " & sErrorMessage, bErrorFatal)
            If bErrorFatal Then Return
        End If

        Dim sSQLInsertStatement As String = ""
        Dim sPassWordHash As String = sLine(3)
        ' When only a password is given, it is hashed here with the Encryption class's MD5Hash, so
        ' only the hash is stored. A hash supplied in field 3 is stored exactly as given.
        If sPassWordHash = "" Then
            Dim oEnc As New FendaToCommon.Security.Encryption
            sPassWordHash = oEnc.MD5Hash(sLine(4))
        End If
        sSQLInsertStatement = "Insert Users (ServerId, UserName, PasswordHash, RightsBitmask) Values ("
        sSQLInsertStatement = sSQLInsertStatement & gnServerId & ","
        sSQLInsertStatement = sSQLInsertStatement & "'" & sLine(1).Replace("'", "''") & "',"
        ' The hash is quoted like the other text values, with its single quotes doubled.
        sSQLInsertStatement = sSQLInsertStatement & "'" & sPassWordHash.Replace("'", "''") & "',"
        sSQLInsertStatement = sSQLInsertStatement & nRightsBitMask
        sSQLInsertStatement = sSQLInsertStatement & ")"

        Log("Inserting User '" & sLine(1) & "'", False)
        ExecuteSQLLog(sSQLInsertStatement, gsConnectionString)
    End Sub

    ''' <summary>
    ''' Recognises the message type names listed below, without regard to case. Any other value,
    ''' including empty, returns False.
    ''' </summary>
    Private Function IsMessageType(ByVal sInput As String) As Boolean
        Select Case LCase(sInput)
            Case "memory"
                Return True
            Case "ethernetip"
                Return True
            Case "plc5"
                Return True
            Case "generic"
                Return True
            Case "egd"
                Return True
            Case "abbvip"
                Return True
            Case "abbudp"
                Return True
            Case "s7udp"
                Return True
            Case "gefeflectivememory"
                Return True
            Case "rawudp"
                Return True
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Accepts only "true" or "false", without regard to case. Values such as "1", "yes" or an
    ''' empty string return False, and callers use that to fall back to their defaults.
    ''' </summary>
    Private Function IsBoolean(ByVal sInput As String) As Boolean
        Select Case LCase(sInput)
            Case "true"
                Return True
            Case "false"
                Return True
        End Select

        Return False
    End Function

    Private Sub LoadInterfaces()

        Dim OurUri As Uri
        ' CodeBase is a file URI. Uri.LocalPath turns it into a normal path, so Interfaces.xml is
        ' read from the folder that holds the running assembly.
        OurUri = New Uri(Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase)
        '' Get our path with our group of xml configuration files
        Dim PathToHere As String = Path.GetDirectoryName(OurUri.LocalPath)
        sInterfaceXML = PathToHere & "\Interfaces.xml"
        Dim oInterfaceNode As System.Xml.XmlNode
        'Local XmlDocument values
        Try
            Dim xlDoc As New Xml.XmlDocument
            xlDoc.Load(sInterfaceXML)

            ' Only the first Interfaces element is used. Each of its child elements becomes an
            ' InterfaceClass keyed by its Type attribute read as an integer. The element's own
            ' name becomes the interface name, and its child nodes are kept as the item list.
            Dim xlNodelist As Xml.XmlNodeList = xlDoc.GetElementsByTagName("Interfaces")
            For Each oInterfaceNode In xlNodelist(0).ChildNodes
                Dim [Interface] As New InterfaceClass
                [Interface].nId = CInt(oInterfaceNode.Attributes("Type").Value)
                ' The object is added before its name and item list are set. Those later
                ' assignments still show through the map, because it holds a reference to the same
                ' object.
                oInterfaces.Add([Interface].nId, [Interface])
                [Interface].sName = oInterfaceNode.Name.ToString
                [Interface].oXMLItemList = oInterfaceNode.ChildNodes
            Next oInterfaceNode
        Catch ex As Exception
            ' Any exception is caught and logged as fatal. Examples are a missing file, no
            ' Interfaces element, or a missing or non-integer Type attribute. Interfaces added
            ' before the failure stay in oInterfaces.
            Log("Error: Failed loading interfaces from '" & sInterfaceXML & "'" & vbCrLf & "  " & ex.Message, True)
        End Try
    End Sub

End Class
