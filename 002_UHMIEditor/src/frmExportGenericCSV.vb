' Exports tag definitions for the messages the user checks to a CSV file, with one row per tag. On
' load, the list view is filled from the Messages table for the current server, and each message
' Id is kept in a hidden column. Pressing Go first writes the header, which truncates the file.
' ReadGroups then builds a map from group Id to a backslash-joined path, and ExportMessage uses
' that map for each row's Group Name while appending rows one line at a time. The Trend and Flags
' checkboxes are read for both the header and the rows, so the column counts stay matched.
Imports System.IO
Imports FendaToCommon
Public Class frmExportGenericCSV
    ''' <summary>
    ''' Holds a group's Id and its full path name, which is built from the names of its ancestors.
    ''' </summary>
    Private Class GroupClass
        Public Id As Integer
        Public Name As String
    End Class

    Private Sub btnOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click
        Dim saveFileDialog1 As New SaveFileDialog()
        saveFileDialog1.Title = "File to export"
        saveFileDialog1.Filter = "CSV files (*.CSV)|*.csv|All files (*.*)|*.*"
        saveFileDialog1.FilterIndex = 1
        saveFileDialog1.RestoreDirectory = True

        If saveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtFileName.Text = saveFileDialog1.FileName
        End If
    End Sub

    ''' <summary>
    ''' Each call opens the file, writes one line and closes it again. The append flag is Not
    ''' bNewFile, so a call with bNewFile True overwrites the file and every other call appends. A
    ''' missing target directory is created first.
    ''' </summary>
    Private Sub FileWrite(ByVal sLine As String, Optional ByVal bNewFile As Boolean = False)
        Dim oFileInfo As New FileInfo(txtFileName.Text)

        If Not oFileInfo.Directory.Exists Then
            oFileInfo.Directory.Create()
        End If

        Dim oWrite As New System.IO.StreamWriter(txtFileName.Text, Not bNewFile)

        oWrite.WriteLine(sLine)


        oWrite.Close()

    End Sub

    Private Sub Log(ByVal sLine As String)
        txtLog.AppendText(sLine + vbCrLf)
    End Sub

    ''' <summary>
    ''' Keyed by group Id. ReadGroups fills it and ExportMessage looks up tag parents in it.
    ''' </summary>
    Private oGroupList As New SortedDictionary(Of Integer, GroupClass)

    Private Sub ReadGroups()
        Dim sSQL As String = ""
        Dim oReader As Data.SqlClient.SqlDataReader = Nothing


        Try
            Log("Reading Groups ... ")
            oGroupList.Clear()

            ' The CTE walks the group tree from the roots (Parent = 0) downward and tags each row
            ' with its depth as Level. Ordering by Level returns parents before their children, so
            ' the parent lookup below finds a path that is already built. For example, root
            ' "Pumps" (Id 5) comes first, then child "Inlet" with Parent 5 becomes "Pumps\Inlet".
            sSQL &= "With Variables_CTE As ("
            sSQL &= "Select Id, Name, Parent, 0 As Level From Variables "
            sSQL &= "Where Type = 1 And ServerId = " & gnServerId & " And Parent = 0 "
            sSQL &= "Union All "
            sSQL &= "Select e.Id, e.Name, e.Parent, Level + 1 "
            sSQL &= "From Variables e INNER JOIN Variables_CTE m "
            sSQL &= "On e.Parent = m.Id "
            sSQL &= "Where E.Type = 1 ) "
            sSQL &= "Select V.Id, V.Name, V.Parent, V.SortOrder From Variables V "
            sSQL &= "Join Variables_CTE T On T.Id = V.Id "
            sSQL &= "Where V.Type = 1 And V.ServerId = " & gnServerId & " "
            sSQL &= "Order By V.Type Desc, Level, V.SortOrder, V.Name"


            oReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)
            While oReader.Read
                Dim oGroup As New GroupClass

                oGroup.Id = ADOSupport.GetCleanValue(oReader("Id"))

                ' Root groups keep just their own name.
                If oReader("Parent") = 0 Then
                    oGroup.Name = ADOSupport.GetCleanValue(oReader("Name"))
                Else
                    If oGroupList.ContainsKey(oReader("Parent")) Then
                        oGroup.Name = oGroupList(oReader("Parent")).Name + "\" + ADOSupport.GetCleanValue(oReader("Name"))
                    Else
                        ' If the parent was not read, the group falls back to its own name, and
                        ' its descendants then build on that shorter path.
                        Log("Group " & oReader("Name") & " has bogus parent.  The group tree may be hosed.")
                        oGroup.Name = ADOSupport.GetCleanValue(oReader("Name"))
                    End If
                End If

                ' Add throws on a duplicate Id. The Catch logs the error and rethrows it.
                oGroupList.Add(oGroup.Id, oGroup)
            End While
        Catch ex As Exception
            Log("Error reading groups: " & ex.Message)
            ' Rethrowing lets btnOk_Click's handler stop the whole export at this point.
            Throw
        Finally
            If oReader IsNot Nothing Then
                If Not oReader.IsClosed Then
                    oReader.Close()
                End If
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Running count of rows written across every message in one export. btnOk_Click resets it
    ''' before the loop.
    ''' </summary>
    Private nTagCount As Integer = 0
    Private Sub ExportMessage(ByVal nId As Integer, ByVal sMessageName As String)
        Dim oReader As Data.SqlClient.SqlDataReader = Nothing

        Try
            Log("Exporting Message '" & sMessageName & "' (" & nId & ")")

            ' Type = 0 selects tag variables. The left joins keep a tag even when its message,
            ' data type, event category or trend is missing, and those names then come through as
            ' empty. Rows are ordered by byte offset, then bit offset.
            oReader = ADOSupport.ExecuteSQLWithReturn("Select V.*, M.Name As MessageName, D.Name As DataTypeName, E.Name As EventCategoryName, T.Name As TrendName From Variables V Left Join Messages M On V.MessageId = M.Id " _
                                                       & "Left Join DataTypes D On V.DataTypeId = D.Id Left Join EventCategories E On V.EventCategoryId = E.Id Left Join Trends T On V.TrendId = T.Id " _
                                                       & "Where V.Type = 0 And V.MessageId = " & nId _
                                                       & "Order By V.ByteOffset, V.BitOffset, V.Parent", _
                                                       gsConnectionString, 30)
            While oReader.Read
                Dim sExportLine As String = ""

                ' Each text field is wrapped in quotes with embedded quotes doubled, so a"b is
                ' written as "a""b". The numeric columns are written bare.
                sExportLine &= """" & Replace(ADOSupport.GetCleanValue(oReader("Name")), """", """""") & ""","  ' Tag Name,
                sExportLine &= """" & Replace(ADOSupport.GetCleanValue(oReader("Description")), """", """""") & ""","  ' Description,
                sExportLine &= """" & Replace(ADOSupport.GetCleanValue(oReader("MessageName")), """", """""") & ""","  ' Message,
                sExportLine &= """" & Replace(ADOSupport.GetCleanValue(oReader("DataTypeName")), """", """""") & ""","  ' Data Type,
                sExportLine &= ADOSupport.GetCleanIntegerValue(oReader("ByteOffset")) & ","  ' Byte Offset,
                sExportLine &= ADOSupport.GetCleanIntegerValue(oReader("BitOffset")) & ","  ' Bit Offset,

                ' A tag whose Parent is not a known group still gets an empty Group Name column,
                ' which keeps later columns aligned.
                If oGroupList.ContainsKey(oReader("Parent")) Then
                    sExportLine &= """" & Replace(oGroupList(oReader("Parent")).Name, """", """""") & ""","  ' Group Name,
                Else
                    sExportLine &= ","
                End If

                sExportLine &= """" & Replace(ADOSupport.GetCleanValue(oReader("Units")), """", """""") & ""","  ' Units,
                sExportLine &= """" & Replace(ADOSupport.GetCleanValue(oReader("EventCategoryName")), """", """""") & ""","  ' Event Category,
                sExportLine &= ADOSupport.GetCleanRealValue(oReader("ScaleFactor")) & ","  ' Scale Factor,
                sExportLine &= ADOSupport.GetCleanRealValue(oReader("ScaleOffset")) & ","  ' Scale Offset,
                sExportLine &= """" & Replace(ADOSupport.GetCleanValue(oReader("UserItem1")), """", """""") & ""","  ' User Item 1,
                ' The last fixed column has no trailing comma. Each optional column adds its own
                ' leading comma instead.
                sExportLine &= """" & Replace(ADOSupport.GetCleanValue(oReader("UserItem2")), """", """""") & """" ' User Item 2,

                If chkTrend.Checked Then
                    sExportLine &= ",""" & Replace(ADOSupport.GetCleanValue(oReader("TrendName")), """", """""") & """"
                End If

                If chkFlags.Checked Then
                    sExportLine &= ",""" & Replace(ADOSupport.GetCleanIntegerValue(oReader("Flags")), """", """""") & """"
                End If

                FileWrite(sExportLine)

                nTagCount += 1

                ' Progress is logged every 50 rows, for example after rows 50 and 100.
                If nTagCount Mod 50 = 0 Then
                    Log(nTagCount & " tags exported.")
                End If
            End While
        Catch ex As Exception
            Log("Error exporting message '" & sMessageName & "': " & ex.Message)
            Throw
        Finally
            If oReader IsNot Nothing Then
                If Not oReader.IsClosed Then
                    oReader.Close()
                End If
            End If
        End Try
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Dim sHeaderText As String

        ' A blank path stops the export before anything is written.
        If txtFileName.Text = "" Then
            MsgBox("Export file can't be blank.")
            Exit Sub
        End If

        Log("Export file '" + txtFileName.Text + "' started at " + Format(Now(), "HH:mm:ss"))

        sHeaderText = "Tag Name,Description,Message Name,Data Type,Byte Offset,Bit Offset,Group Name,Units,Event Name,Scale Factor,Scale Offset,User 1,User 2"
        If chkTrend.Checked Then
            sHeaderText &= ",Trend Name"
        End If
        If chkFlags.Checked Then
            sHeaderText &= ",Flags"
        End If

        ' The header is written with bNewFile so the file starts fresh, and every row after it
        ' appends. This call sits outside the Try below.
        FileWrite(sHeaderText, bNewFile:=True)
        Try
        ReadGroups()
        nTagCount = 0

        For Each oItem As ListViewItem In lvMessages.CheckedItems
            ' An unnamed message is skipped with a prompt, and the loop continues with the next
            ' checked item.
            If oItem.Text = "" Then
                MsgBox("Message Id=" + oItem.SubItems(2).Text + " has no name configured.  The name must be filled in.  This message will not be exported.")
            Else
                ' SubItems(2) is the hidden Id column, and its text is converted to the Integer
                ' parameter when passed.
                ExportMessage(oItem.SubItems(2).Text, oItem.Text)
            End If
        Next
        Catch ex As Exception
            ' Any error rethrown by ReadGroups or ExportMessage lands here. Rows already written
            ' stay in the file, and the completion line is not logged.
            Log("Export failed at " + Format(Now(), "HH:mm:ss"))
            Exit Sub
        End Try

        Log("Export complete at " + Format(Now(), "HH:mm:ss"))
    End Sub

    ''' <summary>
    ''' Unchecks every message. btnAll_Click below does the reverse.
    ''' </summary>
    Private Sub btnNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNone.Click
        For Each oItem As ListViewItem In lvMessages.Items
            oItem.Checked = False
        Next
    End Sub

    Private Sub btnAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAll.Click
        For Each oItem As ListViewItem In lvMessages.Items
            oItem.Checked = True
        Next
    End Sub

    ''' <summary>
    ''' Each item's text is the message Name, followed by sub-items Description, Id and RecordType
    ''' at indices 1, 2 and 3. btnOk_Click relies on the Id being at index 2.
    ''' </summary>
    Private Sub LoadMessages()
        Dim dr As SqlClient.SqlDataReader = ADOSupport.ExecuteSQLWithReturn("Select E.Id, E.Name, E.Description, E.RecordType From Messages E Where E.ServerId=" & gnServerId, gsConnectionString, 30)
        While dr.Read
            Dim oItem As ListViewItem

            oItem = lvMessages.Items.Add(ADOSupport.GetCleanValue(dr("Name")))
            oItem.SubItems.Add(ADOSupport.GetCleanValue(dr("Description")))
            oItem.SubItems.Add(ADOSupport.GetCleanValue(dr("Id")))
            oItem.SubItems.Add(ADOSupport.GetCleanValue(dr("RecordType")))
        End While
        dr.Close()
    End Sub

    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The Id and RecordType columns get width 0, which hides them while their values stay
        ' readable through SubItems.
        lvMessages.Columns.Add("Name", 200)
        lvMessages.Columns.Add("Description", 200)
        lvMessages.Columns.Add("Id", 0)
        lvMessages.Columns.Add("RecordType", 0)

        LoadMessages()
    End Sub

    Private Sub _HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
    End Sub
End Class
