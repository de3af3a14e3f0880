' Checks the overview expressions configured for each screen and reports any that fail to parse or
' name a variable the server does not have. The Verify button handler first posts pending column
' edits and reloads the Variables, OverviewDriveInfo and OverviewSectionVColumn tables. It then
' walks every screen, pairs each of its sections with each of its columns, and uses the column's
' OverviewColumnTypeId to choose which expressions to check. Each expression gets the section's
' Prefix and Suffix in place of its %p and %s placeholders, is parsed with Parser, and every
' identifier from GetIds is looked up by Name or Alias. All problems are collected in one text
' string, shown in frmVerifyResults at the end, or a success message appears when there are none.
Imports FendaToCommon

Partial Public Class frmOverviewTags
    Inherits System.Windows.Forms.Form

#Region "Event Procedures"

    ''' <summary>
    ''' Runs the whole verification in one pass. Its side effects are posting pending edits at the
    ''' start, reloading three datasets held outside this method, writing trace lines to the
    ''' console, and showing a result dialog or message at the end.
    ''' </summary>
    Private Sub btnVerify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVerify.Click
        'post updates
        If bUpdateColumn Then
            ' Pending column edits are posted before any check, so the checks run after them
            ' rather than against the state before the edit. The flag is cleared so the same edits
            ' are not posted twice.
            UpdateColumn()
            bUpdateColumn = False
        End If
        ' Section-column values are posted every time, not only when a flag is set as the column
        ' update above is. bDirty is cleared afterwards because both kinds of pending change have
        ' now been posted.
        UpdateColumnVSection()
        bDirty = False


        ' Register counter for the drive info checks under pushbutton columns; it is only read
        ' inside the For loop over register numbers.
        Dim i As Integer

        ' Debug switch: when True, the expanded form of every expression is echoed to the console
        ' before parsing, and a reminder message box appears once at the start.
        Dim bShowParse As Boolean

        Dim rScreen As DataRow
        Dim rColumn As DataRow
        ' Scratch filter text. It is rebuilt right before every Select, so no value carries from
        ' one lookup to the next.
        Dim sFilter As String
        ' Sections of the current screen ordered by SortOrder; the array is replaced for each
        ' screen.
        Dim rSections() As DataRow
        Dim rColumns() As DataRow
        ' Gets one line per problem, each ended by vbCrLf. It stays empty when nothing fails, and
        ' that empty value is what selects the success message at the end.
        Dim sResults As String = ""

        Dim rSection As DataRow
        ' Scratch array reused by every Select: status rows, SVC rows, drive info rows and the
        ' result of each variable lookup.
        Dim rRows() As DataRow
        Dim s As String
        ' Holds the expression being checked after Trim and placeholder replacement; the expanded
        ' text, not the stored one, is what appears in error messages.
        Dim sExpression As String

        Dim p As Parser
        ' Result of the latest Parse call. Only ParseResultEnum.Success counts as valid; any other
        ' value is reported as does NOT parse.
        Dim pr As ParseResultEnum

        ' Per-section text substituted for the %p/%P and %s/%S placeholders; both values are read
        ' again for every section-column pair.
        Dim sPrefix As String
        Dim sSuffix As String

        bShowParse = False
        If bShowParse Then
            MsgBox("Remove this.")
        End If

        ' Only variables of Type 0 on the current server (gnServerId) are loaded, so an identifier
        ' that exists only with another Type or on another server is reported as not existing. The
        ' three tables are reloaded on every click, so each run sees the current database rows.
        oVarDataSet = GetDataSet("Select * From Variables Where Type=0 And ServerId=" & gnServerId, "Variables", gsConnectionString)
        ' Drive info rows hold the numbered RegisterN expression columns that are checked for
        ' pushbutton, setpoint and section-control columns; below they are filtered per section
        ' and column with DataTable.Select.
        oDriveInfoDataSet = GetDataSet("Select * From OverviewDriveInfo", "DriveInfo", gsConnectionString)
        ' Rows of this table carry the Expression and SetpointExpression pairs checked for
        ' value-feedback and setpoint columns.
        oSVCDataSet = GetDataSet("Select * From OverviewSectionVColumn", "SVC", gsConnectionString)

        For Each rScreen In dsScreens.Tables("Screens").Rows
            'get section rows
            sFilter = "[screenid]=" & rScreen("Id")
            ' Screen, section and column names are always written to the console as a progress
            ' trace, whatever the value of bShowParse.
            Console.WriteLine("Screen " & rScreen("Name"))
            ' The same screen filter selects both sections and columns, each ordered by SortOrder,
            ' so results come out in display order. Columns are selected once per screen because
            ' every column of a screen is checked against every section of that screen.
            rSections = dsSections.Tables("Sections").Select(sFilter, "SortOrder")

            'get columns
            rColumns = dsColumns.Tables("Columns").Select(sFilter, "SortOrder")

            ' Nested loop: a screen with 3 sections and 4 columns yields 12 section-column pairs.
            ' Each pair has its own status, SVC and drive info rows, found by sectionid and
            ' columnid.
            For Each rSection In rSections
                Console.WriteLine(" Section " & rSection("Name"))
                ' Columns are not filtered by section; only the per-pair row lookups below depend
                ' on both ids.
                For Each rColumn In rColumns
                    Console.WriteLine("  Column " & rColumn("Title"))
                    ' A column with no type set is skipped entirely; none of its rows are checked
                    ' and no message is produced for it.
                    If Not IsDBNull(rColumn("OverviewColumnTypeId")) Then
                        ' Prefix and Suffix belong to the section, so one column expression
                        ' expands differently per section: %pSpeed%s with prefix M1_ and suffix _A
                        ' becomes M1_Speed_A.
                        sPrefix = ADOSupport.GetCleanValue(rSection("Prefix"))
                        sSuffix = ADOSupport.GetCleanValue(rSection("Suffix"))
                        ' The column type decides which tables and which expression columns are
                        ' checked. Types that are not listed fall to Case Else and are not
                        ' verified.
                        Select Case rColumn("OverviewColumnTypeId")
                            ' Caption feedback columns keep their expressions in the status rows
                            ' for this section and column, and these are checked in Index order.
                            Case CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.CaptionFeedback)
                                'get status expression in status record
                                sFilter = "[sectionid]=" & rSection("Id") & " and [columnid]=" & rColumn("Id")
                                ' For section Id 5 and column Id 9 the filter reads [sectionid]=5
                                ' and [columnid]=9.
                                rRows = dsStatuses.Tables("Statuses").Select(sFilter, "Index")

                                'parse each expression for varaible name and add to list 
                                For Each rStatus In rRows
                                    'parse
                                    sExpression = Trim(ADOSupport.GetCleanValue(rStatus("Expression")))
                                    ' Blank or whitespace-only expressions pass without a message,
                                    ' because the value was trimmed first.
                                    If sExpression <> "" Then
                                        'replace the constants with the prefix and suffix values
                                        sExpression = Replace(sExpression, "%s", sSuffix)
                                        ' The suffix is replaced first and the prefix second, and
                                        ' each placeholder is replaced in both letter cases.
                                        ' Because the replacements run in sequence, a suffix that
                                        ' itself contains %p would then have the prefix put into
                                        ' it as well.
                                        sExpression = Replace(sExpression, "%S", sSuffix)
                                        sExpression = Replace(sExpression, "%p", sPrefix)
                                        sExpression = Replace(sExpression, "%P", sPrefix)
                                        If bShowParse Then
                                            Console.WriteLine(sExpression)
                                        End If
                                        ' A new Parser is built for every expression. GetIds is
                                        ' only read after Parse has returned Success, so
                                        ' identifiers always come from a successful parse.
                                        p = New Parser(sExpression)
                                        pr = p.Parse
                                        If pr <> ParseResultEnum.Success Then
                                            ' The message is the section name, a comma, the column
                                            ' title, a colon and the expanded expression: for
                                            ' section Line1 and column Speed, an unparsable X+
                                            ' gives Line1,Speed:X+ does NOT parse.
                                            sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & ":" & sExpression & " does NOT parse" & vbCrLf
                                            ' Continue For goes to the next status row, so the
                                            ' identifier check is skipped for an expression that
                                            ' did not parse.
                                            Continue For
                                        End If
                                        'get ids
                                        For Each s In p.GetIds
                                            ' Empty identifiers returned by GetIds are ignored
                                            ' rather than looked up.
                                            If s <> "" Then
                                                'is id in the variables list?
                                                'select from the varaibles dataset
                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                ' The filter matches on either Name or Alias, so an
                                                ' identifier written as a variable's alias counts as
                                                ' existing; for the id Tank1 the filter is
                                                ' Name='Tank1' Or Alias='Tank1'.
                                                rRows = oVarDataSet.Tables("Variables").Select(sFilter)
                                                'if not in variables data set
                                                If rRows.Length = 0 Then
                                                    ' Continue For moves on to the next identifier, so
                                                    ' each missing identifier in one expression gets its
                                                    ' own line.
                                                    sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & ": " & s & " does NOT exist" & vbCrLf
                                                    Continue For
                                                End If
                                            End If
                                        Next
                                    End If
                                Next

                            ' Value feedback columns take a feedback Expression and an optional
                            ' SetpointExpression from each section-column row of the
                            ' OverviewSectionVColumn data.
                            Case CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.ValueFeedback)
                                '   get status (feedback) tag data from sectionvcolumns table
                                sFilter = "[sectionid]=" & rSection("Id") & " and [columnid]=" & rColumn("Id")
                                ' No sort order is given, so when there are several rows they are
                                ' checked in table order.
                                rRows = oSVCDataSet.Tables("SVC").Select(sFilter)

                                ' For Each takes the rRows array once, when the loop starts.
                                ' Reassigning rRows to the variable lookup result inside the loop
                                ' therefore does not change which feedback rows are walked. The
                                ' same holds for every loop over rRows in this method.
                                For Each rVColumn In rRows
                                    sExpression = Trim(ADOSupport.GetCleanValue(rVColumn("Expression")))
                                    If sExpression <> "" Then
                                        sExpression = Replace(sExpression, "%s", sSuffix)
                                        sExpression = Replace(sExpression, "%S", sSuffix)
                                        sExpression = Replace(sExpression, "%p", sPrefix)
                                        sExpression = Replace(sExpression, "%P", sPrefix)
                                        p = New Parser(sExpression)
                                        If bShowParse Then
                                            Console.WriteLine(sExpression)
                                        End If
                                        pr = p.Parse
                                        ' A feedback parse failure is reported but does not skip
                                        ' the row, so its setpoint expression is still checked
                                        ' below. The (feedback) and (setpoint) tags tell the two
                                        ' apart in the results.
                                        If pr <> ParseResultEnum.Success Then
                                            sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & " (feedback) : " & sExpression & " does NOT parse" & vbCrLf
                                        Else
                                            'get ids
                                            For Each s In p.GetIds
                                                If s <> "" Then
                                                    'is id in the variables list?
                                                    'select from the varaible dataset
                                                    sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                    rRows = oVarDataSet.Tables("Variables").Select(sFilter)
                                                    'if not in variables data set
                                                    If rRows.Length = 0 Then
                                                        ' Messages from this branch carry the (feedback)
                                                        ' tag, e.g. Line1,Speed (feedback) : Tank1 does NOT
                                                        ' exist.
                                                        sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & " (feedback) : " & s & " does NOT exist" & vbCrLf
                                                        Continue For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If

                                    'setpoint (okay to be empty)
                                    sExpression = ADOSupport.GetCleanValue(rVColumn("SetpointExpression"))
                                    ' Only a non-empty setpoint is checked; an empty one produces
                                    ' no message.
                                    If sExpression <> "" Then
                                        'replace the constants with the prefix and suffix values
                                        sExpression = Replace(sExpression, "%s", sSuffix)
                                        sExpression = Replace(sExpression, "%S", sSuffix)
                                        sExpression = Replace(sExpression, "%p", sPrefix)
                                        sExpression = Replace(sExpression, "%P", sPrefix)
                                        If bShowParse Then
                                            Console.WriteLine(sExpression)
                                        End If
                                        p = New Parser(sExpression)
                                        pr = p.Parse
                                        If pr <> ParseResultEnum.Success Then
                                            sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & " (setpoint) :" & sExpression & " does NOT parse" & vbCrLf
                                            ' A setpoint that fails to parse moves on to the next
                                            ' section-column row, skipping only that setpoint's
                                            ' identifier check.
                                            Continue For
                                        End If
                                        'get ids
                                        For Each s In p.GetIds
                                            If s <> "" Then
                                                'is id in the variables list?
                                                'select from the varaibles dataset
                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                rRows = oVarDataSet.Tables("Variables").Select(sFilter)
                                                'if not in variables data set
                                                If rRows.Length = 0 Then
                                                    sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & " (setpoint) : " & s & " does NOT exist" & vbCrLf
                                                    Continue For
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            ' Caption pushbutton columns are checked in two passes: first their
                            ' status rows, exactly as for caption feedback, then the RegisterN
                            ' expressions of their drive info rows.
                            Case CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.CaptionPushbutton)
                                'if 3 status feedback
                                '   get status tag data from statuses table
                                sFilter = "[sectionid]=" & rSection("Id") & " and [columnid]=" & rColumn("Id")
                                ' Statuses are ordered by Index here as well, so messages for a
                                ' column follow its status order.
                                rRows = dsStatuses.Tables("Statuses").Select(sFilter, "Index")

                                For Each rStatus In rRows
                                    sExpression = Trim(ADOSupport.GetCleanValue(rStatus("Expression")))
                                    If sExpression <> "" Then
                                        'replace the constants with the prefix and suffix values
                                        sExpression = Replace(sExpression, "%s", sSuffix)
                                        sExpression = Replace(sExpression, "%S", sSuffix)
                                        sExpression = Replace(sExpression, "%p", sPrefix)
                                        sExpression = Replace(sExpression, "%P", sPrefix)
                                        If bShowParse Then
                                            Console.WriteLine(sExpression)
                                        End If
                                        p = New Parser(sExpression)
                                        pr = p.Parse
                                        If pr <> ParseResultEnum.Success Then
                                            sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & ":" & sExpression & " does NOT parse" & vbCrLf
                                            Continue For
                                        End If
                                        'get ids
                                        For Each s In p.GetIds
                                            If s <> "" Then
                                                'is id in the variables list?
                                                'select from the varaibles dataset
                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                rRows = oVarDataSet.Tables("Variables").Select(sFilter)
                                                'if not in variables data set
                                                If rRows.Length = 0 Then
                                                    sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & ": " & s & " does NOT exist" & vbCrLf
                                                    Continue For
                                                End If
                                            End If
                                        Next
                                    End If
                                Next

                                'get status tag data from drive info table
                                sFilter = "[sectionid]=" & rSection("Id") & " and [columnid]=" & rColumn("Id")
                                ' Drive info rows for this section and column; there can be none,
                                ' in which case this pass adds nothing.
                                rRows = oDriveInfoDataSet.Tables("DriveInfo").Select(sFilter)

                                For Each rDriveInfo In rRows
                                    ' A null FaultType leaves no register count to choose, so the
                                    ' row is skipped without a message.
                                    If Not IsDBNull(rDriveInfo("FaultType")) Then
                                        'get number of registers for this function
                                        Dim nRegisters As Integer = 0
                                        ' The fault type sets how many RegisterN columns to check,
                                        ' starting at Register1. The cases mix constants from two
                                        ' enumerations, and Select Case takes the first matching
                                        ' Case, so if two listed values are equal only the earlier
                                        ' assignment applies. Event, Custom and any unlisted type
                                        ' leave nRegisters at 0, and then no register is checked.
                                        Select Case rDriveInfo("FaultType")
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.Event)
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.Acs800)
                                                ' For example, a FaultType equal to Acs800 gives 8,
                                                ' so Register1 through Register8 are checked.
                                                nRegisters = 8
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.Dcs800)
                                                nRegisters = 7
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.Acs800System)
                                                nRegisters = 6
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.Custom)
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.GPP)
                                                nRegisters = 19
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.GV3000)
                                                nRegisters = 10
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.SD3000ir)
                                                nRegisters = 6
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.SD3000ir3)
                                                nRegisters = 6
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.SA3000)
                                                nRegisters = 7
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.SA3000Parallel2)
                                                nRegisters = 7
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.PF700S)
                                                nRegisters = 6
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.PF700SII)
                                                nRegisters = 6
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.PF700VC)
                                                nRegisters = 6
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.PowerFlexDigitalDrive)
                                                nRegisters = 9
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.PF755)
                                                nRegisters = 5
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.Acs800SystemWithCtl)
                                                nRegisters = 10
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.SA3000Parallel1)
                                                nRegisters = 6
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.SA3000Parallel3)
                                                nRegisters = 8
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.SB3000Parallel1)
                                                nRegisters = 6
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.SB3000Parallel2)
                                                nRegisters = 7
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.SB3000Parallel3)
                                                nRegisters = 8
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.SD3000)
                                                nRegisters = 6
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.SD3000PlusRegen)
                                                nRegisters = 6
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.FP3000)
                                                nRegisters = 8
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.SigmaCustom)
                                                nRegisters = 8
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.Acs800Supply)
                                                nRegisters = 3
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.LV7000Drive)
                                                nRegisters = 3
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.LV7000Source)
                                                nRegisters = 6
                                            Case CInt(DriveType.DriveTypeEnum.DTE_PowerFlex700ADC)
                                                nRegisters = 6 'obe
                                            Case CInt(DriveType.DriveTypeEnum.DTE_UserDefined) '32 = User_Defined
                                                ' For this type the count is not fixed; it comes
                                                ' from GetMaxUserDefinedRegister, given the row's
                                                ' diagnostics screen name.
                                                nRegisters = GetMaxUserDefinedRegister(ADOSupport.GetCleanValue(rDriveInfo("UserDefinedDriveDiagnosticsScreenName")))
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.PowerFlexDigitalDrive)
                                                nRegisters = 11
                                            Case CInt(FendaTo.UHMIControls.e_OverviewStatusTypes.PBNoScreenChange)
                                                nRegisters = 1
                                            Case Else
                                        End Select
                                        ' Register columns are named by number, so i = 3 reads
                                        ' column Register3; when nRegisters is 0 the loop body
                                        ' never runs.
                                        For i = 1 To nRegisters
                                            ' FaultType 27 has its own per-register rules:
                                            ' registers 1 and 2 are not checked, register 3 must
                                            ' be filled in, and registers from 4 up are checked as
                                            ' expressions.
                                            If rDriveInfo("FaultType") = 27 Then 'file info
                                                Select Case i
                                                    Case 1  'vedio status
                                                    Case 2 'avg power
                                                    Case 3  'custom file name
                                                        ' Register 3 is only tested for being non-empty; it
                                                        ' is never parsed or looked up in the variables.
                                                        sExpression = Trim(ADOSupport.GetCleanValue(rDriveInfo("Register" & i)))
                                                        If sExpression = "" Then
                                                            ' The message is added only when register 3 is blank
                                                            ' after trimming, so the expression text inside it
                                                            ' is always empty.
                                                            sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & ":" & sExpression & " must include the custom file name (excluding path)." & vbCrLf
                                                        End If
                                                    Case Else

                                                        ' Registers 4 and up for this type go through the
                                                        ' same placeholder, parse and variable checks as
                                                        ' every other expression.
                                                        sExpression = Trim(ADOSupport.GetCleanValue(rDriveInfo("Register" & i)))
                                                        If sExpression <> "" Then
                                                            'replace the constants with the prefix and suffix values
                                                            sExpression = Replace(sExpression, "%s", sSuffix)
                                                            sExpression = Replace(sExpression, "%S", sSuffix)
                                                            sExpression = Replace(sExpression, "%p", sPrefix)
                                                            sExpression = Replace(sExpression, "%P", sPrefix)
                                                            If bShowParse Then
                                                                Console.WriteLine(sExpression)
                                                            End If
                                                            p = New Parser(sExpression)
                                                            pr = p.Parse
                                                            If pr <> ParseResultEnum.Success Then
                                                                sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & ":" & sExpression & " does NOT parse" & vbCrLf
                                                                ' Here Continue For continues the For i loop, so a
                                                                ' register that fails to parse moves straight on to
                                                                ' the next register number.
                                                                Continue For
                                                            End If
                                                            'get ids
                                                            For Each s In p.GetIds
                                                                If s <> "" Then
                                                                    'is id in the variables list?
                                                                    'select from the varaibles dataset
                                                                    sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                                    rRows = oVarDataSet.Tables("Variables").Select(sFilter)
                                                                    'if not in variables data set
                                                                    If rRows.Length = 0 Then
                                                                        sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & ": " & s & " does NOT exist" & vbCrLf
                                                                        Continue For
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                End Select
                                            Else 'display speed in an exception
                                                ' All other fault types check every register from 1
                                                ' to nRegisters, except register 8 when FaultType is
                                                ' 7; that pair is passed over without reading the
                                                ' column.
                                                If Not (rDriveInfo("FaultType") = 7 AndAlso i = 8) Then
                                                    ' The register text is trimmed, so a value of spaces
                                                    ' alone counts as empty and is skipped silently.
                                                    sExpression = Trim(ADOSupport.GetCleanValue(rDriveInfo("Register" & i)))
                                                    If sExpression <> "" Then
                                                        'replace the constants with the prefix and suffix values
                                                        sExpression = Replace(sExpression, "%s", sSuffix)
                                                        sExpression = Replace(sExpression, "%S", sSuffix)
                                                        sExpression = Replace(sExpression, "%p", sPrefix)
                                                        sExpression = Replace(sExpression, "%P", sPrefix)
                                                        If bShowParse Then
                                                            Console.WriteLine(sExpression)
                                                        End If
                                                        p = New Parser(sExpression)
                                                        pr = p.Parse
                                                        If pr <> ParseResultEnum.Success Then
                                                            sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & ":" & sExpression & " does NOT parse" & vbCrLf
                                                            ' Continue For continues the For i loop here too,
                                                            ' skipping the identifier check for this register
                                                            ' only.
                                                            Continue For
                                                        End If
                                                        'get ids
                                                        For Each s In p.GetIds
                                                            If s <> "" Then
                                                                'is id in the variables list?
                                                                'select from the varaibles dataset
                                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                                rRows = oVarDataSet.Tables("Variables").Select(sFilter)
                                                                'if not in variables data set
                                                                If rRows.Length = 0 Then
                                                                    sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & ": " & s & " does NOT exist" & vbCrLf
                                                                    Continue For
                                                                End If
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            ' Setpoint columns repeat the value feedback checks on their
                            ' section-column rows and then check selected registers of their drive
                            ' info rows.
                            Case CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.Setpoint)
                                'if 4 get tag value and tag status feedback/setpoint

                                sFilter = "[sectionid]=" & rSection("Id") & " and [columnid]=" & rColumn("Id")

                                'get status (feedback) tag data from sectionvcolumns table
                                sFilter = "[sectionid]=" & rSection("Id") & " and [columnid]=" & rColumn("Id")
                                rRows = oSVCDataSet.Tables("SVC").Select(sFilter)

                                For Each rVColumn In rRows
                                    sExpression = Trim(ADOSupport.GetCleanValue(rVColumn("Expression")))
                                    If sExpression <> "" Then
                                        'replace the constants with the prefix and suffix values
                                        sExpression = Replace(sExpression, "%s", sSuffix)
                                        sExpression = Replace(sExpression, "%S", sSuffix)
                                        sExpression = Replace(sExpression, "%p", sPrefix)
                                        sExpression = Replace(sExpression, "%P", sPrefix)
                                        If bShowParse Then
                                            Console.WriteLine(sExpression)
                                        End If
                                        p = New Parser(sExpression)
                                        pr = p.Parse
                                        ' As in the value feedback case, a failed feedback parse
                                        ' is reported and the row's setpoint is still checked.
                                        If pr <> ParseResultEnum.Success Then
                                            sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & " (feedback) : " & sExpression & " does NOT parse" & vbCrLf
                                        Else
                                            'get ids
                                            For Each s In p.GetIds
                                                If s <> "" Then
                                                    'is id in the variables list?
                                                    'select from the varaible dataset
                                                    sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                    rRows = oVarDataSet.Tables("Variables").Select(sFilter)
                                                    'if not in variables data set
                                                    If rRows.Length = 0 Then
                                                        sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & " (feedback) : " & s & " does NOT exist" & vbCrLf
                                                        Continue For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                    'setpoint (okay to be empty)
                                    sExpression = Trim(ADOSupport.GetCleanValue(rVColumn("SetpointExpression")))
                                    ' The setpoint text here was trimmed, so a whitespace-only
                                    ' setpoint counts as empty and is not checked.
                                    If sExpression <> "" Then
                                        'replace the constants with the prefix and suffix values
                                        sExpression = Replace(sExpression, "%s", sSuffix)
                                        sExpression = Replace(sExpression, "%S", sSuffix)
                                        sExpression = Replace(sExpression, "%p", sPrefix)
                                        sExpression = Replace(sExpression, "%P", sPrefix)
                                        If bShowParse Then
                                            Console.WriteLine(sExpression)
                                        End If
                                        p = New Parser(sExpression)
                                        pr = p.Parse
                                        If pr <> ParseResultEnum.Success Then
                                            sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & " (setpoint) :" & sExpression & " does NOT parse" & vbCrLf
                                            ' A setpoint that fails to parse moves on to the next
                                            ' section-column row.
                                            Continue For
                                        End If
                                        'get ids
                                        For Each s In p.GetIds
                                            If s <> "" Then
                                                'is id in the variables list?
                                                'select from the varaibles dataset
                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                rRows = oVarDataSet.Tables("Variables").Select(sFilter)
                                                'if not in variables data set
                                                If rRows.Length = 0 Then
                                                    sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & " (setpoint) : " & s & " does NOT exist" & vbCrLf
                                                    Continue For
                                                End If
                                            End If
                                        Next
                                    End If
                                Next

                                ' Only drive info rows with FaultType 10 have registers checked
                                ' for setpoint columns; any other value falls to Case Else.
                                sFilter = "[sectionid]=" & rSection("Id") & " and [columnid]=" & rColumn("Id")
                                rRows = oDriveInfoDataSet.Tables("DriveInfo").Select(sFilter)

                                For Each rDriveInfo In rRows
                                    If Not IsDBNull(rDriveInfo("FaultType")) Then
                                        ' The FaultType is compared with plain numbers here rather
                                        ' than with enumeration constants.
                                        Select Case rDriveInfo("FaultType")
                                            Case 10
                                                ' Fixed list of register numbers to check. The array
                                                ' runs from index 0 to 5, so j walks positions and
                                                ' expVal(j) gives the number: j = 2 reads Register7.
                                                ' Registers 3 to 6 are never checked for this type.
                                                Dim expVal = {1, 2, 7, 8, 9, 10}
                                                For j = LBound(expVal) To UBound(expVal)
                                                    ' The register column name comes from the list
                                                    ' entry, not from the loop index.
                                                    sExpression = Trim(ADOSupport.GetCleanValue(rDriveInfo("Register" & expVal(j))))
                                                    If sExpression <> "" Then
                                                        'replace the constants with the prefix and suffix values
                                                        sExpression = Replace(sExpression, "%s", sSuffix)
                                                        sExpression = Replace(sExpression, "%S", sSuffix)
                                                        sExpression = Replace(sExpression, "%p", sPrefix)
                                                        sExpression = Replace(sExpression, "%P", sPrefix)
                                                        If bShowParse Then
                                                            Console.WriteLine(sExpression)
                                                        End If
                                                        p = New Parser(sExpression)
                                                        pr = p.Parse
                                                        If pr <> ParseResultEnum.Success Then
                                                            sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & ":" & sExpression & " does NOT parse" & vbCrLf
                                                            ' Continue For here continues the For j loop, moving
                                                            ' on to the next listed register.
                                                            Continue For
                                                        End If
                                                        'get ids
                                                        For Each s In p.GetIds
                                                            If s <> "" Then
                                                                'is id in the variables list?
                                                                'select from the varaibles dataset
                                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                                rRows = oVarDataSet.Tables("Variables").Select(sFilter)
                                                                'if not in variables data set
                                                                If rRows.Length = 0 Then
                                                                    sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & ": " & s & " does NOT exist" & vbCrLf
                                                                    Continue For
                                                                End If
                                                            End If
                                                        Next
                                                    End If
                                                Next
                                            Case Else
                                        End Select
                                    End If
                                Next
                            ' Section control columns check only drive info rows with FaultType
                            ' 11.
                            Case CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.SectionControl)
                                sFilter = "[sectionid]=" & rSection("Id") & " and [columnid]=" & rColumn("Id")
                                rRows = oDriveInfoDataSet.Tables("DriveInfo").Select(sFilter)
                                ' Same pattern as the setpoint drive info pass, but with a
                                ' different register list.
                                For Each rDriveInfo In rRows
                                    If Not IsDBNull(rDriveInfo("FaultType")) Then
                                        Select Case rDriveInfo("FaultType")
                                            Case 11
                                                ' Eleven registers are checked: 2, 3 and 7 through
                                                ' 15, so j = 0 reads Register2 and j = 10 reads
                                                ' Register15. Registers 1 and 4 to 6 are not
                                                ' checked.
                                                Dim expVal = {2, 3, 7, 8, 9, 10, 11, 12, 13, 14, 15}
                                                For j = LBound(expVal) To UBound(expVal)
                                                    sExpression = Trim(ADOSupport.GetCleanValue(rDriveInfo("Register" & expVal(j))))
                                                    If sExpression <> "" Then
                                                        'replace the constants with the prefix and suffix values
                                                        sExpression = Replace(sExpression, "%s", sSuffix)
                                                        sExpression = Replace(sExpression, "%S", sSuffix)
                                                        sExpression = Replace(sExpression, "%p", sPrefix)
                                                        sExpression = Replace(sExpression, "%P", sPrefix)
                                                        If bShowParse Then
                                                            Console.WriteLine(sExpression)
                                                        End If
                                                        p = New Parser(sExpression)
                                                        pr = p.Parse
                                                        If pr <> ParseResultEnum.Success Then
                                                            sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & ":" & sExpression & " does NOT parse" & vbCrLf
                                                            ' Continue For continues the For j loop, so the next
                                                            ' listed register is still checked after a parse
                                                            ' failure.
                                                            Continue For
                                                        End If
                                                        'get ids
                                                        For Each s In p.GetIds
                                                            If s <> "" Then
                                                                'is id in the variables list?
                                                                'select from the varaibles dataset
                                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                                rRows = oVarDataSet.Tables("Variables").Select(sFilter)
                                                                'if not in variables data set
                                                                If rRows.Length = 0 Then
                                                                    sResults &= ADOSupport.GetCleanValue(rSection("Name")) & "," & ADOSupport.GetCleanValue(rColumn("Title")) & ": " & s & " does NOT exist" & vbCrLf
                                                                    Continue For
                                                                End If
                                                            End If
                                                        Next
                                                    End If
                                                Next
                                            Case Else
                                        End Select
                                    End If
                                Next
                            ' Any other column type has nothing checked.
                            Case Else
                        End Select
                    End If
                Next
            Next
        Next
        ' If any message was collected, the results dialog opens with a heading line in front of
        ' the list.
        If sResults <> "" Then
            Dim oDlg As New frmVerifyResults
            ' The heading and all messages go into the dialog's text box in one assignment, one
            ' problem per line.
            oDlg.txtResults.Text = "The following errors were encountered:" & vbCrLf & sResults
            oDlg.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' after the dialog returns.
            oDlg.Dispose()
        Else
            ' Shown only when no expression produced a message, which includes the case where
            ' nothing was checked at all.
            MsgBox("Verify successfull.")
        End If
    End Sub

#End Region

End Class
