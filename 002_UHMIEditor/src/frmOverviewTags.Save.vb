Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports FendaToCommon
Imports FendaToCustomControls
Imports DotNetMagic.Controls
Imports DotNetMagic.Charts
Imports FendaToUHMIControls

Partial Public Class frmOverviewTags
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Doubles every single quote so the text stays inside one '...' literal. For example, it's
    ''' becomes it''s and is sent as 'it''s'. Nothing becomes an empty string, so an unset box is
    ''' stored as '' rather than NULL. This only fits values placed between single quotes; the
    ''' numeric ids are concatenated without quotes and do not pass through here.
    ''' </summary>
    Private Shared Function SqlEscape(ByVal sValue As String) As String
        ' Returning here keeps Replace from being called on Nothing, which would throw a
        ' NullReferenceException. That exception would end the save before any statement is built.
        ' Callers can therefore pass an unset value and still get a quoted empty literal.
        If sValue Is Nothing Then Return ""
        ' Replace doubles every quote, not only the first one. For example, bit 'A' on becomes bit
        ' ''A'' on, which is two characters longer, and the server reads it back as the original
        ' text. All other characters, including double quotes and brackets, pass through
        ' unchanged.
        Return sValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Saves the column picked by cboColumnType into OverviewSectionVColumn and/or
    ''' OverviewDriveInfo, keyed by nSectionId and nColumnId. bInsertFeedback and bInsertDriveInfo
    ''' choose Insert or Update for each table and must match whether that row already exists. An
    ''' Update with no matching row changes nothing and raises no error, so a wrong flag loses the
    ''' save without any message. Each statement runs on its own with no transaction, so if a later
    ''' one fails the earlier ones stay saved.
    ''' </summary>
    Private Sub UpdateColumnVSection()
        ' Holds one statement at a time. Cases that run two statements reset it to "" before
        ' building the second.
        Dim sTempSQLStatement As String

        ' -1 means no section or column is selected. Nothing is written in that case, not even the
        ' pending Statuses rows.
        If nColumnId = -1 Or nSectionId = -1 Then Exit Sub

        ' Every later piece is added with &=, so the statement grows from this empty text. A
        ' column type that matches no case below leaves it empty. Only the matched cases call
        ' ExecuteSQL, so in that situation nothing is sent.
        sTempSQLStatement = ""
        ' The text must match a combo item exactly. Any other column type matches no case and
        ' saves nothing.
        Select Case cboColumnType.Text

            ' Only the status rows are saved; no drive-info row is written for this type. Update
            ' sends the pending rows of the "Statuses" table. AcceptChanges then marks every row
            ' in every table of dsStatuses as unchanged, so the next save does not resend them.
            ' There is no Try here, so a failing Update throws out of this method before anything
            ' else runs.
            Case "Caption Feedback"
                ' The adapter sends rows whose RowState is Added, Modified or Deleted, using its
                ' own configured commands. The name must match a table or table mapping for
                ' dsStatuses. If neither exists, Update throws InvalidOperationException and the
                ' method stops here.
                oSqlDataAdapterStatuses.Update(dsStatuses, "Statuses")
                ' After this call every remaining row reports Unchanged, and rows that were marked
                ' Deleted are removed from their tables. RejectChanges can no longer bring back
                ' the values they held before the save.
                dsStatuses.AcceptChanges()

            ' Saves statuses the same way as Caption Feedback, then writes the drive-info row for
            ' the model chosen in cboStatusType.
            Case "Caption PB Feedback"
                ' This is the same call with the same table name as in the Caption Feedback case.
                ' It runs before any drive-info text is built, so a throw here leaves
                ' OverviewDriveInfo untouched.
                oSqlDataAdapterStatuses.Update(dsStatuses, "Statuses")
                ' This runs only when Update returned without throwing. If the drive-info
                ' statement below later fails, these status rows stay saved and marked Unchanged,
                ' so the next save does not send them again.
                dsStatuses.AcceptChanges()

                'Deal with the special process of inserting the Drive Info
                If bInsertDriveInfo = True Then
                    ' Each built-in model stores a fixed FaultType code and takes Register1..N
                    ' from txtRegister1..N. The Update branch below repeats every model with the
                    ' same code and the same N, so a model added or resized here must be changed
                    ' there as well. This method already uses every code from 0 to 34 (0 none, 1
                    ' unknown, 10 Setpoint, 11 Sectional Control, 32 user-defined, the rest
                    ' built-in models), so a new model needs 35 or higher to stay distinct.
                    ' Built-in names are tested first, so a user-defined entry with the same name
                    ' never reaches Case Else.
                    Select Case cboStatusType.Text
                        ' SetStatusRegistersdotNetCustom shows three register boxes, which are
                        ' exactly the three read here, so the boxes the user fills and the columns
                        ' stored line up.
                        Case ".Net Custom"
                            ' The Insert lists only the registers this model uses; other register
                            ' columns get whatever the table gives unlisted columns. Here that is
                            ' FaultType 5 with Register1..3.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3) Values ("
                            ' The ids are added as bare numbers, without quotes. For example,
                            ' nSectionId 4 and nColumnId 7 with boxes holding a, b and c build
                            ' Values (4,7,5,'a','b','c').
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' The code literal carries its own trailing comma because register
                            ' values follow it. Only the None choice, which stores no registers,
                            ' writes its code without a comma.
                            sTempSQLStatement &= "5,"
                            ' Each register value becomes a quoted literal after SqlEscape, so an
                            ' empty box stores '' in its column rather than leaving the column
                            ' out.
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            ' The last value has no comma because the closing parenthesis comes
                            ' next. A comma left here would produce 'c',) and the statement would
                            ' no longer be valid SQL.
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "'"
                            ' This closes the Values list. The finished text is not run here; the
                            ' single ExecuteSQL call after both Select blocks runs it.
                            sTempSQLStatement &= ")"

                        ' SetStatusRegistersDCS800 shows seven boxes, matching the seven values
                        ' read in this case.
                        Case "DCS800"
                            ' FaultType 3 with seven registers; the DCS800 Update case writes the
                            ' same seven.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 3 is written again by the DCS800 Update case, so a column keeps
                            ' the same FaultType whether it is inserted or updated.
                            sTempSQLStatement &= "3,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            ' txtRegister7 closes the list. Boxes 8 to 30 are not read for this
                            ' model even if they still hold text from an earlier choice.
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' SetStatusRegistersACS800Standard shows eight boxes, one for each value
                        ' read here.
                        Case "ACS800 - Standard"
                            ' FaultType 2 with eight registers, read from txtRegister1..8.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7, Register8) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 2 belongs to this model only; the ACS800 - Standard Update case
                            ' writes the same number.
                            sTempSQLStatement &= "2,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "',"
                            ' Register8 is the last value, so the list closes without a comma. The
                            ' statement has eleven columns and eleven values.
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister8.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' SetStatusRegistersACS800Systems shows six boxes, matching the six values
                        ' read here.
                        Case "ACS800 - Systems"
                            ' FaultType 4 with six registers. The ACS800 variants differ only in
                            ' code and register count: Standard 2/8, Systems 4/6, Systems With
                            ' Control And Status Words 12/10, Supply 28/3.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 4, repeated by the matching Update case below.
                            sTempSQLStatement &= "4,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' SetStatusRegistersACS800SystemsWithControlAndStatusWords shows ten
                        ' boxes, matching the ten values read here.
                        Case "ACS800 - Systems With Control And Status Words"
                            ' FaultType 12 with ten registers, so txtRegister9 and txtRegister10
                            ' must exist for this model.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7, Register8, Register9, Register10) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 12 sits between Sectional Control's 11 and SA 3000's 13 in the
                            ' list of codes this method uses.
                            sTempSQLStatement &= "12,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister8.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister9.Text) & "',"
                            ' txtRegister10 is last. The statement names thirteen columns and
                            ' supplies thirteen values: the two ids, the code and ten registers.
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister10.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' SetStatusRegistersACS800Supply shows three boxes to match.
                        Case "ACS800 - Supply"
                            ' FaultType 28 with only three registers, the same count as .Net
                            ' Custom but a different code.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 28 is used only by this model; the ACS800 - Supply Update case
                            ' writes it as well.
                            sTempSQLStatement &= "28,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' This model stores FaultType 6. SetStatusRegistersGPP4CardSet shows
                        ' nineteen boxes, and the statement lists twenty-two columns for
                        ' twenty-two values.
                        Case "GPP 4 Card Set"
                            ' Nineteen registers, the most of any built-in model, so the form
                            ' needs txtRegister1 through txtRegister19.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7, Register8, Register9, Register10, Register11, Register12, Register13, Register14, Register15, Register16, Register17, Register18, Register19) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 6, which the GPP 4 Card Set Update case also writes.
                            sTempSQLStatement &= "6,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister8.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister9.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister10.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister11.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister12.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister13.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister14.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister15.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister16.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister17.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister18.Text) & "',"
                            ' txtRegister19 is last. In this method, boxes 20 to 30 are read only
                            ' by the user-defined branches, never by a built-in model.
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister19.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' This model stores FaultType 7. SetStatusRegistersGV3000 hides box 8 and
                        ' shows boxes 1 to 7, 9 and 10, matching the nine values read here.
                        Case "GV 3000"
                            ' Register8 is left out of the column list, and txtRegister8 is never
                            ' read for this model. txtRegister9 and txtRegister10 go to Register9
                            ' and Register10. Column count and value count are both 12, so the
                            ' columns and values stay aligned.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7, Register9, Register10) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 7, which the GV 3000 Update case also writes.
                            sTempSQLStatement &= "7,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "',"
                            ' txtRegister9 follows txtRegister7's value directly. The column list
                            ' skips Register8 at the same place, so this value lands in Register9.
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister9.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister10.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' SetStatusRegistersFP3000 shows eight boxes, matching the eight values
                        ' read here.
                        Case "FP 3000"
                            ' FaultType 26 with eight registers, the same layout as SIGMA Custom
                            ' (27) apart from the code.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7, Register8) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 26, repeated by the FP 3000 Update case.
                            sTempSQLStatement &= "26,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister8.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' SetStatusRegistersSA3000 shows seven boxes, matching the seven values
                        ' read here.
                        Case "SA 3000"
                            ' The SA 3000 family uses codes 13, 19, 14 and 20 for plain, Parallel
                            ' 1, 2 and 3, with 7, 6, 7 and 8 registers. These codes are not in
                            ' name order, so keep each code exactly as written.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 13 belongs to plain SA 3000, not to any of its parallel
                            ' entries.
                            sTempSQLStatement &= "13,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 19 with six registers. SetStatusRegistersSA3000Parallel1 shows six
                        ' boxes to match.
                        Case "SA 3000 Parallel 1"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 19, which the SA 3000 Parallel 1 Update case also writes.
                            sTempSQLStatement &= "19,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 14 with seven registers. SetStatusRegistersSA3000Parallel2 shows
                        ' seven boxes to match.
                        Case "SA 3000 Parallel 2"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "14,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 20 with eight registers. SetStatusRegistersSA3000Parallel3 shows
                        ' eight boxes to match.
                        Case "SA 3000 Parallel 3"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7, Register8) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "20,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister8.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' SetStatusRegistersSB3000Parallel1 shows six boxes, one for each value
                        ' read here.
                        Case "SB 3000 Parallel 1"
                            ' The SB 3000 Parallel 1, 2 and 3 entries use codes 21, 22 and 23 with
                            ' 6, 7 and 8 registers, the same counts as the SA 3000 parallel
                            ' entries.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 21, repeated by the SB 3000 Parallel 1 Update case.
                            sTempSQLStatement &= "21,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 22 with seven registers, matching the seven boxes
                        ' SetStatusRegistersSB3000Parallel2 shows.
                        Case "SB 3000 Parallel 2"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "22,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 23 with eight registers, matching the eight boxes
                        ' SetStatusRegistersSB3000Parallel3 shows.
                        Case "SB 3000 Parallel 3"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7, Register8) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "23,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister8.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 27 with eight registers. SetStatusRegistersSIGMACustom shows eight
                        ' boxes to match.
                        Case "SIGMA Custom"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7, Register8) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "27,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister8.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' SetStatusRegistersSD3000 shows six boxes, matching the six values read
                        ' here.
                        Case "SD3000 Non-Regenerative"
                            ' The SD3000 entries all use six registers. Non-Regenerative is 8,
                            ' Regenerative 9, Plus Non-Regenerative 24 and Plus Regenerative 25.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 8 sits between GV 3000's 7 and SD3000 Regenerative's 9.
                            sTempSQLStatement &= "8,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 9 with six registers. The boxes come from
                        ' SetStatusRegistersSD3000R.
                        Case "SD3000 Regenerative"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "9,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 24 with six registers. The boxes come from
                        ' SetStatusRegistersSD3000Plus.
                        Case "SD3000 Plus Non-Regenerative"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "24,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 25 with six registers. The boxes come from
                        ' SetStatusRegistersSD3000RPlus.
                        Case "SD3000 Plus Regenerative"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "25,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' SetStatusRegistersPowerFlex700S shows six boxes, matching the six values
                        ' read here.
                        Case "PowerFlex 700S"
                            ' The PowerFlex 700 entries with six registers use codes 15, 16, 17
                            ' and 31. Digital DC uses 33 with thirteen registers, and 755 uses 18
                            ' with five.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "15,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 16 with six registers, shown by SetStatusRegistersPowerFlex700SII.
                        Case "PowerFlex 700SII"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "16,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 17 with six registers, shown by SetStatusRegistersPowerFlex700VC.
                        Case "PowerFlex 700VC"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "17,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' SetStatusRegistersPowerFlexDigitalDC shows thirteen boxes, matching the
                        ' thirteen values read here.
                        Case "PowerFlex Digital DC"
                            ' Thirteen registers, so txtRegister11 to txtRegister13 must exist for
                            ' this model.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7, Register8, Register9, Register10, Register11, Register12, Register13) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 33 sits between the user-defined code 32 and Set Bit PB's 34.
                            sTempSQLStatement &= "33,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister8.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister9.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister10.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister11.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister12.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister13.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 18 with five registers, the fewest of the PowerFlex entries.
                        ' SetStatusRegistersPowerFlex755 shows five boxes to match.
                        Case "PowerFlex 755"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "18,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 31 with six registers, shown by SetStatusRegistersPowerFlex700DC.
                        ' It is one of the six-register PowerFlex entries, even though it is
                        ' listed after 755 here.
                        Case "PowerFlex 700DC"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "31,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' SetStatusRegistersGEVaconLV7000Drive shows three boxes, matching the
                        ' three values read here.
                        Case "GE Vacon LV7000 Drive"
                            ' FaultType 29 with three registers. The Source entry below uses 30
                            ' with seven.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "29,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' Code 30 with seven registers, shown by
                        ' SetStatusRegistersGEVaconLV7000Source.
                        Case "GE Vacon LV7000 Source"
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            sTempSQLStatement &= "30,"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister7.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' The statement has three columns and three values. For section 4 and
                        ' column 7 it reads Insert OverviewDriveInfo (SectionId, ColumnId,
                        ' FaultType) Values (4,7,0).
                        Case "None - Don't display Pushbutton"
                            ' FaultType 0 with no registers. Anything typed in the register boxes
                            ' is ignored for this choice.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' No comma follows the code because nothing comes after it before the
                            ' closing parenthesis.
                            sTempSQLStatement &= "0"
                            sTempSQLStatement &= ")"

                        ' SetStatusRegistersSetBitPB shows a single box, which is the one read
                        ' here.
                        Case "Set Bit PB / Don't Change Screens"
                            ' FaultType 34 with a single register taken from txtRegister1.
                            sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1) Values ("
                            sTempSQLStatement &= nSectionId & ","
                            sTempSQLStatement &= nColumnId & ","
                            ' Code 34 is the highest code this method writes.
                            sTempSQLStatement &= "34,"
                            ' This is the only value after the code, so it has no trailing comma.
                            sTempSQLStatement &= "'" & SqlEscape(txtRegister1.Text) & "'"
                            sTempSQLStatement &= ")"

                        ' This branch is also reached for an empty combo, and for any text that is
                        ' not exactly one of the built-in names above.
                        Case Else
                            ' Text that matches no built-in model is looked up in
                            ' oUserDefinedDriveInfo. A match is stored as FaultType 32, and the
                            ' combo text goes into UserDefinedDriveDiagnosticsScreenName, so that
                            ' name is all that ties the row to its definition.
                            If oUserDefinedDriveInfo.ContainsKey(cboStatusType.Text) = True Then
                                ' Item is read only after ContainsKey returned True for the same
                                ' text, so the lookup finds an entry. Its WordCount drives both
                                ' loops below. SetStatusRegistersUserDefined sets WordCount to the
                                ' number of word names it read, which is at most 30.
                                Dim oTempUserDefinedDriveInfo As UserDefinedDriveInfo = oUserDefinedDriveInfo.Item(cboStatusType.Text)
                                ' The column list is left open with no closing parenthesis, so the
                                ' loop below can add Register columns, each with its own leading
                                ' comma.
                                sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, UserDefinedDriveDiagnosticsScreenName"

                                ' The column loop and the value loop use the same bound, so the
                                ' two lists always have the same length. For example, WordCount 3
                                ' builds "(SectionId, ColumnId, FaultType,
                                ' UserDefinedDriveDiagnosticsScreenName, Register1, Register2,
                                ' Register3) Values (s, c, 32, 'Name', 'a', 'b', 'c')". A
                                ' WordCount of 0 or less runs neither loop, leaving only the four
                                ' fixed columns.
                                For nLoop As Integer = 1 To oTempUserDefinedDriveInfo.WordCount
                                    ' With WordCount 2, the column list ends as
                                    ' UserDefinedDriveDiagnosticsScreenName, Register1, Register2.
                                    sTempSQLStatement &= ", Register" & nLoop
                                Next
                                ' This closes the column list and opens Values. The four fixed
                                ' values that follow must stay in the same order as the four fixed
                                ' columns.
                                sTempSQLStatement &= ") Values ("
                                sTempSQLStatement &= nSectionId & ","
                                sTempSQLStatement &= nColumnId & ","
                                ' Code 32 marks the row as user-defined. The screen name written
                                ' next is what identifies which definition it uses.
                                sTempSQLStatement &= "32,"
                                ' No trailing comma here, because each register value added by the
                                ' loop brings its own leading comma.
                                sTempSQLStatement &= "'" & SqlEscape(cboStatusType.Text) & "'"
                                For nLoop As Integer = 1 To oTempUserDefinedDriveInfo.WordCount
                                    ' The box is found by name among the direct children of
                                    ' gbStatusRegisters, so each N up to WordCount needs a TextBox
                                    ' named txtRegisterN in that group. If none is found, the
                                    ' lookup gives Nothing and .Text throws here, before the Try,
                                    ' so no statement runs. Option Strict Off allows the implicit
                                    ' Control-to-TextBox conversion; a control of another type
                                    ' with that name throws instead.
                                    Dim txtUserDefinedDriveInfo As System.Windows.Forms.TextBox = Me.gbStatusRegisters.Controls("txtRegister" & nLoop)
                                    ' A box holding a adds , 'a', and an empty box adds , ''. The
                                    ' values therefore stay positional and line up with Register1
                                    ' onward.
                                    sTempSQLStatement &= ", '" & SqlEscape(txtUserDefinedDriveInfo.Text) & "'"
                                Next
                                ' This closes the Values list after the last register. When
                                ' WordCount is 0 or less, it closes right after the screen name.
                                sTempSQLStatement &= ")"
                            Else
                                ' Any other text, including an empty combo, stores FaultType 1
                                ' with no registers.
                                sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType) Values ("
                                ' This is the fallback insert. For section 4 and column 7 it
                                ' builds Values (4,7,1).
                                sTempSQLStatement &= nSectionId & ","
                                sTempSQLStatement &= nColumnId & ","
                                sTempSQLStatement &= "1"
                                ' Code 1 is written without a comma because no registers follow.
                                sTempSQLStatement &= ")"
                            End If
                    End Select
                Else
                    ' The Updates set only the registers listed for each model, and every other
                    ' register keeps its old value. For example, switching a column from GPP 4
                    ' Card Set to ACS800 - Supply rewrites FaultType and Register1..3, while
                    ' Register4..19 still hold the GPP entries.
                    Select Case cboStatusType.Text
                        ' This mirrors the Insert case for the same model: code 5 and Register1 to
                        ' Register3.
                        Case ".Net Custom"
                            ' The space after Set separates the keyword from the first assignment
                            ' that follows.
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            ' FaultType is assigned first, and its comma joins it to the register
                            ' assignments after it.
                            sTempSQLStatement &= "FaultType=5,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            ' For section 4, column 7 and boxes a, b and c, the finished text is
                            ' Update OverviewDriveInfo Set
                            ' FaultType=5,Register1='a',Register2='b',Register3='c' Where
                            ' SectionId=4 And ColumnId=7.
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "' "
                            ' The space before Where comes from the trailing space after the last
                            ' register literal. Every Update case here relies on that space.
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 3 and seven registers, as in the DCS800 Insert case.
                        Case "DCS800"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=3,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "' "
                            ' Where matches on both ids. A pair found in several rows changes all
                            ' of them, and a pair found in none changes nothing.
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 2 and eight registers, as in the ACS800 - Standard Insert case.
                        Case "ACS800 - Standard"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=2,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "Register8='" & SqlEscape(txtRegister8.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 4 and six registers, as in the matching Insert case.
                        Case "ACS800 - Systems"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=4,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 12 and ten registers, as in the matching Insert case.
                        Case "ACS800 - Systems With Control And Status Words"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=12,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "Register8='" & SqlEscape(txtRegister8.Text) & "',"
                            sTempSQLStatement &= "Register9='" & SqlEscape(txtRegister9.Text) & "',"
                            sTempSQLStatement &= "Register10='" & SqlEscape(txtRegister10.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 28 and three registers. Switching to this model from a larger one
                        ' leaves Register4 and above holding their old values.
                        Case "ACS800 - Supply"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=28,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 6 and nineteen registers. This sets the most built-in registers, so
                        ' switching to it overwrites every register used by the smaller models.
                        Case "GPP 4 Card Set"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=6,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "Register8='" & SqlEscape(txtRegister8.Text) & "',"
                            sTempSQLStatement &= "Register9='" & SqlEscape(txtRegister9.Text) & "',"
                            sTempSQLStatement &= "Register10='" & SqlEscape(txtRegister10.Text) & "',"
                            sTempSQLStatement &= "Register11='" & SqlEscape(txtRegister11.Text) & "',"
                            sTempSQLStatement &= "Register12='" & SqlEscape(txtRegister12.Text) & "',"
                            sTempSQLStatement &= "Register13='" & SqlEscape(txtRegister13.Text) & "',"
                            sTempSQLStatement &= "Register14='" & SqlEscape(txtRegister14.Text) & "',"
                            sTempSQLStatement &= "Register15='" & SqlEscape(txtRegister15.Text) & "',"
                            sTempSQLStatement &= "Register16='" & SqlEscape(txtRegister16.Text) & "',"
                            sTempSQLStatement &= "Register17='" & SqlEscape(txtRegister17.Text) & "',"
                            sTempSQLStatement &= "Register18='" & SqlEscape(txtRegister18.Text) & "',"
                            sTempSQLStatement &= "Register19='" & SqlEscape(txtRegister19.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Register8 is neither set here nor inserted above, so it keeps whatever
                        ' value the row already had.
                        Case "GV 3000"
                            ' Code 7 with Register1 to 7, 9 and 10, in the same order as the GV
                            ' 3000 Insert case.
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=7,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "',"
                            ' As in the Insert case, txtRegister9 goes to Register9 directly after
                            ' Register7, with nothing written for Register8.
                            sTempSQLStatement &= "Register9='" & SqlEscape(txtRegister9.Text) & "',"
                            sTempSQLStatement &= "Register10='" & SqlEscape(txtRegister10.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 26 and eight registers, as in the FP 3000 Insert case.
                        Case "FP 3000"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=26,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "Register8='" & SqlEscape(txtRegister8.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 13 and seven registers, as in the SA 3000 Insert case.
                        Case "SA 3000"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=13,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 19 and six registers, as in the SA 3000 Parallel 1 Insert case.
                        Case "SA 3000 Parallel 1"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=19,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 14 and seven registers, as in the SA 3000 Parallel 2 Insert case.
                        Case "SA 3000 Parallel 2"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=14,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 20 and eight registers, as in the SA 3000 Parallel 3 Insert case.
                        Case "SA 3000 Parallel 3"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=20,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "Register8='" & SqlEscape(txtRegister8.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 21 and six registers, as in the SB 3000 Parallel 1 Insert case.
                        Case "SB 3000 Parallel 1"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=21,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 22 and seven registers, as in the SB 3000 Parallel 2 Insert case.
                        Case "SB 3000 Parallel 2"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=22,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 23 and eight registers, as in the SB 3000 Parallel 3 Insert case.
                        Case "SB 3000 Parallel 3"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=23,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "Register8='" & SqlEscape(txtRegister8.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 27 and eight registers, as in the SIGMA Custom Insert case.
                        Case "SIGMA Custom"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=27,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "Register8='" & SqlEscape(txtRegister8.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 8 and six registers, as in the SD3000 Non-Regenerative Insert case.
                        Case "SD3000 Non-Regenerative"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=8,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 9 and six registers, as in the SD3000 Regenerative Insert case.
                        Case "SD3000 Regenerative"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=9,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 24 and six registers, as in the SD3000 Plus Non-Regenerative Insert
                        ' case.
                        Case "SD3000 Plus Non-Regenerative"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=24,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 25 and six registers, as in the SD3000 Plus Regenerative Insert
                        ' case.
                        Case "SD3000 Plus Regenerative"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=25,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 15 and six registers, as in the PowerFlex 700S Insert case.
                        Case "PowerFlex 700S"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=15,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 16 and six registers, as in the PowerFlex 700SII Insert case.
                        Case "PowerFlex 700SII"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=16,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 17 and six registers, as in the PowerFlex 700VC Insert case.
                        Case "PowerFlex 700VC"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=17,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 33 and thirteen registers, as in the PowerFlex Digital DC Insert
                        ' case.
                        Case "PowerFlex Digital DC"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=33,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "',"
                            sTempSQLStatement &= "Register8='" & SqlEscape(txtRegister8.Text) & "',"
                            sTempSQLStatement &= "Register9='" & SqlEscape(txtRegister9.Text) & "',"
                            sTempSQLStatement &= "Register10='" & SqlEscape(txtRegister10.Text) & "',"
                            sTempSQLStatement &= "Register11='" & SqlEscape(txtRegister11.Text) & "',"
                            sTempSQLStatement &= "Register12='" & SqlEscape(txtRegister12.Text) & "',"
                            sTempSQLStatement &= "Register13='" & SqlEscape(txtRegister13.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 18 and five registers, as in the PowerFlex 755 Insert case.
                        Case "PowerFlex 755"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=18,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 31 and six registers, as in the PowerFlex 700DC Insert case.
                        Case "PowerFlex 700DC"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=31,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 29 and three registers, as in the GE Vacon LV7000 Drive Insert
                        ' case.
                        Case "GE Vacon LV7000 Drive"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=29,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Code 30 and seven registers, as in the GE Vacon LV7000 Source Insert
                        ' case.
                        Case "GE Vacon LV7000 Source"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=30,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "',"
                            sTempSQLStatement &= "Register2='" & SqlEscape(txtRegister2.Text) & "',"
                            sTempSQLStatement &= "Register3='" & SqlEscape(txtRegister3.Text) & "',"
                            sTempSQLStatement &= "Register4='" & SqlEscape(txtRegister4.Text) & "',"
                            sTempSQLStatement &= "Register5='" & SqlEscape(txtRegister5.Text) & "',"
                            sTempSQLStatement &= "Register6='" & SqlEscape(txtRegister6.Text) & "',"
                            sTempSQLStatement &= "Register7='" & SqlEscape(txtRegister7.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' This writes code 0, matching the None choice in the Insert branch.
                        Case "None - Don't display Pushbutton"
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            ' Only FaultType changes. Register values from an earlier model stay
                            ' in the row.
                            sTempSQLStatement &= "FaultType=0 "
                            ' For section 4 and column 7, the finished text is Update
                            ' OverviewDriveInfo Set FaultType=0 Where SectionId=4 And ColumnId=7.
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        ' Register1 is rewritten, and Register2 onward keep their earlier values.
                        Case "Set Bit PB / Don't Change Screens"
                            ' This writes code 34 and a single register, matching the Set Bit PB
                            ' choice in the Insert branch.
                            sTempSQLStatement &= "Update OverviewDriveInfo Set "
                            sTempSQLStatement &= "FaultType=34,"
                            sTempSQLStatement &= "Register1='" & SqlEscape(txtRegister1.Text) & "' "
                            sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId

                        Case Else
                            ' This is the same name test as in the Insert branch, so a given combo
                            ' text takes the same route in both branches.
                            If oUserDefinedDriveInfo.ContainsKey(cboStatusType.Text) = True Then
                                ' ContainsKey has just returned True for this text, so Item finds
                                ' an entry, and its WordCount sets how many registers the loop
                                ' writes.
                                Dim oTempUserDefinedDriveInfo As UserDefinedDriveInfo = oUserDefinedDriveInfo.Item(cboStatusType.Text)
                                ' Only Register1..WordCount are set. Higher registers keep values
                                ' from any earlier model.
                                sTempSQLStatement &= "Update OverviewDriveInfo Set FaultType=32, UserDefinedDriveDiagnosticsScreenName='" & SqlEscape(cboStatusType.Text) & "'"
                                ' With WordCount 2 and boxes holding a and b, this adds ,
                                ' Register1 = 'a', Register2 = 'b' after the screen name
                                ' assignment.
                                For nLoop As Integer = 1 To oTempUserDefinedDriveInfo.WordCount
                                    ' The same box lookup as in the Insert branch applies here. If
                                    ' it throws, the status rows saved above stay saved, but no
                                    ' drive-info statement runs.
                                    Dim txtUserDefinedDriveInfo As System.Windows.Forms.TextBox = Me.gbStatusRegisters.Controls("txtRegister" & nLoop)
                                    ' Each piece starts with its own comma, so the assignment list
                                    ' has no trailing comma to remove however many words there
                                    ' are.
                                    sTempSQLStatement &= ", Register" & nLoop & " = '" & SqlEscape(txtUserDefinedDriveInfo.Text) & "'"
                                Next
                                ' The leading space is needed because the last piece appended ends
                                ' with a closing quote.
                                sTempSQLStatement &= " Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId
                            Else
                                ' This is the fallback when the combo text names neither a
                                ' built-in model nor a user-defined screen.
                                sTempSQLStatement &= "Update OverviewDriveInfo Set "
                                ' Same fallback code 1 as the Insert path, with no registers
                                ' touched.
                                sTempSQLStatement &= "FaultType=1 "
                                ' For section 4 and column 7, the finished text is Update
                                ' OverviewDriveInfo Set FaultType=1 Where SectionId=4 And
                                ' ColumnId=7.
                                sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId
                            End If
                    End Select
                End If

                ' Any failure is shown as the full exception text and then swallowed, and the
                ' method goes on. Neither insert flag is changed here, so a later save builds the
                ' same kind of statement again.
                Try
                    ' Each path through the Insert and Update selects builds a statement, so this
                    ' call always receives one. The text and gsConnectionString are passed to
                    ' ADOSupport.ExecuteSQL.
                    FendaToCommon.ADOSupport.ExecuteSQL(sTempSQLStatement, gsConnectionString)
                Catch ex As Exception
                    ' After the message, the Sub returns normally, so its caller cannot tell from
                    ' this method that the write failed.
                    MsgBox(ex.ToString)
                End Try

            ' Writes only OverviewSectionVColumn. bInsertFeedback tracks that table separately
            ' from bInsertDriveInfo.
            Case "Value Feedback"
                ' True selects an Insert of a new OverviewSectionVColumn row, and False an Update
                ' of the existing one. This method never changes the flag.
                If bInsertFeedback = True Then
                    ' The six columns are filled in the same order by the values below: the two
                    ' ids, then the four text boxes.
                    sTempSQLStatement &= "Insert OverviewSectionVColumn (SectionId, ColumnId, Expression, Units, FormatString, SetpointExpression) Values ("
                    sTempSQLStatement &= nSectionId & ","
                    sTempSQLStatement &= nColumnId & ","

                    ' txtExpression is stored in Expression. The Setpoint case reuses this same
                    ' column for txtValueFromPLC.
                    sTempSQLStatement &= "'" & SqlEscape(txtExpression.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtUnits.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtFormatString.Text) & "',"
                    ' The last value has no comma because the closing parenthesis follows.
                    sTempSQLStatement &= "'" & SqlEscape(txtSetpointExpression.Text) & "'"

                    sTempSQLStatement &= ")"
                Else
                    ' All four text columns are set, so no value from an earlier column type
                    ' survives in this table's row.
                    sTempSQLStatement &= "Update OverviewSectionVColumn Set "

                    sTempSQLStatement &= "Expression='" & SqlEscape(txtExpression.Text) & "',"
                    sTempSQLStatement &= "Units='" & SqlEscape(txtUnits.Text) & "',"
                    sTempSQLStatement &= "FormatString='" & SqlEscape(txtFormatString.Text) & "',"
                    sTempSQLStatement &= "SetpointExpression='" & SqlEscape(txtSetpointExpression.Text) & "' "
                    ' For section 4 and column 7, this ends the statement with Where SectionId=4
                    ' And ColumnId=7.
                    sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId
                End If

                ' Value Feedback runs only this one statement. No status rows are sent and no
                ' OverviewDriveInfo row is written.
                Try
                    FendaToCommon.ADOSupport.ExecuteSQL(sTempSQLStatement, gsConnectionString)
                Catch ex As Exception
                    ' A failure is reported, and the method then ends because this is the last
                    ' step of the case.
                    MsgBox(ex.ToString)
                End Try

            ' Reuses the four OverviewSectionVColumn columns: ValueFromPLC goes to Expression,
            ' SetpointUnits to Units, SetpointFormatString to FormatString, and ValueToPLC to
            ' SetpointExpression. A second statement then writes the OverviewDriveInfo row.
            Case "Setpoint"
                ' The same flag as in Value Feedback chooses Insert or Update for the
                ' OverviewSectionVColumn row.
                If bInsertFeedback = True Then
                    sTempSQLStatement &= "Insert OverviewSectionVColumn (SectionId, ColumnId, Expression, Units, FormatString, SetpointExpression) Values ("
                    sTempSQLStatement &= nSectionId & ","
                    sTempSQLStatement &= nColumnId & ","

                    ' The value read from the PLC is stored in Expression, the column that Value
                    ' Feedback fills from txtExpression.
                    sTempSQLStatement &= "'" & SqlEscape(txtValueFromPLC.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSetpointUnits.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSetpointFormatString.Text) & "',"
                    ' The value sent to the PLC goes into SetpointExpression, the last column, so
                    ' no comma follows it.
                    sTempSQLStatement &= "'" & SqlEscape(txtValueToPLC.Text) & "'"

                    sTempSQLStatement &= ")"
                Else
                    ' The Update sets the same four columns as the Insert above, in the same
                    ' mapping.
                    sTempSQLStatement &= "Update OverviewSectionVColumn Set "

                    sTempSQLStatement &= "Expression='" & SqlEscape(txtValueFromPLC.Text) & "',"
                    sTempSQLStatement &= "Units='" & SqlEscape(txtSetpointUnits.Text) & "',"
                    sTempSQLStatement &= "FormatString='" & SqlEscape(txtSetpointFormatString.Text) & "',"
                    sTempSQLStatement &= "SetpointExpression='" & SqlEscape(txtValueToPLC.Text) & "' "
                    ' The Where clause keys on both ids, like every other Update in this method.
                    sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId
                End If

                ' This Try is separate from the one for the drive-info statement. If this
                ' statement fails, the drive-info statement below still runs.
                Try
                    ' This runs the first of the two Setpoint statements, the
                    ' OverviewSectionVColumn row.
                    FendaToCommon.ADOSupport.ExecuteSQL(sTempSQLStatement, gsConnectionString)
                Catch ex As Exception
                    ' After the message, control continues to the drive-info statement below
                    ' rather than leaving the method.
                    MsgBox(ex.ToString)
                End Try

                ' The column statement is still in the variable. Without this reset, the
                ' drive-info text would be appended to it, and both would run again as one string.
                sTempSQLStatement = ""
                ' This flag is checked independently of bInsertFeedback. One table can therefore
                ' get an Insert while the other gets an Update in the same save.
                If bInsertDriveInfo = True Then
                    ' FaultType 10 with fourteen registers, filled in the listed order. The Update
                    ' below maps each field to the same register number, and the two must stay in
                    ' step.
                    sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7, Register8, Register9, Register10, Register11, Register12, Register13, Register14) Values ("
                    sTempSQLStatement &= nSectionId & ","
                    sTempSQLStatement &= nColumnId & ","
                    ' Code 10 marks a Setpoint row.
                    sTempSQLStatement &= "10,"
                    ' Register1 takes the bit sent to the PLC and Register2 the bit read back,
                    ' followed by the setpoint limits in Register3 and Register4.
                    sTempSQLStatement &= "'" & SqlEscape(txtBitToPLC.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtBitFromPLC.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSetpointMin.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSetpointMax.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtTextLine1.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtTextLine2.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtLargeIncrement.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSmallIncrement.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSmallDecrement.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtLargeDecrement.Text) & "',"
                    ' Register11 holds the controller value, the last of the text boxes before the
                    ' storage flag and the two colours.
                    sTempSQLStatement &= "'" & SqlEscape(txtControllerValue.Text) & "',"
                    ' Register12 holds the text "1" or "0", not a bit value.
                    sTempSQLStatement &= "'" & IIf(chkDatabaseStorageEnabled.Checked = True, "1", "0") & "',"
                    ' Register13 and Register14 take the SerializeColor text for the foreground
                    ' and background colours.
                    sTempSQLStatement &= "'" & SerializeColor(cpForegroundColor.Color) & "',"
                    ' Register14 takes the background colour and is the last value, so the closing
                    ' parenthesis follows without a comma.
                    sTempSQLStatement &= "'" & SerializeColor(cpBackgroundColor.Color) & "'"
                    sTempSQLStatement &= ")"
                Else
                    ' The Update writes FaultType 10 and all fourteen registers, so switching a
                    ' column to Setpoint overwrites Register1 to 14 and leaves any higher
                    ' registers as they were.
                    sTempSQLStatement &= "Update OverviewDriveInfo Set "
                    sTempSQLStatement &= "FaultType=10,"
                    ' Same register order as the Insert above: bit to PLC, bit from PLC, min, max,
                    ' two text lines, four step buttons, controller value, storage flag, two
                    ' colours.
                    sTempSQLStatement &= "Register1='" & SqlEscape(txtBitToPLC.Text) & "',"
                    sTempSQLStatement &= "Register2='" & SqlEscape(txtBitFromPLC.Text) & "',"
                    sTempSQLStatement &= "Register3='" & SqlEscape(txtSetpointMin.Text) & "',"
                    sTempSQLStatement &= "Register4='" & SqlEscape(txtSetpointMax.Text) & "',"
                    sTempSQLStatement &= "Register5='" & SqlEscape(txtTextLine1.Text) & "',"
                    sTempSQLStatement &= "Register6='" & SqlEscape(txtTextLine2.Text) & "',"
                    sTempSQLStatement &= "Register7='" & SqlEscape(txtLargeIncrement.Text) & "',"
                    sTempSQLStatement &= "Register8='" & SqlEscape(txtSmallIncrement.Text) & "',"
                    sTempSQLStatement &= "Register9='" & SqlEscape(txtSmallDecrement.Text) & "',"
                    sTempSQLStatement &= "Register10='" & SqlEscape(txtLargeDecrement.Text) & "',"
                    sTempSQLStatement &= "Register11='" & SqlEscape(txtControllerValue.Text) & "',"
                    ' A checked box writes Register12='1', and an unchecked box writes
                    ' Register12='0'.
                    sTempSQLStatement &= "Register12='" & IIf(chkDatabaseStorageEnabled.Checked = True, "1", "0") & "',"
                    sTempSQLStatement &= "Register13='" & SerializeColor(cpForegroundColor.Color) & "',"
                    ' This assignment is last, and its trailing space separates it from Where.
                    sTempSQLStatement &= "Register14='" & SerializeColor(cpBackgroundColor.Color) & "' "
                    ' For section 4 and column 7, this ends the statement with Where SectionId=4
                    ' And ColumnId=7.
                    sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId
                End If

                ' This is the second Setpoint statement. It has its own Try, so a failure here
                ' does not undo the column row written above.
                Try
                    FendaToCommon.ADOSupport.ExecuteSQL(sTempSQLStatement, gsConnectionString)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try

            ' Statuses are saved first and outside any Try. A failure there throws out before
            ' either table row is written.
            Case "Sectional Control"
                ' This is the same status save as in the two Caption cases. It is the only step in
                ' this case that can throw out of the method.
                oSqlDataAdapterStatuses.Update(dsStatuses, "Statuses")
                ' This marks the saved rows Unchanged before either table row is written. A later
                ' failure of those statements does not cause the statuses to be sent again.
                dsStatuses.AcceptChanges()
                ' The same flag as in the Value Feedback and Setpoint cases chooses Insert or
                ' Update for OverviewSectionVColumn.
                If bInsertFeedback = True Then
                    sTempSQLStatement &= "Insert OverviewSectionVColumn (SectionId, ColumnId, Expression, Units, FormatString, SetpointExpression) Values ("
                    sTempSQLStatement &= nSectionId & ","
                    sTempSQLStatement &= nColumnId & ","

                    ' Expression and SetpointExpression are stored empty, which clears values left
                    ' by an earlier Value Feedback or Setpoint setup of this column.
                    sTempSQLStatement &= "'',"
                    ' Units comes from txtSCUnits and FormatString from txtSCFormatString, the
                    ' Sectional Control boxes rather than the Value Feedback ones.
                    sTempSQLStatement &= "'" & SqlEscape(txtSCUnits.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSCFormatString.Text) & "',"
                    ' SetpointExpression is stored empty and is the last value, so no comma
                    ' follows it.
                    sTempSQLStatement &= "''"

                    sTempSQLStatement &= ")"
                Else
                    sTempSQLStatement &= "Update OverviewSectionVColumn Set "

                    ' The Update also clears Expression and SetpointExpression, so switching to
                    ' this type drops the old expressions.
                    sTempSQLStatement &= "Expression='',"
                    ' Units and FormatString are taken from the Sectional Control boxes, the same
                    ' as in the Insert above.
                    sTempSQLStatement &= "Units='" & SqlEscape(txtSCUnits.Text) & "',"
                    sTempSQLStatement &= "FormatString='" & SqlEscape(txtSCFormatString.Text) & "',"
                    sTempSQLStatement &= "SetpointExpression='' "
                    ' The Where clause keys on both ids, as in every Update in this method.
                    sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId
                End If

                ' This statement has its own Try. If it fails, the drive-info statement below is
                ' still built and run.
                Try
                    FendaToCommon.ADOSupport.ExecuteSQL(sTempSQLStatement, gsConnectionString)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try

                ' The reset is needed for the same reason as in the Setpoint case.
                sTempSQLStatement = ""
                ' This flag is checked independently of bInsertFeedback, as in the Setpoint case.
                If bInsertDriveInfo = True Then
                    ' FaultType 11 with fifteen registers. The text of cboSCControlType is stored
                    ' in Register6.
                    sTempSQLStatement &= "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register6, Register7, Register8, Register9, Register10, Register11, Register12, Register13, Register14, Register15) Values ("
                    ' The statement lists eighteen columns: the two ids, the code and fifteen
                    ' registers, with eighteen values in the same order.
                    sTempSQLStatement &= nSectionId & ","
                    sTempSQLStatement &= nColumnId & ","
                    ' Code 11 marks a Sectional Control row.
                    sTempSQLStatement &= "11,"
                    ' Register1 holds the group name, followed by the setpoint, the download bit
                    ' and the minimum and maximum in Register2 to Register5.
                    sTempSQLStatement &= "'" & SqlEscape(txtSCGroupName.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSCSetpoint.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSCDownloadBit.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSCMin.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSCMax.Text) & "',"
                    ' The combo's displayed text is stored, not its selected index. The stored
                    ' value is therefore whatever the combo shows, including typed text if the
                    ' combo allows it.
                    sTempSQLStatement &= "'" & SqlEscape(cboSCControlType.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSCIncrease.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSCDecrease.Text) & "',"
                    ' The five pushbutton variables fill Register9..13 in index order 0 to 4, and
                    ' the two feedback boxes follow in Register14 and Register15.
                    sTempSQLStatement &= "'" & SqlEscape(txtSCPushbuttonVariable0.Text) & "',"
                    ' Each pushbutton box maps to the register eight above its index. For example,
                    ' txtSCPushbuttonVariable1 goes to Register10.
                    sTempSQLStatement &= "'" & SqlEscape(txtSCPushbuttonVariable1.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSCPushbuttonVariable2.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSCPushbuttonVariable3.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSCPushbuttonVariable4.Text) & "',"
                    sTempSQLStatement &= "'" & SqlEscape(txtSCFeedbackVariable.Text) & "',"
                    ' The setpoint feedback fills Register15 and is the last value, so the closing
                    ' parenthesis follows.
                    sTempSQLStatement &= "'" & SqlEscape(txtSCSetpointFeedback.Text) & "'"
                    sTempSQLStatement &= ")"
                Else
                    ' The Update sets FaultType 11 and all fifteen registers, so any higher
                    ' registers keep their earlier values.
                    sTempSQLStatement &= "Update OverviewDriveInfo Set "
                    sTempSQLStatement &= "FaultType=11,"
                    ' Same register order as the Insert above; keep both lists aligned when adding
                    ' a field.
                    sTempSQLStatement &= "Register1='" & SqlEscape(txtSCGroupName.Text) & "',"
                    sTempSQLStatement &= "Register2='" & SqlEscape(txtSCSetpoint.Text) & "',"
                    sTempSQLStatement &= "Register3='" & SqlEscape(txtSCDownloadBit.Text) & "',"
                    sTempSQLStatement &= "Register4='" & SqlEscape(txtSCMin.Text) & "',"
                    sTempSQLStatement &= "Register5='" & SqlEscape(txtSCMax.Text) & "',"
                    ' The combo text goes to Register6, the same position as in the Insert.
                    sTempSQLStatement &= "Register6='" & SqlEscape(cboSCControlType.Text) & "',"
                    sTempSQLStatement &= "Register7='" & SqlEscape(txtSCIncrease.Text) & "',"
                    sTempSQLStatement &= "Register8='" & SqlEscape(txtSCDecrease.Text) & "',"
                    ' The pushbutton boxes start at Register9, so index 0 is stored in Register9
                    ' and index 4 in Register13.
                    sTempSQLStatement &= "Register9='" & SqlEscape(txtSCPushbuttonVariable0.Text) & "',"
                    sTempSQLStatement &= "Register10='" & SqlEscape(txtSCPushbuttonVariable1.Text) & "',"
                    sTempSQLStatement &= "Register11='" & SqlEscape(txtSCPushbuttonVariable2.Text) & "',"
                    sTempSQLStatement &= "Register12='" & SqlEscape(txtSCPushbuttonVariable3.Text) & "',"
                    sTempSQLStatement &= "Register13='" & SqlEscape(txtSCPushbuttonVariable4.Text) & "',"
                    sTempSQLStatement &= "Register14='" & SqlEscape(txtSCFeedbackVariable.Text) & "',"
                    ' This assignment is last, and its trailing space separates it from Where.
                    sTempSQLStatement &= "Register15='" & SqlEscape(txtSCSetpointFeedback.Text) & "' "
                    sTempSQLStatement &= "Where SectionId=" & nSectionId & " And ColumnId=" & nColumnId
                End If

                ' This is the final statement of the case. If it fails, the column row and status
                ' rows saved above remain saved.
                Try
                    FendaToCommon.ADOSupport.ExecuteSQL(sTempSQLStatement, gsConnectionString)
                Catch ex As Exception
                    ' After the message, the Select ends and the Sub returns without signalling
                    ' the failure to its caller.
                    MsgBox(ex.ToString)
                End Try

        End Select
    End Sub
End Class
