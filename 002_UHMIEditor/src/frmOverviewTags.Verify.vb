Imports FendaToCommon

Partial Public Class frmOverviewTags
    Inherits System.Windows.Forms.Form

#Region "Event Procedures"

    Private Sub btnVerify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVerify.Click
        'post updates
        If bUpdateColumn Then
            ' Pending edits are posted first so the checks below see the values just entered. The
            ' flag is cleared so they are not posted twice. UpdateColumnVSection runs on every
            ' verify.
            UpdateColumn()
            bUpdateColumn = False
        End If
        UpdateColumnVSection()
        ' bDirty is cleared because the edits have now been posted.
        bDirty = False


        Dim i As Integer

        Dim bShowParse As Boolean

        Dim rScreen As DataRow
        Dim r As DataRow
        Dim sFilter As String
        Dim rSections() As DataRow
        Dim rColumns() As DataRow
        Dim sResults As String = ""

        Dim re As DataRow
        Dim rv() As DataRow
        Dim s As String
        Dim ss As String

        Dim p As Parser
        Dim pr As ParseResultEnum

        Dim sPrefix As String
        Dim sSuffix As String

        ' bShowParse is fixed at False. Setting it to True shows a reminder box first, then echoes
        ' each expanded expression to the console.
        bShowParse = False
        If bShowParse Then
            MsgBox("Remove this.")
        End If

        ' The lookup tables are re-read from the database on every verify. Only variables of Type
        ' 0 for the current server count as known names. Status expressions come from the
        ' in-memory dsStatuses, while feedback, setpoint and drive info rows come from these fresh
        ' reads.
        oVarDataSet = GetDataSet("Select * From Variables Where Type=0 And ServerId=" & gnServerId, "Variables", gsConnectionString)
        oDriveInfoDataSet = GetDataSet("Select * From OverviewDriveInfo", "DriveInfo", gsConnectionString)
        oSVCDataSet = GetDataSet("Select * From OverviewSectionVColumn", "SVC", gsConnectionString)

        For Each rScreen In dsScreens.Tables("Screens").Rows
            'get section rows
            sFilter = "[screenid]=" & rScreen("Id")
            ' Screen, section and column names are always written to the console, so the trace
            ' shows which pair was being checked when a problem appears.
            Console.WriteLine("Screen " & rScreen("Name"))
            ' Sections and columns are both filtered by screen only, so every column is checked
            ' against every section of that screen. For example, 3 sections and 4 columns give 12
            ' pairs, each expanded with its section's own prefix and suffix.
            rSections = dsSections.Tables("Sections").Select(sFilter, "SortOrder")

            'get columns
            rColumns = dsColumns.Tables("Columns").Select(sFilter, "SortOrder")

            For Each re In rSections
                Console.WriteLine(" Section " & re("Name"))
                For Each r In rColumns
                    Console.WriteLine("  Column " & r("Title"))
                    ' Columns with no type set are skipped. Types other than 1 to 5 fall through
                    ' to Case Else without a check.
                    If Not IsDBNull(r("OverviewColumnTypeId")) Then
                        ' Prefix and suffix come from the section, not the column, so the same
                        ' column expression expands differently in each section.
                        sPrefix = ADOSupport.GetCleanValue(re("Prefix"))
                        sSuffix = ADOSupport.GetCleanValue(re("Suffix"))
                        Select Case r("OverviewColumnTypeId")
                            Case 1 'tag val
                                'get status expression in status record
                                sFilter = "[sectionid]=" & re("Id") & " and [columnid]=" & r("Id")
                                ' Status rows are matched by section and column and taken in Index
                                ' order, so their errors are listed in that order.
                                rv = dsStatuses.Tables("Statuses").Select(sFilter, "Index")

                                'parse each expression for varaible name and add to list 
                                For Each r3 In rv
                                    'parse
                                    ss = Trim(ADOSupport.GetCleanValue(r3("Expression")))
                                    ' An empty expression is not an error; the row is simply
                                    ' skipped.
                                    If ss <> "" Then
                                        'replace the constants with the prefix and suffix values
                                        ss = Replace(ss, "%s", sSuffix)
                                        ss = Replace(ss, "%S", sSuffix)
                                        ss = Replace(ss, "%p", sPrefix)
                                        ss = Replace(ss, "%P", sPrefix)
                                        If bShowParse Then
                                            Console.WriteLine(ss)
                                        End If
                                        ' A new parser is made for each expression, and GetIds is
                                        ' read only after Parse returns Success.
                                        p = New Parser(ss)
                                        pr = p.Parse
                                        If pr <> ParseResultEnum.Success Then
                                            ' Each problem becomes one line of the form
                                            ' "section,column:expression does NOT parse". Feedback
                                            ' and setpoint lines also carry a (feedback) or
                                            ' (setpoint) tag.
                                            sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & ":" & ss & " does NOT parse" & vbCrLf
                                            ' A parse failure skips the id check for this
                                            ' expression only; the next status row is still
                                            ' checked.
                                            Continue For
                                        End If
                                        'get ids
                                        For Each s In p.GetIds
                                            ' Empty ids returned by the parser are ignored.
                                            If s <> "" Then
                                                'is id in the variables list?
                                                'select from the varaibles dataset
                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                rv = oVarDataSet.Tables("Variables").Select(sFilter)
                                                'if not in variables data set
                                                If rv.Length = 0 Then
                                                    sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & ": " & s & " does NOT exist" & vbCrLf
                                                    ' Continue For here moves on to the next id, so
                                                    ' every unknown id in an expression is reported on
                                                    ' its own line, not just the first.
                                                    Continue For
                                                End If
                                            End If
                                        Next
                                    End If
                                Next

                            Case 2 'tag status feedback and setpoint
                                '   get status (feedback) tag data from sectionvcolumns table
                                sFilter = "[sectionid]=" & re("Id") & " and [columnid]=" & r("Id")
                                rv = oSVCDataSet.Tables("SVC").Select(sFilter)

                                ' For Each takes the rv array once, when the loop starts.
                                ' Reassigning rv to the variable lookup result inside the loop
                                ' therefore does not change which feedback rows are walked. The
                                ' same holds for every loop over rv in this method.
                                For Each r4 In rv
                                    ss = Trim(ADOSupport.GetCleanValue(r4("Expression")))
                                    If ss <> "" Then
                                        ss = Replace(ss, "%s", sSuffix)
                                        ss = Replace(ss, "%S", sSuffix)
                                        ss = Replace(ss, "%p", sPrefix)
                                        ss = Replace(ss, "%P", sPrefix)
                                        p = New Parser(ss)
                                        If bShowParse Then
                                            Console.WriteLine(ss)
                                        End If
                                        pr = p.Parse
                                        ' A feedback parse failure is reported, but the setpoint
                                        ' of the same row is still checked below.
                                        If pr <> ParseResultEnum.Success Then
                                            sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & " (feedback) : " & ss & " does NOT parse" & vbCrLf
                                        Else
                                            'get ids
                                            For Each s In p.GetIds
                                                If s <> "" Then
                                                    'is id in the variables list?
                                                    'select from the varaible dataset
                                                    sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                    rv = oVarDataSet.Tables("Variables").Select(sFilter)
                                                    'if not in variables data set
                                                    If rv.Length = 0 Then
                                                        sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & " (feedback) : " & s & " does NOT exist" & vbCrLf
                                                        Continue For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If

                                    'setpoint (okay to be empty)
                                    ss = ADOSupport.GetCleanValue(r4("SetpointExpression"))
                                    ' A setpoint is optional, so an empty one is skipped without
                                    ' an error.
                                    If ss <> "" Then
                                        'replace the constants with the prefix and suffix values
                                        ss = Replace(ss, "%s", sSuffix)
                                        ss = Replace(ss, "%S", sSuffix)
                                        ss = Replace(ss, "%p", sPrefix)
                                        ss = Replace(ss, "%P", sPrefix)
                                        If bShowParse Then
                                            Console.WriteLine(ss)
                                        End If
                                        p = New Parser(ss)
                                        pr = p.Parse
                                        If pr <> ParseResultEnum.Success Then
                                            sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & " (setpoint) :" & ss & " does NOT parse" & vbCrLf
                                            ' This Continue For leaves the current feedback row,
                                            ' since the setpoint is its last check, and moves to
                                            ' the next row.
                                            Continue For
                                        End If
                                        'get ids
                                        For Each s In p.GetIds
                                            If s <> "" Then
                                                'is id in the variables list?
                                                'select from the varaibles dataset
                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                rv = oVarDataSet.Tables("Variables").Select(sFilter)
                                                'if not in variables data set
                                                If rv.Length = 0 Then
                                                    sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & " (setpoint) : " & s & " does NOT exist" & vbCrLf
                                                    Continue For
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            ' Type 3 columns are checked twice: first the status expressions from
                            ' dsStatuses, then the registers of the matching drive info rows.
                            Case 3 'tag instructions/messages
                                'if 3 status feedback
                                '   get status tag data from statuses table
                                sFilter = "[sectionid]=" & re("Id") & " and [columnid]=" & r("Id")
                                rv = dsStatuses.Tables("Statuses").Select(sFilter, "Index")

                                For Each r3 In rv
                                    ss = Trim(ADOSupport.GetCleanValue(r3("Expression")))
                                    If ss <> "" Then
                                        'replace the constants with the prefix and suffix values
                                        ss = Replace(ss, "%s", sSuffix)
                                        ss = Replace(ss, "%S", sSuffix)
                                        ss = Replace(ss, "%p", sPrefix)
                                        ss = Replace(ss, "%P", sPrefix)
                                        If bShowParse Then
                                            Console.WriteLine(ss)
                                        End If
                                        p = New Parser(ss)
                                        pr = p.Parse
                                        If pr <> ParseResultEnum.Success Then
                                            sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & ":" & ss & " does NOT parse" & vbCrLf
                                            Continue For
                                        End If
                                        'get ids
                                        For Each s In p.GetIds
                                            If s <> "" Then
                                                'is id in the variables list?
                                                'select from the varaibles dataset
                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                rv = oVarDataSet.Tables("Variables").Select(sFilter)
                                                'if not in variables data set
                                                If rv.Length = 0 Then
                                                    sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & ": " & s & " does NOT exist" & vbCrLf
                                                    Continue For
                                                End If
                                            End If
                                        Next
                                    End If
                                Next

                                'get status tag data from drive info table
                                sFilter = "[sectionid]=" & re("Id") & " and [columnid]=" & r("Id")
                                rv = oDriveInfoDataSet.Tables("DriveInfo").Select(sFilter)

                                For Each r2 In rv
                                    ' Drive info rows with no fault type are skipped.
                                    If Not IsDBNull(r2("FaultType")) Then
                                        'get number of registers for this function
                                        Dim nRegisters As Integer = 0
                                        ' Each fault type fixes how many registers it uses, and
                                        ' only that many are checked. For type 32 the count comes
                                        ' from GetMaxUserDefinedRegister for the screen named in
                                        ' the row.
                                        Select Case r2("FaultType")
                                            Case 1 'hmi_idle
                                            Case 2 '2 = MVARs
                                                nRegisters = 8
                                            Case 3 '3 = Digital_Input
                                                nRegisters = 7
                                            Case 4 '4 = Analog_Input
                                                nRegisters = 6
                                            Case 5 '5 = Phase_Loss
                                            Case 6 '6 = Real_Time_Clock
                                                nRegisters = 19
                                            Case 7 '7 = Parameter_Info
                                                nRegisters = 10
                                            Case 8 '8 = Data_Logging
                                                nRegisters = 6
                                            Case 9 '9 = Variables_and_Alarms
                                                nRegisters = 6
                                            Case 13 '13 = Temperature_Display
                                                nRegisters = 7
                                            Case 14 '14 = Fixed_Three_Screen
                                                nRegisters = 7
                                            Case 15 '15 = Unused_3_4_8_15
                                                nRegisters = 6
                                            Case 16 '16 = Unused_15_Bit_Status
                                                nRegisters = 6
                                            Case 17 '17 = Unused_16_Bit_Status
                                                nRegisters = 6
                                            Case 33 '33 = Current_Fault
                                                nRegisters = 9
                                            Case 18 '18 = Current_Status
                                                nRegisters = 5
                                            Case 12 '12 = Runtime_Speed_Reference
                                                nRegisters = 10
                                            Case 19 '19 = Drive_NP_Inputs
                                                nRegisters = 6
                                            Case 20 '20 = Drive_NP_Outputs
                                                nRegisters = 8
                                            Case 21 '21 = Drive_CP_Inputs
                                                nRegisters = 6
                                            Case 22 '22 = Drive_CP_Outputs
                                                nRegisters = 7
                                            Case 23 '23 = Drive_HDIO_Inputs
                                                nRegisters = 8
                                            Case 24 '24 = Drive_HDIO_Outputs
                                                nRegisters = 6
                                            Case 25 '25 = Drive_LDIO_Inputs
                                                nRegisters = 6
                                            Case 26 '26 = File_Info_Number_Array
                                                nRegisters = 8
                                            Case 27 '27 = File_Info_Text
                                                nRegisters = 8
                                            Case 28 '28 = Timer_Status
                                                nRegisters = 3
                                            Case 29 '29 = Counter_Status
                                                nRegisters = 3
                                            Case 30 '30 = UserApplicationSection_DINT
                                                nRegisters = 6
                                            Case 31 '31 = UserApplicationSection_REAL
                                                nRegisters = 6 'obe
                                            Case 32 '32 = User_Defined
                                                nRegisters = GetMaxUserDefinedRegister(ADOSupport.GetCleanValue(r2("UserDefinedDriveDiagnosticsScreenName")))
                                            Case 33 '33 = Unused_256_Bit_Status
                                                nRegisters = 11
                                            Case 34 '34 = HMI_Version
                                                nRegisters = 1
                                            Case Else
                                        End Select
                                        ' Registers are read from columns named "Register" plus
                                        ' the index, so a count of 8 reads Register1 to Register8.
                                        ' A count larger than the columns in OverviewDriveInfo
                                        ' makes the DataRow lookup throw. Types 1 and 5, and any
                                        ' type not listed, leave the count at 0, so no register is
                                        ' checked.
                                        For i = 1 To nRegisters
                                            If r2("FaultType") = 27 Then 'file info
                                                Select Case i
                                                    ' Registers 1 and 2 of a file info row are not
                                                    ' checked at all.
                                                    Case 1  'vedio status
                                                    Case 2 'avg power
                                                    ' Register 3 of a file info row is a plain file
                                                    ' name, not an expression. It is never parsed, and
                                                    ' here an empty value is the error, the reverse of
                                                    ' every other register. The message therefore shows
                                                    ' an empty value before its text.
                                                    Case 3  'custom file name
                                                        ss = Trim(ADOSupport.GetCleanValue(r2("Register" & i)))
                                                        If ss = "" Then
                                                            sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & ":" & ss & " must include the custom file name (excluding path)." & vbCrLf
                                                        End If
                                                    Case Else

                                                        ss = Trim(ADOSupport.GetCleanValue(r2("Register" & i)))
                                                        If ss <> "" Then
                                                            'replace the constants with the prefix and suffix values
                                                            ss = Replace(ss, "%s", sSuffix)
                                                            ss = Replace(ss, "%S", sSuffix)
                                                            ss = Replace(ss, "%p", sPrefix)
                                                            ss = Replace(ss, "%P", sPrefix)
                                                            If bShowParse Then
                                                                Console.WriteLine(ss)
                                                            End If
                                                            p = New Parser(ss)
                                                            pr = p.Parse
                                                            If pr <> ParseResultEnum.Success Then
                                                                sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & ":" & ss & " does NOT parse" & vbCrLf
                                                                ' Continue For here moves to the next register of
                                                                ' the same row.
                                                                Continue For
                                                            End If
                                                            'get ids
                                                            For Each s In p.GetIds
                                                                If s <> "" Then
                                                                    'is id in the variables list?
                                                                    'select from the varaibles dataset
                                                                    sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                                    rv = oVarDataSet.Tables("Variables").Select(sFilter)
                                                                    'if not in variables data set
                                                                    If rv.Length = 0 Then
                                                                        sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & ": " & s & " does NOT exist" & vbCrLf
                                                                        Continue For
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                End Select
                                            Else 'display speed in an exception
                                                ' Register 8 of a type 7 row is left out of the
                                                ' check. For all other non file info types, every
                                                ' register up to the count is parsed.
                                                If Not (r2("FaultType") = 7 AndAlso i = 8) Then
                                                    ss = Trim(ADOSupport.GetCleanValue(r2("Register" & i)))
                                                    If ss <> "" Then
                                                        'replace the constants with the prefix and suffix values
                                                        ss = Replace(ss, "%s", sSuffix)
                                                        ss = Replace(ss, "%S", sSuffix)
                                                        ss = Replace(ss, "%p", sPrefix)
                                                        ss = Replace(ss, "%P", sPrefix)
                                                        If bShowParse Then
                                                            Console.WriteLine(ss)
                                                        End If
                                                        p = New Parser(ss)
                                                        pr = p.Parse
                                                        If pr <> ParseResultEnum.Success Then
                                                            sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & ":" & ss & " does NOT parse" & vbCrLf
                                                            Continue For
                                                        End If
                                                        'get ids
                                                        For Each s In p.GetIds
                                                            If s <> "" Then
                                                                'is id in the variables list?
                                                                'select from the varaibles dataset
                                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                                rv = oVarDataSet.Tables("Variables").Select(sFilter)
                                                                'if not in variables data set
                                                                If rv.Length = 0 Then
                                                                    sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & ": " & s & " does NOT exist" & vbCrLf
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
                            ' Type 4 columns are checked through their feedback and setpoint rows,
                            ' then through drive info rows of fault type 10 only.
                            Case 4 'tag tag
                                'if 4 get tag value and tag status feedback/setpoint

                                sFilter = "[sectionid]=" & re("Id") & " and [columnid]=" & r("Id")

                                'get status (feedback) tag data from sectionvcolumns table
                                sFilter = "[sectionid]=" & re("Id") & " and [columnid]=" & r("Id")
                                rv = oSVCDataSet.Tables("SVC").Select(sFilter)

                                For Each r4 In rv
                                    ss = Trim(ADOSupport.GetCleanValue(r4("Expression")))
                                    If ss <> "" Then
                                        'replace the constants with the prefix and suffix values
                                        ss = Replace(ss, "%s", sSuffix)
                                        ss = Replace(ss, "%S", sSuffix)
                                        ss = Replace(ss, "%p", sPrefix)
                                        ss = Replace(ss, "%P", sPrefix)
                                        If bShowParse Then
                                            Console.WriteLine(ss)
                                        End If
                                        p = New Parser(ss)
                                        pr = p.Parse
                                        If pr <> ParseResultEnum.Success Then
                                            sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & " (feedback) : " & ss & " does NOT parse" & vbCrLf
                                        Else
                                            'get ids
                                            For Each s In p.GetIds
                                                If s <> "" Then
                                                    'is id in the variables list?
                                                    'select from the varaible dataset
                                                    sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                    rv = oVarDataSet.Tables("Variables").Select(sFilter)
                                                    'if not in variables data set
                                                    If rv.Length = 0 Then
                                                        sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & " (feedback) : " & s & " does NOT exist" & vbCrLf
                                                        Continue For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                    'setpoint (okay to be empty)
                                    ss = Trim(ADOSupport.GetCleanValue(r4("SetpointExpression")))
                                    If ss <> "" Then
                                        'replace the constants with the prefix and suffix values
                                        ss = Replace(ss, "%s", sSuffix)
                                        ss = Replace(ss, "%S", sSuffix)
                                        ss = Replace(ss, "%p", sPrefix)
                                        ss = Replace(ss, "%P", sPrefix)
                                        If bShowParse Then
                                            Console.WriteLine(ss)
                                        End If
                                        p = New Parser(ss)
                                        pr = p.Parse
                                        If pr <> ParseResultEnum.Success Then
                                            sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & " (setpoint) :" & ss & " does NOT parse" & vbCrLf
                                            Continue For
                                        End If
                                        'get ids
                                        For Each s In p.GetIds
                                            If s <> "" Then
                                                'is id in the variables list?
                                                'select from the varaibles dataset
                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                rv = oVarDataSet.Tables("Variables").Select(sFilter)
                                                'if not in variables data set
                                                If rv.Length = 0 Then
                                                    sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & " (setpoint) : " & s & " does NOT exist" & vbCrLf
                                                    Continue For
                                                End If
                                            End If
                                        Next
                                    End If
                                Next

                                sFilter = "[sectionid]=" & re("Id") & " and [columnid]=" & r("Id")
                                rv = oDriveInfoDataSet.Tables("DriveInfo").Select(sFilter)

                                For Each r2 In rv
                                    If Not IsDBNull(r2("FaultType")) Then
                                        Select Case r2("FaultType")
                                            Case 10 'return screen (number_array)
                                                ' Only these registers of a type 10 row hold
                                                ' expressions; registers 3 to 6 and any above 10 are
                                                ' not checked. The array is zero based, so j runs
                                                ' from 0 to 5.
                                                Dim expVal = {1, 2, 7, 8, 9, 10}
                                                For j = LBound(expVal) To UBound(expVal)
                                                    ss = Trim(ADOSupport.GetCleanValue(r2("Register" & expVal(j))))
                                                    If ss <> "" Then
                                                        'replace the constants with the prefix and suffix values
                                                        ss = Replace(ss, "%s", sSuffix)
                                                        ss = Replace(ss, "%S", sSuffix)
                                                        ss = Replace(ss, "%p", sPrefix)
                                                        ss = Replace(ss, "%P", sPrefix)
                                                        If bShowParse Then
                                                            Console.WriteLine(ss)
                                                        End If
                                                        p = New Parser(ss)
                                                        pr = p.Parse
                                                        If pr <> ParseResultEnum.Success Then
                                                            sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & ":" & ss & " does NOT parse" & vbCrLf
                                                            ' Continue For here moves to the next listed
                                                            ' register of the same row.
                                                            Continue For
                                                        End If
                                                        'get ids
                                                        For Each s In p.GetIds
                                                            If s <> "" Then
                                                                'is id in the variables list?
                                                                'select from the varaibles dataset
                                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                                rv = oVarDataSet.Tables("Variables").Select(sFilter)
                                                                'if not in variables data set
                                                                If rv.Length = 0 Then
                                                                    sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & ": " & s & " does NOT exist" & vbCrLf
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
                            ' Type 5 columns only have drive info rows, and only fault type 11 is
                            ' checked.
                            Case 5 'drive info (clicking on tag field brings up drive info select UDT type).
                                sFilter = "[sectionid]=" & re("Id") & " and [columnid]=" & r("Id")
                                rv = oDriveInfoDataSet.Tables("DriveInfo").Select(sFilter)
                                For Each r2 In rv
                                    If Not IsDBNull(r2("FaultType")) Then
                                        Select Case r2("FaultType")
                                            Case 11 'general
                                                ' For a type 11 row, registers 2, 3 and 7 to 15 are
                                                ' checked, and 1 and 4 to 6 are not. j runs from 0
                                                ' to 10.
                                                Dim expVal = {2, 3, 7, 8, 9, 10, 11, 12, 13, 14, 15}
                                                For j = LBound(expVal) To UBound(expVal)
                                                    ss = Trim(ADOSupport.GetCleanValue(r2("Register" & expVal(j))))
                                                    If ss <> "" Then
                                                        'replace the constants with the prefix and suffix values
                                                        ss = Replace(ss, "%s", sSuffix)
                                                        ss = Replace(ss, "%S", sSuffix)
                                                        ss = Replace(ss, "%p", sPrefix)
                                                        ss = Replace(ss, "%P", sPrefix)
                                                        If bShowParse Then
                                                            Console.WriteLine(ss)
                                                        End If
                                                        p = New Parser(ss)
                                                        pr = p.Parse
                                                        If pr <> ParseResultEnum.Success Then
                                                            sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & ":" & ss & " does NOT parse" & vbCrLf
                                                            Continue For
                                                        End If
                                                        'get ids
                                                        For Each s In p.GetIds
                                                            If s <> "" Then
                                                                'is id in the variables list?
                                                                'select from the varaibles dataset
                                                                sFilter = "Name='" + s + "' Or Alias='" + s + "'"
                                                                rv = oVarDataSet.Tables("Variables").Select(sFilter)
                                                                'if not in variables data set
                                                                If rv.Length = 0 Then
                                                                    sResults &= ADOSupport.GetCleanValue(re("Name")) & "," & ADOSupport.GetCleanValue(r("Title")) & ": " & s & " does NOT exist" & vbCrLf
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
                            Case Else
                        End Select
                    End If
                Next
            Next
        Next
        ' An empty result means no problem was found. Otherwise all lines are shown together in
        ' the results dialog, once every screen has been checked.
        If sResults <> "" Then
            Dim oDlg As New frmVerifyResults
            oDlg.txtResults.Text = "The following errors were encountered:" & vbCrLf & sResults
            oDlg.ShowDialog()
            oDlg.Dispose()
        Else
            MsgBox("Verify successfull.")
        End If
    End Sub

#End Region

End Class
