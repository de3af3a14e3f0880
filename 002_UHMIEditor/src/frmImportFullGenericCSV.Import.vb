
''' <summary>
''' Reads the file frmExportFullGenericCSV writes and hands each record, by the record type in its
''' first column, to its Insert routine when that kind of object is ticked.
''' </summary>
Partial Public Class frmImportFullGenericCSV
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The user defined drive diagnostics rows there before the import. Those of a screen the
    ''' user chose to overwrite stay unresolved and are deleted once the file is read.
    ''' </summary>
    Private oUnresolvedScreens As New Dictionary(Of Integer, UnresolvedInfo)
    ''' <summary>
    ''' Word rows that existed before the import, keyed by Id. After the file is read, the entries
    ''' still unresolved are deleted.
    ''' </summary>
    Private oUnresolvedWords As New Dictionary(Of Integer, UnresolvedInfo)
    ''' <summary>
    ''' Word layout rows listed the same way, with ClientLabel kept as the name.
    ''' </summary>
    Private oUnresolvedWordLayouts As New Dictionary(Of Integer, UnresolvedInfo)
    ''' <summary>
    ''' Ids of existing screens that the user chose to overwrite. ResolveKeptScreens uses them to
    ''' decide which listed rows to delete.
    ''' </summary>
    Private oOverwrittenScreens As New List(Of Integer)

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        If txtFileName.Text = "" OrElse Not IO.File.Exists(txtFileName.Text) Then
            MsgBox("Import file '" & txtFileName.Text & "' does not exist.")
            Exit Sub
        End If
        ' The backup runs before anything is read, so it holds the database as it was before this
        ' import.
        If chkBackup.Checked Then BackupRoutine("")

        Log("Import file '" & txtFileName.Text & "' started at " & Format(Now, "HH:mm:ss"), False)
        ' Reset so that an earlier cancel does not stop this run. btnCancel_Click sets the flag,
        ' and the read loop checks it before each record.
        bCancel = False
        btnGo.Enabled = False
        btnCancel.Enabled = True
        ' The Finally block turns Go back on and Cancel off even if ImportFile throws.
        Try
            ImportFile(txtFileName.Text)
        Finally
            btnGo.Enabled = True
            btnCancel.Enabled = False
        End Try
        Log("Import complete at " & Format(Now, "HH:mm:ss") & ", " & oErrorOffsets.Count & " errors", False)
    End Sub

    Private Sub ImportFile(ByVal sFileName As String)
        ' Names and ids found by an earlier import on this screen are looked up afresh.
        For Each oList As IDictionary In New IDictionary() {oMessages, oTrends, oEventCategories, oScreens, oSections, oColumns, oSectionsById, oColumnsById,
                                                             oPermissiveScreens, oPermissives, oUserDefinedDriveDiagnosticsInsert, oMinMaxOverviewInsert, oFeedbackValuesOverviewInsert}
            oList.Clear()
        Next
        oTags.Clear()
        oDuplicateTags.Clear()
        oOverwrittenScreens.Clear()
        ' Resets to 1 so a file with no "Editor Version" record is read in the older layout. A
        ' version of 4 or more switches the layout rows to lookups by numeric id.
        nImportFileVersion = 1
        ' The pre-import lists are built only when this box is checked, and the delete step at the
        ' end depends on the same box.
        If chkUserDefinedDriveDiagnostics.Checked Then
            BuildList(oUnresolvedScreens, "UserDefinedDriveDiagnosticsScreens", "Name", "Id")
            BuildList(oUnresolvedWords, "UserDefinedDriveDiagnosticsScreenWords", "Name", "Id")
            BuildList(oUnresolvedWordLayouts, "UserDefinedDriveDiagnosticsWordLayout", "ClientLabel", "Id")
            DumpList(oUnresolvedScreens, "UserDefinedDriveDiagnosticsScreens")
            DumpList(oUnresolvedWords, "UserDefinedDriveDiagnosticsScreenWords")
            DumpList(oUnresolvedWordLayouts, "UserDefinedDriveDiagnosticsWordLayout")
        End If

        Dim sPermissiveScreen As String = ""
        ' Quoted fields may contain commas without being split.
        Using oReader As New FileIO.TextFieldParser(sFileName)
            oReader.TextFieldType = FileIO.FieldType.Delimited
            oReader.Delimiters = New String() {","}
            oReader.HasFieldsEnclosedInQuotes = True
            Do While Not oReader.EndOfData AndAlso Not bCancel
                ' Read before ReadFields, so a quoted record that spans lines reports the line it
                ' starts on.
                Dim nLine As Integer = oReader.LineNumber
                Dim sLine() As String
                Try
                    sLine = oReader.ReadFields()
                Catch ex As FileIO.MalformedLineException
                    Log("Error: Malformed record at line # " & ex.LineNumber & vbCrLf & "  " & oReader.ErrorLine, True)
                    Continue Do
                End Try
                If sLine Is Nothing OrElse sLine.Length = 0 Then Continue Do
                If nLine Mod 50 = 0 Then Application.DoEvents()

                Select Case sLine(0)
                    Case "Editor Version"
                        ' The version is read while streaming, so it only affects records after
                        ' this one. A non-numeric value leaves the version unchanged.
                        If sLine.Length > 1 AndAlso IsNumeric(sLine(1)) Then nImportFileVersion = CInt(sLine(1))
                    Case "Trend"
                        If chkTrends.Checked Then InsertTrend(nLine, sLine)
                    Case "Event Category"
                        If chkEventCategories.Checked Then InsertEventCategory(nLine, sLine)
                    Case "Message"
                        If chkMessages.Checked Then InsertMessage(nLine, sLine)
                    Case "Group"
                        ' Only the second field, the group name, is passed on.
                        If chkGroups.Checked AndAlso sLine.Length > 1 Then InsertFullGroup(sLine(1))
                    Case "Tag"
                        ' The export writes line breaks inside a tag as "$N".
                        If chkTags.Checked Then
                            ' Every field is converted, including the record type, but the type
                            ' has already been matched by this point.
                            For nIndex As Integer = 0 To sLine.Length - 1
                                sLine(nIndex) = sLine(nIndex).Replace("$N", vbCrLf)
                            Next
                            InsertTag(nLine, sLine)
                        End If
                    Case "User Right"
                        If chkUsers.Checked Then InsertUserRight(nLine, sLine)
                    Case "User"
                        If chkUsers.Checked Then InsertUser(nLine, sLine)
                    Case "Layout Screen"
                        If chkDriveOverview.Checked Then InsertLayoutScreen(nLine, sLine)
                    Case "Layout Section"
                        If chkDriveOverview.Checked Then InsertLayoutSection(nLine, sLine)
                    Case "Layout Column"
                        If chkDriveOverview.Checked Then InsertLayoutColumn(nLine, sLine)
                    Case "Layout Caption Control State"
                        If chkDriveOverview.Checked Then InsertLayoutCaptionControlState(nLine, sLine)
                    Case "Layout Value"
                        If chkDriveOverview.Checked Then InsertLayoutValue(nLine, sLine)
                    Case "Layout Caption Status"
                        If chkDriveOverview.Checked Then InsertLayoutCaptionStatus(nLine, sLine)
                    Case "Layout Setpoint"
                        If chkDriveOverview.Checked Then InsertLayoutSetpoint(nLine, sLine)
                    Case "Layout Sectional Control"
                        If chkDriveOverview.Checked Then InsertLayoutSectionControl(nLine, sLine)
                    Case "Layout Sectional Control Feedback State"
                        If chkDriveOverview.Checked Then InsertLayoutSectionalControlFeedbackState(nLine, sLine)
                    Case "Permissive Screen"
                        If chkPermissives.Checked Then InsertPermissiveScreen(nLine, sLine)
                    Case "Permissive"
                        ' Permissive numbers restart with each screen's permissives.
                        If chkPermissives.Checked Then
                            ' Names are compared in lower case, and sPermissiveScreen starts
                            ' empty, so the first named permissive always clears the map. Only
                            ' consecutive records share numbering: screens A, then B, then A again
                            ' clear the map twice.
                            If sLine.Length > 1 AndAlso LCase(sLine(1)) <> sPermissiveScreen Then
                                sPermissiveScreen = LCase(sLine(1))
                                oPermissives.Clear()
                            End If
                            InsertPermissive(nLine, sLine)
                        End If
                    Case "Permissive State"
                        If chkPermissives.Checked Then InsertPermissiveState(nLine, sLine)
                    Case "Min/Max Overview Screen"
                        ' The screen name goes in as its own argument and is empty when the record
                        ' has only one field.
                        If chkMinMaxOverview.Checked Then InsertMinMaxOverviewScreen(nLine, If(sLine.Length > 1, sLine(1), ""), sLine)
                    Case "Min/Max Overview Screen Item"
                        If chkMinMaxOverview.Checked Then InsertMinMaxOverviewItem(nLine, sLine)
                    Case "Feedback Values Overview Screen"
                        If chkFeedbackOverviews.Checked Then InsertFeedbackValuesOverviewScreen(nLine, If(sLine.Length > 1, sLine(1), ""), sLine)
                    Case "Feedback Values Overview Screen Item"
                        If chkFeedbackOverviews.Checked Then InsertFeedbackValuesOverviewItem(nLine, sLine)
                    Case "User Defined Drive Diagnostics Screen"
                        If chkUserDefinedDriveDiagnostics.Checked Then ImportUserDefinedDriveDiagnosticsScreen(nLine, sLine)
                    Case "User Defined Drive Diagnostics Screen Word"
                        If chkUserDefinedDriveDiagnostics.Checked Then InsertUserDefinedDriveDiagnosticsScreenWord(nLine, sLine)
                    Case "User Defined Drive Diagnostics Screen Word Layout"
                        If chkUserDefinedDriveDiagnostics.Checked Then InsertUserDefinedDriveDiagnosticsScreenWordLayout(nLine, sLine)
                    Case Else
                        ' The "Info ..." lines name the columns of the records that follow them.
                        If Not sLine(0).StartsWith("Info ") Then
                            Log("Error: Unknown record type '" & sLine(0) & "' at line # " & nLine, True)
                        End If
                End Select
            Loop
        End Using

        ' On cancel nothing is deleted, so rows that existed before the import remain, including
        ' those of screens chosen for overwrite.
        If bCancel Then
            Log("Import cancelled.", True)
        ElseIf chkUserDefinedDriveDiagnostics.Checked Then
            ' Layouts point to words and words point to screens (see the join in
            ' ResolveKeptScreens). Rows are therefore deleted child first, layouts, then words,
            ' then screens.
            ResolveKeptScreens()
            DeleteList(oUnresolvedWordLayouts, "UserDefinedDriveDiagnosticsWordLayout")
            DeleteList(oUnresolvedWords, "UserDefinedDriveDiagnosticsScreenWords")
            DeleteList(oUnresolvedScreens, "UserDefinedDriveDiagnosticsScreens")
        End If
    End Sub

    ''' <summary>
    ''' A screen whose name is already in the database is inserted only as the user answers:
    ''' ignored, inserted under a new name, or overwritten.
    ''' </summary>
    Private Sub ImportUserDefinedDriveDiagnosticsScreen(ByVal nLine As Integer, ByVal sLine() As String)
        ' A missing name field gives an empty name, which skips the existence check and goes
        ' straight to the insert.
        Dim sScreenName As String = If(sLine.Length > 1, sLine(1), "")
        If sScreenName <> "" AndAlso UserDefinedDriveDiagnosticsScreenExists(sScreenName) Then
            Dim frm As New frmUserDefinedDriveDiagnosticsScreenAlreadyExists
            frm.lblText.Text = "User defined drive diagnostics screen '" & sScreenName & "' already exists."
            frm.ShowDialog()
            ' 0 skips the screen, 1 inserts it under the typed name (which is not checked again),
            ' and 2 inserts it and marks the old ones. Any other response inserts under the
            ' original name.
            Select Case frm.nResponse
                Case 0
                    Log("Ignoring User Defined Drive Diagnostics Screen '" & sScreenName & "'", False)
                    Return
                Case 1
                    sScreenName = frm.txtNewName.Text
                Case 2
                    ' Every listed screen whose name matches ignoring case is marked, so
                    ' duplicates are all removed. The old rows are only deleted after the whole
                    ' file is read.
                    For Each oInfo As UnresolvedInfo In oUnresolvedScreens.Values
                        If LCase(oInfo.sName) = LCase(sScreenName) Then oOverwrittenScreens.Add(oInfo.nId)
                    Next
            End Select
        End If
        InsertUserDefinedDriveDiagnosticsScreen(nLine, sScreenName, sLine)
    End Sub

    ''' <summary>
    ''' Every listed row is kept except the overwritten screens, their words and their words'
    ''' layouts.
    ''' </summary>
    Private Sub ResolveKeptScreens()
        ' Screens are kept unless they were marked for overwrite.
        For Each oInfo As UnresolvedInfo In oUnresolvedScreens.Values
            oInfo.bResolved = Not oOverwrittenScreens.Contains(oInfo.nId)
        Next
        ' Every word and layout starts out kept. The loop below then unmarks those belonging to
        ' overwritten screens.
        For Each oInfo As UnresolvedInfo In oUnresolvedWords.Values
            oInfo.bResolved = True
        Next
        For Each oInfo As UnresolvedInfo In oUnresolvedWordLayouts.Values
            oInfo.bResolved = True
        Next
        For Each nScreenId As Integer In oOverwrittenScreens
            ' The left join still returns words that have no layout, with a null layout id.
            ' nScreenId is passed as the @p0 value.
            For Each oRow As DataRow In GetTable("Select W.Id, L.Id From UserDefinedDriveDiagnosticsScreenWords W Left Join UserDefinedDriveDiagnosticsWordLayout L On L.UserDefinedDriveDiagnosticsScreenWordID = W.Id Where W.UserDefinedDriveDiagnosticsScreenID = @p0", gsConnectionString, nScreenId).Rows
                ' The ContainsKey guard skips words that were not in the list built before the
                ' file was read, such as words inserted by this import.
                If oUnresolvedWords.ContainsKey(CInt(oRow(0))) Then oUnresolvedWords(CInt(oRow(0))).bResolved = False
                ' The IsDBNull test covers words with no layout, which the left join returns with
                ' a null second column.
                If Not IsDBNull(oRow(1)) AndAlso oUnresolvedWordLayouts.ContainsKey(CInt(oRow(1))) Then oUnresolvedWordLayouts(CInt(oRow(1))).bResolved = False
            Next
        Next
    End Sub
End Class
