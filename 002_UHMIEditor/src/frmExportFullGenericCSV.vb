' Exports one server's configuration from the SQL database into a single CSV file, one record per
' line, with the record kind in the first column. The Go button resets bNewFile and calls
' ExportFile, which runs the section exporters in a fixed order. Each exporter queries rows
' filtered by gnServerId, builds a line per row and appends it through FileWrite. ExportGroups
' runs before ExportTags in every export because tag lines read group paths from oGroupList.
' Loading the form reads the saved checkbox settings, checks for the Enabled column and loads
' Interfaces.xml; destroying its handle saves the settings back.
Imports System.IO
Imports System.Xml
Imports FendaToCommon

Public Class frmExportFullGenericCSV

    ''' <summary>
    ''' True means the next FileWrite replaces the file instead of appending to it. btnOk_Click sets
    ''' it before each export, and FileWrite clears it after the first line is written.
    ''' </summary>
    Private bNewFile As Boolean = True

    ''' <summary>
    ''' Full path of Interfaces.xml in the folder of the executing assembly; set by LoadInterfaces.
    ''' </summary>
    Private sInterfaceXML As String = ""
    ''' <summary>
    ''' Interface layouts keyed by the numeric Type attribute in Interfaces.xml. GetAdditionalInfo
    ''' looks them up by a message's RecordType. The dictionary stays empty when the file fails to
    ''' load.
    ''' </summary>
    Private oInterfaces As Dictionary(Of Integer, InterfaceClass) = New Dictionary(Of Integer, InterfaceClass)
    ''' <summary>
    ''' Set once at load by IncludesColumn(). When False, ExportMessages does not read an Enabled
    ''' column and writes the clean boolean of True in column 4 for every message.
    ''' </summary>
    Private m_bIncludesEnabled As Boolean = False

    ''' <summary>
    ''' One layout from Interfaces.xml. Each node in oXMLItemList is an item whose Type, Bytes, Show
    ''' and Caption attributes drive how a message's Info bytes are split into named values.
    ''' </summary>
    Private Class InterfaceClass
        Public oXMLItemList As XmlNodeList
        Public nId As Integer
        Public sName As String
    End Class

    ''' <summary>
    ''' Group id mapped to the group's full backslash-separated path. ExportGroups rebuilds it on
    ''' every export, whether or not groups are written, and ExportTags reads it for column 8.
    ''' </summary>
    Private oGroupList As SortedDictionary(Of Integer, GroupClass) = New SortedDictionary(Of Integer, GroupClass)
    Private Class GroupClass
        Public Id As Integer
        Public Name As String
    End Class


    ''' <summary>
    ''' Only copies the chosen path into txtFileName. Nothing is created or written until Go is
    ''' pressed, and a cancelled dialog leaves the current text as it was.
    ''' </summary>
    Private Sub btnOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click
        Dim dlgSave As SaveFileDialog = New SaveFileDialog()

        dlgSave.Title = "File to export"
        dlgSave.Filter = "CSV files (*.CSV)|*.csv|All files (*.*)|*.*"
        dlgSave.FilterIndex = 1
        dlgSave.RestoreDirectory = True
        If dlgSave.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtFileName.Text = dlgSave.FileName
        End If
    End Sub

    ''' <summary>
    ''' Appends one line plus CRLF to the log box. Used for progress messages and, in some
    ''' exporters, for the exception text.
    ''' </summary>
    Private Sub Log(ByVal sLine As String)
        txtLog.AppendText(sLine & vbCrLf)
    End Sub

    ''' <summary>
    ''' Writes one CSV line. Every call resolves txtFileName.Text again, creates the target folder
    ''' if it is missing, then opens, writes and closes the file. For example, after Go the version
    ''' line replaces any old file, and every later line of that run is appended.
    ''' </summary>
    Private Sub FileWrite(ByVal sLine As String)
        Dim oInfo As FileInfo = New FileInfo(txtFileName.Text)
        If oInfo.Directory.Exists = False Then
            oInfo.Directory.Create()
        End If
        ' The append argument is the inverse of bNewFile, so the first write of a run truncates
        ' the file and later writes add to its end.
        Dim oWrite As StreamWriter = New StreamWriter(txtFileName.Text, Not bNewFile)
        oWrite.WriteLine(sLine)
        oWrite.Close()

        ' Cleared only after the line has been written. If the open or the write throws, the flag
        ' stays True, and the next successful write still starts a fresh file.
        bNewFile = False
    End Sub

    ''' <summary>
    ''' Writes one "Trend" line per Trends row of the current server: the quoted name, then eight
    ''' integer settings. An exception ends this section without a log entry.
    ''' </summary>
    Private Sub ExportTrends()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Trends ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select * From Trends Where ServerId = " & gnServerId, gsConnectionString, 30)

            Do While oDataReader.Read()
                'Columns

                oLine = "Trend,"

                ' Text fields are wrapped in quotes, and any quote inside is doubled. For example,
                ' the name Mill "A" becomes "Mill ""A""".
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Name")), """", """""") & ""","       'Column 2
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("RawHours")) & ","    'Column 3
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("ReducedHours")) & ","    'Column 4
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("RawSampleRateMs")) & ","         'Column 5
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("ReducedSampleRate")) & ","         'Column 6
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("RawBlockSampleCount")) & ","         'Column 7
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("ReducedBlockSampleCount")) & ","        'Column 8
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("RawBlockCount")) & ","         'Column 9
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("ReducedBlockCount"))          'Column 10

                FileWrite(oLine)
            Loop
        Catch oException As Exception
        Finally
            ' The reader is still Nothing when the query itself threw, so the check avoids calling
            ' Close on nothing. A reader that has run to its end is closed here.
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one "Tag" line per variable row of type 0 for the current server, with 21 columns.
    ''' Message, data type, event and trend ids become names through the joins, and the parent group
    ''' becomes its full path through oGroupList.
    ''' </summary>
    Private Sub ExportTags()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Tags ...")

            'Export tags sorted by MessageId, ByteOffset, BitOffset and Parent
            Dim sOrderByFields As String = "V.Parent, V.MessageId, V.ByteOffset, V.BitOffset"
            ' This assignment decides the order actually used. Tags come out grouped by message,
            ' then by byte and bit position within it, and Parent only breaks ties.
            sOrderByFields = "V.MessageId, V.ByteOffset, V.BitOffset, V.Parent"

            ' All joins are left joins, so a tag with no message, data type, trend or event
            ' category is still written with those name fields empty. Type = 0 selects tags;
            ' groups are the Type = 1 rows read by ExportGroups.
            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select V.*, M.Name As MessageName, D.Name As DataTypeName, E.Name As EventName, T.Name As TrendName From Variables V Left Join Messages M On V.MessageId = M.Id Left Join DataTypes D On V.DataTypeId = D.Id Left Join Trends T On V.TrendId = T.Id Left Join EventCategories E On V.EventCategoryId = E.Id Where V.Type = 0 And V.ServerId = " & gnServerId & " Order By " & sOrderByFields, gsConnectionString, 30)

            Do While oDataReader.Read()

                oLine = "Tag,"                                          'Column 1
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Name")), """", """""") & ""","        'Column 2
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Description")), """", """""") & ""","        'Column 3
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("MessageName")), """", """""") & ""","        'Column 4
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("DataTypeName")), """", """""") & ""","        'Column 5
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("ByteOffset")) & ","    'Column 6
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("BitOffset")) & ","    'Column 7
                ' The Parent value is converted to the Integer key. A parent that is not a known
                ' group, including 0 for a tag at the top level, leaves column 8 empty. The lookup
                ' depends on ExportGroups having already filled oGroupList in this run.
                If oGroupList.ContainsKey(oDataReader("Parent")) = True Then
                    oLine &= """" & Replace(oGroupList(oDataReader("Parent")).Name, """", """""") & ""","      'Column 8
                Else
                    oLine &= ","                                            'Column 8
                End If
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Units")), """", """""") & ""","            'Column 9
                ' Scale, offset and raw limits go through the single-precision helper, while
                ' offsets, flags and masks go through the integer helper.
                oLine &= ADOSupport.GetCleanSingleValue(oDataReader("ScaleFactor")) & ","   'Column 10
                oLine &= ADOSupport.GetCleanSingleValue(oDataReader("ScaleOffset")) & ","   'Column 11
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("Flags")) & ","     'Column 12
                ' EventName and the two UserItem fields are written without surrounding quotes,
                ' unlike the other text columns.
                oLine &= ADOSupport.GetCleanValue(oDataReader("EventName")) & ","              'Column 13
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("EventText")), """", """""") & ""","         'Column 14
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("EventFlags")) & ","     'Column 15
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("EventClassMask")) & ","     'Column 16

                oLine &= ADOSupport.GetCleanValue(oDataReader("UserItem1")) & ","              'Column 17
                oLine &= ADOSupport.GetCleanValue(oDataReader("UserItem2")) & ","              'Column 18
                oLine &= ADOSupport.GetCleanSingleValue(oDataReader("RawMin")) & ","     'Column 19
                oLine &= ADOSupport.GetCleanSingleValue(oDataReader("RawMax")) & ","     'Column 20
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("TrendName")), """", """""") & """"     'Column 21

                ' Replaces each CRLF pair anywhere in the finished line with the two characters
                ' $N, so every tag stays on one physical line. For example, a description "Line1"
                ' CRLF "Line2" is written as Line1$NLine2. A lone CR or LF is not replaced.
                oLine = Replace(oLine, vbCrLf, "$N")
                FileWrite(oLine)
            Loop

        Catch oException As Exception
            ' Unlike several other exporters, this one writes the exception text to the log. The
            ' tag lines already written stay in the file.
            Log(oException.ToString)
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one "Event Category" line per category of the server, in SortOrder order. Colours are
    ''' quoted without escaping, and ShortName is written unquoted.
    ''' </summary>
    Private Sub ExportEventCategories()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Event Categories ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select * From EventCategories Where ServerId = " & gnServerId & " Order By SortOrder", gsConnectionString, 30)

            ' Column 7 is the category's zero-based position, not the stored SortOrder. For
            ' example, stored orders 10, 20 and 35 are written as 0, 1 and 2.
            Dim nSortOrder As Integer = 0
            Do While oDataReader.Read()

                oLine = "Event Category,"
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Name")), """", """""") & ""","       'Column 2
                oLine &= """" & ADOSupport.GetCleanValue(oDataReader("ForeColor")) & ""","       'Column 3
                oLine &= """" & ADOSupport.GetCleanValue(oDataReader("BackColor")) & ""","       'Column 4
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("Flags")) & ","    'Column 5
                oLine &= ADOSupport.GetCleanValue(oDataReader("ShortName")) & ","    'Column 6
                oLine &= nSortOrder          'Column 7

                FileWrite(oLine)
                nSortOrder += 1
            Loop

        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills oInterfaces from Interfaces.xml beside the executable. Each child of the first
    ''' Interfaces element becomes one layout: its Type attribute is the key, its element name is
    ''' sName, and its children are the item list. Any failure is absorbed, and the dictionary keeps
    ''' whatever was added before it.
    ''' </summary>
    Private Sub LoadInterfaces()
        ' CodeBase is a file URI, so it is parsed as a Uri and its LocalPath is used to get a
        ' normal folder path.
        Dim uriApp As Uri = New Uri(Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase)
        Dim sAssemblyPath As String = IO.Path.GetDirectoryName(uriApp.LocalPath)
        sInterfaceXML = sAssemblyPath & "\Interfaces.xml"

        Try
            Dim oXMLDoc As XmlDocument = New XmlDocument
            oXMLDoc.Load(sInterfaceXML)

            Dim oXMLInterfaces As XmlNodeList = oXMLDoc.GetElementsByTagName("Interfaces")

            ' Only the first Interfaces element is used. If there is none, the indexer returns
            ' Nothing, and reading ChildNodes throws into the empty Catch.
            For Each oInterface As XmlNode In oXMLInterfaces(0).ChildNodes
                Dim oInt As InterfaceClass = New InterfaceClass
                ' The Type attribute text is converted to Integer. A missing or non-numeric
                ' attribute throws and stops loading at that child.
                oInt.nId = oInterface.Attributes("Type").Value
                ' The layout is added before its name and items are set. Because the dictionary
                ' holds the same object, the fields filled next are visible through it. A
                ' duplicate Type makes Add throw, which ends the loop with the earlier layouts
                ' kept.
                oInterfaces.Add(oInt.nId, oInt)

                oInt.sName = oInterface.Name.ToString
                oInt.oXMLItemList = oInterface.ChildNodes
            Next
        Catch oException As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Turns the bytes of one layout item, starting at nOffset in aInfo, into text according to the
    ''' item's Type attribute. An unrecognised type gives an empty string, and any exception gives
    ''' "0".
    ''' </summary>
    Private Function ExtractValueFromVarBin(ByVal aInfo As Byte(), ByVal oXMLNode As Xml.XmlNode, ByVal nOffset As Integer)
        Dim sType As String = oXMLNode.Attributes("Type").Value
        Dim nBytes As Integer = oXMLNode.Attributes("Bytes").Value
        Dim sRetVal As String = ""

        Try
            ' The type name is matched after trimming and upper-casing, so " single " and "Single"
            ' both select the SINGLE branch.
            Select Case Trim(UCase(sType))
                Case "BYTE"
                    ' A single byte is written as its decimal value, 0 to 255.
                    sRetVal = aInfo(nOffset)

                Case "SHORT"
                    ' The numeric cases read a fixed width from nOffset, 2 bytes for SHORT and
                    ' USHORT, 4 for LONG and SINGLE and 8 for DOUBLE, in the platform's byte
                    ' order. The Bytes attribute is not consulted for these widths.
                    sRetVal = BitConverter.ToInt16(aInfo, nOffset)

                Case "USHORT"
                    sRetVal = BitConverter.ToUInt16(aInfo, nOffset)

                Case "LONG"
                    sRetVal = BitConverter.ToInt32(aInfo, nOffset)

                Case "SINGLE"
                    sRetVal = BitConverter.ToSingle(aInfo, nOffset)

                Case "DOUBLE"
                    sRetVal = BitConverter.ToDouble(aInfo, nOffset)

                Case "STRING"
                    ' Reads at most Bytes bytes from nOffset and stops at the first zero byte,
                    ' turning each byte into a character with Chr. For example, with Bytes = 8 and
                    ' two non-zero bytes followed by a zero, the result has two characters. A read
                    ' past the end of aInfo throws, and the Catch turns that into "0".
                    For nIndex As Integer = nOffset To (nOffset + (nBytes - 1))
                        If (aInfo(nIndex) = 0) Then
                            Exit For
                        End If
                        sRetVal &= Chr(aInfo(nIndex))
                    Next
                    sRetVal = sRetVal

            End Select
        Catch oException As Exception
            ' Any failure, such as an offset beyond the array or bytes too short for the type,
            ' returns "0" instead of stopping the message export.
            sRetVal = "0"
        End Try

        Return sRetVal
    End Function

    ''' <summary>
    ''' Builds the extra "Caption=value" fields for a message from its Info bytes, using the layout
    ''' whose key equals the message's RecordType. The result is comma-separated and empty when
    ''' there is no layout or no shown item.
    ''' </summary>
    Private Function GetAdditionalInfo(ByVal aInfo As Byte(), ByVal nRecordType As MessageTypeEnum)
        Dim sRetVal As String = ""
        Dim oInterface As InterfaceClass

        ' A RecordType with no entry, for instance when Interfaces.xml did not load, gets no
        ' extra columns.
        If oInterfaces.ContainsKey(nRecordType) = False Then
            Return sRetVal
        End If
        oInterface = oInterfaces(nRecordType)

        Dim nTotalSize As Integer = 0
        For Each oItem As XmlNode In oInterface.oXMLItemList
            nTotalSize += oItem.Attributes("Bytes").Value
        Next

        Dim nOffset As Integer = 0
        ' Items are laid out end to end. Each item's offset is the sum of the Bytes of all items
        ' before it, whether or not those items are shown. For example, with items A (2 bytes,
        ' shown), B (4, hidden) and C (4, shown), A is read at 0 and C at 6, giving "A=…,C=…".
        For Each oItem As XmlNode In oInterface.oXMLItemList
            ' The Show attribute text is converted to Boolean for the comparison, so "True" and
            ' "False" work. Text that cannot be converted throws out of this function, and
            ' ExportMessages' empty Catch then ends the message section.
            If oItem.Attributes("Show").Value = True Then
                If sRetVal <> "" Then
                    sRetVal &= ","
                End If

                ' Caption values are written as they are, without quoting.
                sRetVal &= oItem.Attributes("Caption").Value & "=" & ExtractValueFromVarBin(aInfo, oItem, nOffset)
            End If
            ' The offset advances after every item, including hidden ones, so shown items keep
            ' their position in the byte layout.
            nOffset += CInt(oItem.Attributes("Bytes").Value)
        Next


        Return sRetVal
    End Function

    ''' <summary>
    ''' Writes one "Message" line per Messages row of the server: 12 fixed columns, then any values
    ''' decoded from the Info bytes.
    ''' </summary>
    Private Sub ExportMessages()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Message ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select * From Messages Where ServerId = " & gnServerId, gsConnectionString, 30)

            Do While oDataReader.Read()

                oLine = "Message,"                                              'Column 1
                Dim sConnectionType As String = ""
                ' The numeric RecordType is mapped to the connection-type name in column 3. A
                ' value not listed here is written as "Unknown".
                Select Case ADOSupport.GetCleanIDValue(oDataReader("RecordType"))
                    Case MessageTypeEnum.eMEMORY
                        sConnectionType = "Memory"
                    Case MessageTypeEnum.eEthernetIP
                        sConnectionType = "EthernetIP"
                    Case MessageTypeEnum.ePLC5
                        sConnectionType = "PLC5"
                    Case MessageTypeEnum.eGeneric
                        sConnectionType = "Generic"
                    Case MessageTypeEnum.eEGD
                        sConnectionType = "EGD"
                    Case MessageTypeEnum.eABBVIP
                        sConnectionType = "ABBVIP"
                    Case MessageTypeEnum.eRAWUDP
                        sConnectionType = "RAWUDP"
                    Case MessageTypeEnum.eABBUDP
                        sConnectionType = "ABBUDP"
                    Case MessageTypeEnum.eReflectiveMemory
                        sConnectionType = "GEReflectiveMemory"

                    Case Else
                        sConnectionType = "Unknown"

                End Select

                Dim sAdditionalInfo As String = ""
                ' A null Info column skips decoding, so that message gets no extra fields.
                If IsDBNull(oDataReader("Info")) = False Then
                    ' The raw Info value is passed as the byte array, and RecordType selects the
                    ' layout in oInterfaces.
                    sAdditionalInfo = GetAdditionalInfo(oDataReader("Info"), oDataReader("RecordType"))
                End If

                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Name")), """", """""") & ""","       'Column 2
                oLine &= sConnectionType & ","                                  'Column 3
                ' Column 4 reads the Enabled column only when the load-time schema check found it.
                ' Otherwise every message is written as enabled.
                oLine &= If(m_bIncludesEnabled, ADOSupport.GetCleanBooleanValue(oDataReader("Enabled")), ADOSupport.GetCleanBooleanValue(True)) & ","          'Column 4
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Description")), """", """""") & ""","       'Column 5
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("InputSize")) & ","         'Column 6
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("OutputSize")) & ","        'Column 7
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("InputRateMs")) & ","       'Column 8
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("OutputRateMs")) & ","      'Column 9
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("InputStatusSize")) & ","   'Column 10
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("OutputStatusSize")) & ","  'Column 11
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("ConfigSize"))          'Column 12
                ' Decoded fields are added after column 12 only when there are some. Message lines
                ' can therefore have 12 columns or more, depending on the layout's shown items.
                If sAdditionalInfo <> "" Then
                    oLine &= ","
                    oLine &= sAdditionalInfo
                End If

                FileWrite(oLine)
            Loop

        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Searches a schema table for a column name, ignoring case. Each schema row describes one
    ''' result column, and its first field holds the column name. Any exception returns False.
    ''' </summary>
    Private Function IncludesColumn(ByVal oDT As DataTable, ByVal sColumnName As String) As Boolean
        Try
            For Each oRow As DataRow In oDT.Rows
                If LCase(oRow(0)) = LCase(sColumnName) Then
                    Return True
                End If
            Next
        Catch oException As Exception

        End Try

        Return False
    End Function

    ''' <summary>
    ''' Runs a Top 1 query on Messages only to read its result schema. The schema is available even
    ''' when the table has no rows. A failed query leaves m_bIncludesEnabled False.
    ''' </summary>
    Private Sub IncludesColumn()
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            dr = ADOSupport.ExecuteSQLWithReturn("Select Top 1 * From Messages", gsConnectionString, 30)
            Dim oDT As DataTable = dr.GetSchemaTable
            m_bIncludesEnabled = IncludesColumn(oDT, "Enabled")
        Catch oException As Exception

        Finally
            If dr Is Nothing = False AndAlso dr.IsClosed = False Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads every group (Variables rows of type 1) of the server in parent-before-child order and
    ''' builds each group's full path in oGroupList. When chkGroups is checked, it also writes one
    ''' "Group" line per group.
    ''' </summary>
    Private Sub ExportGroups()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Dim sSQL As String = ""

        Try
            If chkGroups.Checked = True Then
                Log("Exporting Groups ... ")
            Else
                Log("Reading Groups ... ")
            End If

            ' Cleared on every run. Without this, a second export would hit duplicate keys in Add.
            oGroupList.Clear()

            'Walk the group tree level by level so that each parent is read before its children
            sSQL = ""
            ' The recursive query starts at the server's root groups (Parent = 0, Level 0) and
            ' adds each child one level deeper than its parent. The final Select joins back to
            ' Variables to get SortOrder and keeps only this server's type 1 rows.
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
            ' Ordering by Level means every parent row arrives before its children, so the
            ' parent's path is already in oGroupList when a child is read. For example, root
            ' "Drive" (id 5) is read first, then its child "Speed" becomes Drive\Speed.
            sSQL &= "Order By V.Type Desc, Level, V.SortOrder, V.Name"
            oDataReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)

            Do While oDataReader.Read()
                Dim oGroup As GroupClass = New GroupClass
                oGroup.Id = ADOSupport.GetCleanValue(oDataReader("Id"))

                ' A root group's path is just its own name.
                If oDataReader("Parent") = 0 Then
                    oGroup.Name = ADOSupport.GetCleanValue(oDataReader("Name"))
                Else
                    If oGroupList.ContainsKey(oDataReader("Parent")) = True Then
                        oGroup.Name = oGroupList(oDataReader("Parent")).Name & "\" & ADOSupport.GetCleanValue(oDataReader("Name"))
                    Else
                        ' When the parent is missing, the group's Name stays Nothing, but the
                        ' group is still added. Its own children then get paths that begin with a
                        ' backslash.
                        Log("Group " & oDataReader("Name") & " has bogus parent.  The group tree may be hosed.")
                    End If
                End If
                ' Keyed by group id. A repeated id would make Add throw, which ends the group read
                ' through the empty Catch.
                oGroupList.Add(oGroup.Id, oGroup)

                ' The checkbox only controls writing; oGroupList is filled either way, because
                ' ExportTags needs it.
                If chkGroups.Checked = True Then
                    oLine = "Group,"
                    'Column 2
                    oLine &= """" & Replace(oGroup.Name, """", """""") & ""","
                    'Column 3
                    oLine &= ADOSupport.GetCleanSingleValue(oDataReader("SortOrder"))

                    FileWrite(oLine)
                End If
            Loop

        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes one "Permissive Screen" line per screen of the server: the quoted name and a sort
    ''' order.
    ''' </summary>
    Private Sub ExportPermissivesScreens()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String
        Dim nAlternateSortOrder As Double = 0

        Try
            Log("Exporting Permissive Screens ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select * From PermissiveScreens Where ServerId = " & gnServerId & " Order By SortOrder", gsConnectionString, 30)

            Do While oDataReader.Read()
                oLine = "Permissive Screen,"
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Name")), """", """""") & ""","

                Dim nSortOrder As Double = 0
                ' A null SortOrder is replaced by a counter that starts at 0 and advances only on
                ' nulls. SQL Server sorts nulls first in ascending order, so stored orders NULL,
                ' NULL, 5 are written as 0, 1, 5.
                If IsDBNull(oDataReader("SortOrder")) = True Then
                    nSortOrder = nAlternateSortOrder
                    nAlternateSortOrder += 1
                Else
                    nSortOrder = ADOSupport.GetCleanRealValue(oDataReader("SortOrder"))
                End If
                oLine &= nSortOrder

                FileWrite(oLine)
            Loop

        Catch oException As Exception
            Log(oException.ToString)
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Maps database permissive ids to small sequential numbers within one screen.
    ''' ExportPermissivesPerms clears it before each screen.
    ''' </summary>
    Private oPermissiveIndexLookup As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Returns 0 for input 0. Any other id gets the next number, starting at 1, the first time it
    ''' is seen, and the same number afterwards. For example, Lookup(57) gives 1, Lookup(12) gives
    ''' 2, and Lookup(57) again gives 1.
    ''' </summary>
    Private Function Lookup(ByVal nInput As Integer)
        Dim nRecord As Integer = 0
        If nInput <> 0 Then
            If oPermissiveIndexLookup.ContainsKey(nInput) = False Then
                oPermissiveIndexLookup.Add(nInput, oPermissiveIndexLookup.Count + 1)
            End If

            nRecord = oPermissiveIndexLookup(nInput)
        End If

        Return nRecord
    End Function

    ''' <summary>
    ''' Reused for every screen. Each holds only the current screen's permissives or states, because
    ''' the tables are cleared before each refill.
    ''' </summary>
    Private dsPermissives As New DataSet
    Private dsPermissivesStates As New DataSet
    ''' <summary>
    ''' Writes one "Permissive State" line per state of a permissive, in Index order. The permissive
    ''' is identified by its per-screen number from Lookup, not by its database id.
    ''' </summary>
    Private Sub DumpPermissiveStates(ByVal sScreenName As String, ByVal nPermissiveId As Integer)
        Dim oFilter As String = "[PermissiveId]=" & nPermissiveId
        ' Filters the cached states table by PermissiveId and sorts the matches by Index, with no
        ' further database query.
        Dim oRows() = dsPermissivesStates.Tables("PermissivesStates").Select(oFilter, "Index")

        If oRows.Length = 0 Then
            Exit Sub
        End If

        For Each oRow In oRows
            Dim oLine As String
            oLine = "Permissive State,"
            ' The screen name is written unquoted in these lines.
            oLine &= sScreenName & ","
            oLine &= Lookup(nPermissiveId) & ","
            oLine &= oRow("Index") & ","
            oLine &= """" & Replace(ADOSupport.GetCleanValue(oRow("Caption")), """", """""") & ""","
            oLine &= """" & ADOSupport.GetCleanValue(oRow("ForegroundColor")) & ""","
            oLine &= """" & ADOSupport.GetCleanValue(oRow("BackgroundColor")) & ""","
            oLine &= """" & Replace(ADOSupport.GetCleanValue(oRow("Expression")), """", """""") & """"

            FileWrite(oLine)
        Next
    End Sub

    ''' <summary>
    ''' Writes the permissives under one parent, then recurses into each one. The output is
    ''' depth-first: each permissive line is followed by its states, then by its whole subtree. A
    ''' parent with no children ends the recursion.
    ''' </summary>
    Private Sub DumpPermissiveList(ByVal sScreenName As String, ByVal nParent As Integer)
        Dim oFilter As String = "[parentid]=" & nParent
        Dim oRows() = dsPermissives.Tables("Permissives").Select(oFilter)

        If oRows.Length = 0 Then
            Exit Sub
        End If

        ' For the top-level call the parent is 0, so Lookup returns 0 and top-level permissives
        ' get 0 as their parent number.
        Dim nParentRec As Integer = Lookup(nParent)
        For Each oRow In oRows
            Dim oLine As String
            oLine = "Permissive,"
            oLine &= sScreenName & ","
            ' A permissive's number is given when its line is written. Its children, written
            ' later, find the same number through Lookup(nParent).
            oLine &= Lookup(oRow("Id")) & ","
            oLine &= nParentRec & ","
            oLine &= """" & Replace(ADOSupport.GetCleanValue(oRow("Name")), """", """""") & ""","
            oLine &= ADOSupport.GetCleanSingleValue(oRow("SortOrder")) & ","
            oLine &= ADOSupport.GetCleanBooleanValue(oRow("IsBlank")) & ","
            oLine &= ADOSupport.GetCleanBooleanValue(oRow("IsHeader")) & ","
            oLine &= """" & Replace(ADOSupport.GetCleanValue(oRow("UserHelp")), """", """""") & ""","
            oLine &= """" & Replace(ADOSupport.GetCleanValue(oRow("MaintenanceHelp")), """", """""") & ""","
            oLine &= ADOSupport.GetCleanBooleanValue(oRow("ExternalHelp")) & ","
            oLine &= """" & Replace(ADOSupport.GetCleanValue(oRow("ExternalHelpLocation")), """", """""") & ""","

            FileWrite(oLine)

            ' States come before children, so the order reads: permissive, its states, then the
            ' first child and its states, and so on.
            DumpPermissiveStates(sScreenName, oRow("Id"))
            DumpPermissiveList(sScreenName, oRow("Id"))
        Next
    End Sub

    ''' <summary>
    ''' For each permissive screen of the server, loads that screen's permissives and states into
    ''' the cached data sets, restarts the id numbering, and writes the tree from the top level.
    ''' Exceptions are logged.
    ''' </summary>
    Private Sub ExportPermissivesPerms()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String
        Dim nAlternateSortOrder As Double = 0

        Try
            Log("Exporting Permissives ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select * From PermissiveScreens Where ServerId = " & gnServerId & " Order By SortOrder", gsConnectionString, 30)
            Do While oDataReader.Read()
                ' Numbering restarts per screen, so permissive numbers are unique only within one
                ' screen.
                oPermissiveIndexLookup.Clear()

                Dim oPermissiveDA As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter("Select * From Permissives Where ScreenId=" & oDataReader("Id") & " And ServerId=" & gnServerId & " Order By SortOrder", New SqlClient.SqlConnection(gsConnectionString))
                ' On the first screen the table does not exist yet and Fill creates it. Later
                ' screens clear it first, so rows from the previous screen are not kept.
                If dsPermissives.Tables.Count > 0 Then
                    dsPermissives.Tables("Permissives").Clear()
                End If
                ' The adapter opens and closes its own connection during Fill. The outer reader's
                ' connection stays busy with the screen loop.
                oPermissiveDA.Fill(dsPermissives, "Permissives")

                ' Loads the states of every permissive on this screen at once.
                ' DumpPermissiveStates then picks each permissive's states from memory.
                Dim oPermissiveStatesDA As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter("Select PS.* From PermissiveStates PS Join Permissives P on P.Id = PS.PermissiveId Where P.ScreenId=" & oDataReader("Id") & " And P.ServerId=" & gnServerId & " Order By PS.[Index]", New SqlClient.SqlConnection(gsConnectionString))
                If dsPermissivesStates.Tables.Count > 0 Then
                    dsPermissivesStates.Tables("PermissivesStates").Clear()
                End If
                oPermissiveStatesDA.Fill(dsPermissivesStates, "PermissivesStates")


                ' Starts the recursion at parent 0, the top level of the screen.
                DumpPermissiveList(oDataReader("Name"), 0)
            Loop

        Catch oException As Exception
            Log(oException.ToString)
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    Private Sub ExportPermissivesStates()

    End Sub

    ''' <summary>
    ''' Writes one "Feedback Values Overview Screen" line per screen, with the quoted name only.
    ''' </summary>
    Private Sub ExportFeedbackValueOverviewScreens()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Feedback Value Overview Screens ...")

            ' Only the screens of the current server are written.
            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select Name From FeedbackValuesOverviewScreens Where ServerId = " & gnServerId, gsConnectionString, 30)

            Do While oDataReader.Read()
                oLine = "Feedback Values Overview Screen," 'Column 1
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Name")), """", """""") & """"     'Column 2
                FileWrite(oLine)
            Loop

        Catch oException As Exception
            Log(oException.ToString)
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one "Min/Max Overview Screen" line per screen of the server, with the quoted name
    ''' only.
    ''' </summary>
    Private Sub ExportMinMaxOverviewScreens()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Min/Max Overview Screens ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select Name From MinMaxOverviewScreens Where ServerId = " & gnServerId, gsConnectionString, 30)

            Do While oDataReader.Read()
                oLine = "Min/Max Overview Screen," 'Column 1
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Name")), """", """""") & """"     'Column 2
                FileWrite(oLine)
            Loop

        Catch oException As Exception
            Log(oException.ToString)
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one "User Defined Drive Diagnostics Screen" line per screen. This query has no
    ''' ServerId condition, so every row in the table is written.
    ''' </summary>
    Private Sub ExportUserDefinedDriveDiagnosticsScreens()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting User Defined Drive Diagnostics Screens ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select Name From UserDefinedDriveDiagnosticsScreens", gsConnectionString, 30)

            Do While oDataReader.Read()
                oLine = "User Defined Drive Diagnostics Screen," 'Column 1
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Name")), """", """""") & """"     'Column 2
                FileWrite(oLine)
            Loop

        Catch oException As Exception
            Log(oException.ToString)
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes a descriptive "Info Layout Screen" line and then one "Layout Screen" line per
    ''' overview screen of the server, in SortOrder order. The left join leaves the user-right name
    ''' empty for screens without a right.
    ''' </summary>
    Private Sub ExportScreens()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Drive Overview Screens ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select o.SortOrder as SortOrder, o.Name as ScreenName, u.Name as UserRightName From OverviewScreens O Left Join UserRights U On O.UserRightsId = U.Id Where O.ServerId = " & gnServerId & " Order By O.SortOrder", gsConnectionString, 30)

            ' The Info line names each column and its type. It is written after the query succeeds
            ' and before any row, so it appears even when the server has no screens.
            oLine = "Info Layout Screen," 'Column 1
            oLine &= "Screen Name String,"     'Column 2
            oLine &= "User Right Name String,"      'Column 3
            oLine &= "Sort Order Real"      'Column 4

            FileWrite(oLine)

            Do While oDataReader.Read()
                oLine = "Layout Screen," 'Column 1
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("ScreenName")), """", """""") & ""","     'Column 2
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("UserRightName")), """", """""") & """"     'Column 3
                oLine &= "," & ADOSupport.GetCleanSingleValue(oDataReader("SortOrder")) 'Column 4

                FileWrite(oLine)
            Loop

        Catch oException As Exception
            Log(oException.ToString)
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one line per word layout entry of the user-defined diagnostics screens, ordered by
    ''' screen, then word sort order, then Index. Like the other user-defined diagnostics queries,
    ''' it is not limited to one server.
    ''' </summary>
    Private Sub ExportUserDefinedDriveDiagnosticsWordLayouts()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting User Defined Drive Diagnostics Word Layouts ...")

            ' The ScreenName and WordName aliases give distinct names to the two Name columns.
            ' Fields such as Index, ClientLabel, SetColor and ClearColor come through the trailing
            ' *.
            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select US.Name As ScreenName, UW.Name As WordName, * From UserDefinedDriveDiagnosticsWordLayout WL Left Join UserDefinedDriveDiagnosticsScreenWords UW On WL.UserDefinedDriveDiagnosticsScreenWordId = UW.Id Left Join UserDefinedDriveDiagnosticsScreens US on UW.UserDefinedDriveDiagnosticsScreenId = US.Id Order By US.Id, UW.SortOrder, WL.[Index]", gsConnectionString, 30)

            Do While oDataReader.Read()
                oLine = "User Defined Drive Diagnostics Screen Word Layout," 'Column 1
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("ScreenName")), """", """""") & ""","     'Column 2
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("WordName")), """", """""") & ""","     'Column 3
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("Index")) & ","     'Column 4
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("ClientLabel")), """", """""") & ""","     'Column 5
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("SetColor")), """", """""") & ""","     'Column 6
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("ClearColor")), """", """""") & """"     'Column 7

                FileWrite(oLine)
            Loop

        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one "Feedback Values Overview Screen Item" line per item, ordered by screen id and
    ''' item SortOrder. The screen's name is repeated in column 2.
    ''' </summary>
    Private Sub ExportFeedbackValueOverviewItems()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Feedback Values Overview Screen Items ...")

            ' The ServerId condition is on the joined screen, so only items whose screen exists
            ' and belongs to this server are written.
            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select MMS.Name As ScreenName, MMI.* From FeedbackValuesOverviewScreenItems MMI Left Join FeedbackValuesOverviewScreens MMS on MMI.FeedbackValuesOverviewScreenId = MMS.Id Where MMS.ServerId = " & gnServerId & " Order By MMS.Id, MMI.SortOrder", gsConnectionString, 30)

            Do While oDataReader.Read()
                oLine = "Feedback Values Overview Screen Item," 'Column 1
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("ScreenName")), """", """""") & ""","     'Column 2
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Title")), """", """""") & ""","     'Column 3
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Expression")), """", """""") & ""","     'Column 4
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("FormatString")), """", """""") & ""","     'Column 5
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Units")), """", """""") & ""","     'Column 6
                oLine &= ADOSupport.GetCleanSingleValue(oDataReader("SortOrder")) 'Column 7
                FileWrite(oLine)
            Loop

        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one "Min/Max Overview Screen Item" line per item of this server's screens, with 17
    ''' columns. All texts and colours are quoted and escaped, ShowCaption is a boolean, and
    ''' SortOrder comes last.
    ''' </summary>
    Private Sub ExportMinMaxOverviewItems()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Min/Max Overview Screen Items ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select MMS.Name As ScreenName, MMI.* From MinMaxOverviewScreenItems MMI Left Join MinMaxOverviewScreens MMS on MMI.MinMaxOverviewScreenId = MMS.Id Where MMS.ServerId = " & gnServerId & " Order By MMS.Id, MMI.SortOrder", gsConnectionString, 30)

            Do While oDataReader.Read()
                oLine = "Min/Max Overview Screen Item," 'Column 1
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("ScreenName")), """", """""") & ""","     'Column 2
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Title")), """", """""") & ""","     'Column 3
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("MinValue")), """", """""") & ""","     'Column 4
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("MinLabel")), """", """""") & ""","     'Column 5
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("MaxValue")), """", """""") & ""","     'Column 6
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("MaxLabel")), """", """""") & ""","     'Column 7
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Expression")), """", """""") & ""","     'Column 8
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("FormatString")), """", """""") & ""","     'Column 9
                oLine &= ADOSupport.GetCleanBooleanValue(oDataReader("ShowCaption")) & ","  'Column 10
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("InRangeCaption")), """", """""") & ""","     'Column 11
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("InRangeForeColor")), """", """""") & ""","     'Column 12
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("InRangeBackColor")), """", """""") & ""","     'Column 13
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("OutRangeCaption")), """", """""") & ""","     'Column 14
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("OutRangeForeColor")), """", """""") & ""","     'Column 15
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("OutRangeBackColor")), """", """""") & ""","     'Column 16
                oLine &= ADOSupport.GetCleanSingleValue(oDataReader("SortOrder")) 'Column 17
                FileWrite(oLine)
            Loop

        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes one "User Defined Drive Diagnostics Screen Word" line per word, ordered by screen and
    ''' word SortOrder, with the type, label, flags and sort order.
    ''' </summary>
    Private Sub ExportUserDefinedDriveDiagnosticsScreenWords()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting User Defined Drive Diagnostics Words ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select US.Name As ScreenName, UW.Name As WordName, * From UserDefinedDriveDiagnosticsScreenWords UW Left Join UserDefinedDriveDiagnosticsScreens US on UW.UserDefinedDriveDiagnosticsScreenId = US.Id Order By US.Id, UW.SortOrder", gsConnectionString, 30)

            Do While oDataReader.Read()
                oLine = "User Defined Drive Diagnostics Screen Word," 'Column 1
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("ScreenName")), """", """""") & ""","     'Column 2
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("WordName")), """", """""") & ""","     'Column 3
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("Type")) & ","     'Column 4
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("ClientLabel")), """", """""") & ""","     'Column 5
                oLine &= ADOSupport.GetCleanBooleanValue(oDataReader("FillInEmptyValues")) & ","     'Column 6
                oLine &= ADOSupport.GetCleanBooleanValue(oDataReader("Visible")) & "," 'Column 7
                oLine &= ADOSupport.GetCleanSingleValue(oDataReader("SortOrder")) 'Column 8
                FileWrite(oLine)
            Loop

        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes an Info header and then one "Layout Section" line per overview section of the server,
    ''' ordered by screen and section SortOrder. Text fields here are written unquoted.
    ''' </summary>
    Private Sub ExportSections()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Drive Overview Sections ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select O.Id As SectionId, S.Name As ScreenName, O.* From OverviewSections O Join OverviewScreens S On S.Id = O.ScreenId Where O.ServerId = " & gnServerId & " Order By O.ScreenId, O.SortOrder", gsConnectionString, 30)

            oLine = "Info Layout Section," 'Column 1
            oLine &= "Screen Name String,"     'Column 2
            oLine &= "Section Name String,"      'Column 3
            oLine &= "Sort Order Real,"       'Column 4
            oLine &= "Prefix String,"       'Column 5
            oLine &= "Suffix String,"       'Column 6 
            oLine &= "Roll Calibration Boolean,"       'Column 7
            oLine &= "Section Record Id Integer"           'Column 8

            FileWrite(oLine)

            Dim nSectionId As Integer
            Do While oDataReader.Read()
                ' The section's database id goes in column 8. The same ids appear as "Section
                ' Record Id" in the later caption state, value, status, setpoint and sectional
                ' control lines.
                nSectionId = oDataReader("SectionId")

                oLine = "Layout Section," 'Column 1
                oLine &= ADOSupport.GetCleanValue(oDataReader("ScreenName")) & ","     'Column 2
                oLine &= ADOSupport.GetCleanValue(oDataReader("Name")) & ","     'Column 3
                oLine &= ADOSupport.GetCleanSingleValue(oDataReader("SortOrder")) & ","    'Column 4
                oLine &= ADOSupport.GetCleanValue(oDataReader("Prefix")) & ","     'Column 5
                oLine &= ADOSupport.GetCleanValue(oDataReader("Suffix")) & ","     'Column 6
                oLine &= ADOSupport.GetCleanBooleanValue(oDataReader("RollCalibration")) 'Column 7
                oLine &= "," & nSectionId 'Column 8

                FileWrite(oLine)
            Loop

        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes an Info header and then one "Layout Column" line per overview column of the server,
    ''' ordered by screen and column SortOrder, with 15 columns. The last column is the column's
    ''' database id.
    ''' </summary>
    Private Sub ExportColumns()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Drive Overview Columns ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select O.Id as ColumnId, S.Name As ScreenName, O.* From OverviewColumns O Join OverviewScreens S On S.Id = O.ScreenId Where O.ServerId = " & gnServerId & " Order By O.ScreenId, O.SortOrder", gsConnectionString, 30)

            oLine = "Info Layout Column," 'Column 1
            oLine &= "Screen Name String,"     'Column 2
            oLine &= "Column Name String,"      'Column 3
            oLine &= "Units String,"       'Column 4
            oLine &= "FormatString String,"       'Column 5
            oLine &= "Column Type Integer,"       'Column 6
            oLine &= "SortOrder Real,"       'Column 7
            oLine &= "FG Color String,"       'Column 8
            oLine &= "BG Color String,"       'Column 9
            oLine &= "Bargraph Enabled Boolean,"       'Column 10
            oLine &= "Bargraph Min Real,"       'Column 11
            oLine &= "Bargraph Max Real,"       'Column 12
            oLine &= "Roll Calibration Boolean,"       'Column 13
            oLine &= "SPAD Boolean,"       'Column 14
            oLine &= "Column Record Id Integer"           'Column 15

            FileWrite(oLine)

            Dim nColumnId As Integer
            Do While oDataReader.Read()
                nColumnId = oDataReader("ColumnId")
                oLine = "Layout Column," 'Column 1
                oLine &= ADOSupport.GetCleanValue(oDataReader("ScreenName")) & ","        'Column 2
                oLine &= ADOSupport.GetCleanValue(oDataReader("Title")) & ","             'Column 3
                oLine &= ADOSupport.GetCleanValue(oDataReader("Units")) & ","             'Column 4
                Dim sFormatString As String = ADOSupport.GetCleanValue(oDataReader("FormatString"))
                ' Every digit 0 in the format string becomes the letter Z. For example, "0.00" is
                ' written as Z.ZZ. ExportValues, ExportSetpoint and ExportSectionalControl apply
                ' the same replacement.
                oLine &= Replace(sFormatString, "0", "Z") & ","             'Column 5
                Dim nColumnType = ADOSupport.GetCleanIntegerValue(oDataReader("OverviewColumnTypeId"))
                Dim sColumnType As String = ""
                ' A column type not listed here is written as an empty field.
                Select Case nColumnType
                    Case CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.CaptionFeedback)
                        sColumnType = "Caption Feedback"
                    Case CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.ValueFeedback)
                        sColumnType = "Value Feedback"
                    Case CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.CaptionPushbutton)
                        sColumnType = "Caption PB Feedback"
                    Case CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.Setpoint)
                        sColumnType = "Setpoint"
                    Case CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.SectionControl)
                        sColumnType = "Sectional Control"

                End Select
                oLine &= sColumnType & "," 'Column 6
                oLine &= ADOSupport.GetCleanSingleValue(oDataReader("SortOrder")) & ","             'Column 7
                oLine &= """" & ADOSupport.GetCleanValue(oDataReader("ForegroundColor")) & ""","             'Column 8
                oLine &= """" & ADOSupport.GetCleanValue(oDataReader("BackgroundColor")) & ""","             'Column 9
                oLine &= ADOSupport.GetCleanBooleanValue(oDataReader("BargraphEnabled")) & ","             'Column 10
                oLine &= ADOSupport.GetCleanSingleValue(oDataReader("BargraphMin")) & ","             'Column 11
                oLine &= ADOSupport.GetCleanSingleValue(oDataReader("BargraphMax")) & ","             'Column 12
                oLine &= ADOSupport.GetCleanBooleanValue(oDataReader("RollCalibration")) & ","             'Column 13
                oLine &= ADOSupport.GetCleanBooleanValue(oDataReader("SPAD"))             'Column 14
                oLine &= "," & nColumnId 'Column 15

                FileWrite(oLine)
            Loop

        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes an Info header and then one "Layout Caption Control State" line per state of the
    ''' listed column types, ordered by screen, section, column and state Index. Each line ends with
    ''' the section and column record ids.
    ''' </summary>
    Private Sub ExportCaptionControlStates()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Drive Overview Caption Control States ...")
            Dim sSQL As String = ""
            sSQL &= "Select OSect.Id As SectionId, OCol.Id As ColumnId, OScreen.Name As ScreenName, OSect.Name As SectionName, OCol.Title, OS.* from OverviewStatuses OS "
            sSQL &= "Join OverviewColumns OCol On OCol.Id = OS.ColumnId "
            sSQL &= "Join OverviewSections OSect On OSect.Id = OS.SectionId "
            sSQL &= "Join OverviewScreens OScreen On OScreen.Id = OSect.ScreenId "
            ' Only columns whose OverviewColumnTypeId is 1 or 3 are included, and states are
            ' limited to this server.
            sSQL &= "Where OS.ServerId = " & gnServerId & " And OCol.OverviewColumnTypeId In (1, 3) "
            sSQL &= "Order By OScreen.Id, OS.SectionId, OS.ColumnId, OS.[Index]"
            oDataReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)

            oLine = "Info Layout Caption Control State," 'Column 1
            oLine &= "Screen Name String,"     'Column 2
            oLine &= "Section Name String,"     'Column 3
            oLine &= "Title String,"     'Column 4
            oLine &= "Index Integer,"     'Column 5
            oLine &= "Caption String,"     'Column 6
            oLine &= "Foreground Color String,"     'Column 7
            oLine &= "Background Color String,"     'Column 8
            oLine &= "Expression String,"     'Column 9
            oLine &= "Section Record Id Integer,"     'Column 10
            oLine &= "Column Record Id Integer"     'Column 11

            FileWrite(oLine)

            Dim nUsedSectionId As Integer
            Dim nUsedColumnId As Integer
            Do While oDataReader.Read()
                nUsedSectionId = oDataReader("SectionId")
                nUsedColumnId = oDataReader("ColumnId")

                oLine = "Layout Caption Control State," 'Column 1
                oLine &= ADOSupport.GetCleanValue(oDataReader("ScreenName")) & ","             'Column 2
                oLine &= ADOSupport.GetCleanValue(oDataReader("SectionName")) & ","             'Column 3
                oLine &= ADOSupport.GetCleanValue(oDataReader("Title")) & ","             'Column 4
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("Index")) & ","           'Column 5
                oLine &= ADOSupport.GetCleanValue(oDataReader("Caption")) & ","          'Column 6
                oLine &= """" & ADOSupport.GetCleanValue(oDataReader("ForegroundColor")) & ""","          'Column 7
                oLine &= """" & ADOSupport.GetCleanValue(oDataReader("BackgroundColor")) & ""","          'Column 8
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Expression")), """", """""") & """"          'Column 9
                oLine &= "," & nUsedSectionId 'Column 10
                oLine &= "," & nUsedColumnId 'Column 11

                FileWrite(oLine)
            Loop
        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes an Info header and then one "Layout Value" line per section and column cell of column
    ''' type 2. Each line carries the expressions, units, the format string with 0 replaced by Z,
    ''' and the record ids.
    ''' </summary>
    Private Sub ExportValues()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Drive Overview Feedback Values ...")
            Dim sSQL As String = ""
            sSQL &= "Select OSect.Id As SectionId, OCol.Id As ColumnId, OScreen.Name As ScreenName, OSect.Name As SectionName, OCol.Title, OS.* from OverviewSectionVColumn OS "
            sSQL &= "Join OverviewColumns OCol On OCol.Id = OS.ColumnId "
            sSQL &= "Join OverviewSections OSect On OSect.Id = OS.SectionId "
            sSQL &= "Join OverviewScreens OScreen On OScreen.Id = OSect.ScreenId "
            sSQL &= "Where OScreen.ServerId = " & gnServerId & " And OCol.OverviewColumnTypeId In (2) "
            sSQL &= "Order By OScreen.Id, OS.SectionId, OS.ColumnId"
            oDataReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)

            oLine = "Info Layout Value," 'Column 1
            oLine &= "Screen Name String,"     'Column 2
            oLine &= "Section Name String,"     'Column 3
            oLine &= "Title String,"     'Column 4
            oLine &= "Expression String,"     'Column 5
            oLine &= "Setpoint Expression String,"     'Column 6
            oLine &= "Units String,"     'Column 7
            oLine &= "FormatString String,"          'Column 8
            oLine &= "Section Record Id Integer,"    'Column 9
            oLine &= "Column Record Id Integer"    'Column 10

            FileWrite(oLine)

            Dim nUsedSectionId As Integer
            Dim nUsedColumnId As Integer
            Do While oDataReader.Read()
                nUsedSectionId = oDataReader("SectionId")
                nUsedColumnId = oDataReader("ColumnId")

                oLine = "Layout Value," 'Column 1
                oLine &= ADOSupport.GetCleanValue(oDataReader("ScreenName")) & ","             'Column 2
                oLine &= ADOSupport.GetCleanValue(oDataReader("SectionName")) & ","             'Column 3
                oLine &= ADOSupport.GetCleanValue(oDataReader("Title")) & ","             'Column 4
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Expression")), """", """""") & ""","           'Column 5
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("SetpointExpression")), """", """""") & ""","           'Column 6
                oLine &= ADOSupport.GetCleanValue(oDataReader("Units")) & ","         'Column 7
                oLine &= Replace(ADOSupport.GetCleanValue(oDataReader("FormatString")), "0", "Z")          'Column 8
                oLine &= "," & nUsedSectionId  'Column 9
                oLine &= "," & nUsedColumnId 'Column 10

                FileWrite(oLine)
            Loop
        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes an Info header and then one "Layout Caption Status" line per drive-info row of column
    ''' type 3. Each line has the fault type name, 30 register fields, an optional user-defined
    ''' diagnostics screen name and the record ids.
    ''' </summary>
    Private Sub ExportCaptionStatus()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Drive Overview Caption Statuses ...")
            Dim sSQL As String = ""
            sSQL &= "Select OSect.Id As SectionId, OCol.Id As ColumnId, OScreen.Name As ScreenName, OSect.Name As SectionName, OCol.Title, OS.* from OverviewDriveInfo OS "
            sSQL &= "Join OverviewColumns OCol On OCol.Id = OS.ColumnId "
            sSQL &= "Join OverviewSections OSect On OSect.Id = OS.SectionId "
            sSQL &= "Join OverviewScreens OScreen On OScreen.Id = OSect.ScreenId "
            sSQL &= "Where OScreen.ServerId = " & gnServerId & " And OCol.OverviewColumnTypeId In (3) "
            sSQL &= "Order By OScreen.Id, OS.SectionId, OS.ColumnId"
            oDataReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)

            oLine = "Info Layout Caption Status," 'Column 1
            oLine &= "Screen Name String,"     'Column 2
            oLine &= "Section Name String,"     'Column 3
            oLine &= "Title String,"     'Column 4
            oLine &= "Fault Type Integer,"     'Column 5
            ' The header lists Register 1 to Register 30 in order, matching the 30 register fields
            ' written for each row.
            For nIndex As Integer = 1 To 30
                oLine &= "Register " & nIndex & ","
            Next
            oLine &= "User Defined Drive Diagnostics Screen Name String,"
            oLine &= "Section Record Id Integer,"
            oLine &= "Column Record Id Integer"

            FileWrite(oLine)

            Do While oDataReader.Read()
                Dim nUsedSectionId As Integer = oDataReader("SectionId")
                Dim nUsedColumnId As Integer = oDataReader("ColumnId")
                oLine = "Layout Caption Status," 'Column 1
                oLine &= ADOSupport.GetCleanValue(oDataReader("ScreenName")) & ","          'Column 2
                oLine &= ADOSupport.GetCleanValue(oDataReader("SectionName")) & ","          'Column 3
                oLine &= ADOSupport.GetCleanValue(oDataReader("Title")) & ","          'Column 4
                Dim sFaultType As String = "Unknown"
                Dim nFaultType = ADOSupport.GetCleanIDValue(oDataReader("FaultType"))
                ' The stored fault type id is mapped to a display name. An unlisted id stays
                ' "Unknown", and the two custom types are written as an empty field.
                Select Case nFaultType
                    Case DriveType.DriveTypeEnum.DTE_None
                        sFaultType = "None"
                    Case DriveType.DriveTypeEnum.DTE_Events
                        sFaultType = "Events"
                    Case DriveType.DriveTypeEnum.DTE_ACS800_Standard
                        sFaultType = "ACS800 - Standard"
                    Case DriveType.DriveTypeEnum.DTE_DCS800
                        sFaultType = "DCS800"
                    Case DriveType.DriveTypeEnum.DTE_ACS800_Systems
                        sFaultType = "ACS800 - Systems"
                    Case DriveType.DriveTypeEnum.DTE_DotNet_Custom
                        sFaultType = ".Net Custom"
                    Case DriveType.DriveTypeEnum.DTE_Gpp4card
                        sFaultType = "GPP 4 Card Set"
                    Case DriveType.DriveTypeEnum.DTE_GV3000
                        sFaultType = "GV 3000"
                    Case DriveType.DriveTypeEnum.DTE_SD3000Nonregen
                        sFaultType = "SD3000 Non-Regenerative"
                    Case DriveType.DriveTypeEnum.DTE_SD3000Regen
                        sFaultType = "SD3000 Regenerative"
                    Case DriveType.DriveTypeEnum.DTE_Custom
                        sFaultType = ""
                    Case DriveType.DriveTypeEnum.DTE_CustomVScript
                        sFaultType = ""
                    Case DriveType.DriveTypeEnum.DTE_ACS800_SystemsNoCurrentFeedback
                        sFaultType = "ACS800 - Systems With Control And Status Words"
                    Case DriveType.DriveTypeEnum.DTE_SA3000
                        sFaultType = "SA 3000"
                    Case DriveType.DriveTypeEnum.DTE_SA3000_Parallel2
                        sFaultType = "SA 3000 Parallel 2"
                    Case DriveType.DriveTypeEnum.DTE_PowerFlex700S
                        sFaultType = "PowerFlex 700S"
                    Case DriveType.DriveTypeEnum.DTE_PowerFlex700SII
                        sFaultType = "PowerFlex 700SII"
                    Case DriveType.DriveTypeEnum.DTE_PowerFlex700VC
                        sFaultType = "PowerFlex 700VC"
                    Case DriveType.DriveTypeEnum.DTE_PowerFlex755
                        sFaultType = "PowerFlex 755"
                    Case DriveType.DriveTypeEnum.DTE_SA3000_Parallel1
                        sFaultType = "SA 3000 Parallel 1"
                    Case DriveType.DriveTypeEnum.DTE_SA3000_Parallel3
                        sFaultType = "SA 3000 Parallel 3"
                    Case DriveType.DriveTypeEnum.DTE_SB3000_Parallel1
                        sFaultType = "SB 3000 Parallel 1"
                    Case DriveType.DriveTypeEnum.DTE_SB3000_Parallel2
                        sFaultType = "SB 3000 Parallel 2"
                    Case DriveType.DriveTypeEnum.DTE_SB3000_Parallel3
                        sFaultType = "SB 3000 Parallel 3"
                    Case DriveType.DriveTypeEnum.DTE_SD3000_PlusNonregen
                        sFaultType = "SD3000 Plus Non-Regenerative"
                    Case DriveType.DriveTypeEnum.DTE_SD3000_PlusRegen
                        sFaultType = "SD3000 Plus Regenerative"
                    Case DriveType.DriveTypeEnum.DTE_FP3000
                        sFaultType = "FP 3000"
                    Case DriveType.DriveTypeEnum.DTE_SigmaCustom
                        sFaultType = "SIGMA Custom"
                    Case DriveType.DriveTypeEnum.DTE_ACS800_Supply
                        sFaultType = "ACS800 - Supply"
                    Case DriveType.DriveTypeEnum.DTE_GE_Vacon_LV7000_Drive
                        sFaultType = "GE Vacon LV 7000 Drive"
                    Case DriveType.DriveTypeEnum.DTE_GE_Vacon_LV7000_Source
                        sFaultType = "GE Vacon LV 7000 Source"
                    Case DriveType.DriveTypeEnum.DTE_PowerFlex700ADC
                        sFaultType = "Power Flex 700 DC"
                    Case DriveType.DriveTypeEnum.DTE_UserDefined
                        sFaultType = "User Defined"
                End Select
                oLine &= sFaultType & "," 'Column 5
                For nIndex As Integer = 1 To 30
                    ' Reads columns Register1 to Register30 by building each name. Every value is
                    ' quoted and escaped and followed by a comma, so the fields after it start
                    ' right after the 30th comma.
                    oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Register" & nIndex)), """", """""") & """"
                    oLine &= ","
                Next
                ' Only a "User Defined" fault type writes its diagnostics screen name. Other types
                ' leave that field empty, which keeps the column count the same.
                If sFaultType = "User Defined" Then
                    oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("UserDefinedDriveDiagnosticsScreenName")), """", """""") & """"
                Else
                    oLine &= ""
                End If
                oLine &= "," & nUsedSectionId
                oLine &= "," & nUsedColumnId

                FileWrite(oLine)
            Loop
        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes an Info header and then one "Layout Setpoint" line per drive-info row of column type
    ''' 4. The extra join to OverviewSectionVColumn supplies the expression, setpoint expression,
    ''' units and format string for the same section and column.
    ''' </summary>
    Private Sub ExportSetpoint()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Drive Overview Setpoints ...")
            Dim sSQL As String = ""
            sSQL &= "Select OSect.Id As SectionId, OCol.Id As ColumnId, OScreen.Name As ScreenName, OSect.Name As SectionName, OCol.Title, OVC.*, OS.* from OverviewDriveInfo OS "
            sSQL &= "Join OverviewColumns OCol On OCol.Id = OS.ColumnId "
            sSQL &= "Join OverviewSections OSect On OSect.Id = OS.SectionId "
            sSQL &= "Join OverviewScreens OScreen On OScreen.Id = OSect.ScreenId "
            sSQL &= "Join OverviewSectionVColumn OVC On OVC.SectionId = OSect.Id And OVC.ColumnId = OCol.Id "
            sSQL &= "Where OScreen.ServerId = " & gnServerId & " And OCol.OverviewColumnTypeId In (4) "
            sSQL &= "Order By OScreen.Id, OS.SectionId, OS.ColumnId"
            oDataReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)

            oLine = "Info Layout Setpoint," 'Column 1
            oLine &= "Screen Name String,"     'Column 2
            oLine &= "Section Name String,"     'Column 3
            oLine &= "Title String,"     'Column 4
            oLine &= "Expression String,"     'Column 5
            oLine &= "Setpoint Expression String,"     'Column 6
            oLine &= "Register 1 (Download Bit) String,"     'Column 7
            oLine &= "Register 2 (Ack Bit) String,"     'Column 8
            oLine &= "Register 3 (Setpoint Min) String,"     'Column 9
            oLine &= "Register 4 (Setpoint Max) String,"     'Column 10
            oLine &= "Register 5 String (Text 1),"     'Column 11
            oLine &= "Register 6 (Text 2) String,"     'Column 12
            oLine &= "Register 7 (Large Increment) String,"     'Column 13
            oLine &= "Register 8 (Small Increment) String,"     'Column 14
            oLine &= "Register 9 (Small Decrement) String,"     'Column 15
            oLine &= "Register 10 (Large Decrement) String,"     'Column 16
            oLine &= "Units String,"     'Column 17
            oLine &= "FormatString String,"          'Column 18
            ' The header puts Register 12 before Register 11, matching the order in which the row
            ' values are written below.
            oLine &= "Register 12 (Database Storage) String/Boolean,"  'Column 19
            oLine &= "Register 11 (Controller Value) String,"     'Column 20
            oLine &= "Register 13 (FG Color) String,"     'Column 21
            oLine &= "Register 14 (BG Color) String,"     'Column 22
            oLine &= "Section Record Id Integer,"    'Column 23
            oLine &= "Column Record Id Integer"    'Column 24

            FileWrite(oLine)

            Dim nUsedSectionId As Integer
            Dim nUsedColumnId As Integer
            Do While oDataReader.Read()
                nUsedSectionId = oDataReader("SectionId")
                nUsedColumnId = oDataReader("ColumnId")

                oLine = "Layout Setpoint," 'Column 1
                oLine &= ADOSupport.GetCleanValue(oDataReader("ScreenName")) & ","             'Column 2
                oLine &= ADOSupport.GetCleanValue(oDataReader("SectionName")) & ","             'Column 3
                oLine &= ADOSupport.GetCleanValue(oDataReader("Title")) & ","             'Column 4
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Expression")), """", """""") & ""","          'Column 5
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("SetpointExpression")), """", """""") & ""","          'Column 6
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register1")) & ","           'Column 7
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register2")) & ","           'Column 8
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register3")) & ","           'Column 9
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register4")) & ","           'Column 10
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Register5")), """", """""") & ""","           'Column 11
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Register6")), """", """""") & ""","           'Column 12
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register7")) & ","           'Column 13
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register8")) & ","           'Column 14
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register9")) & ","           'Column 15
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register10")) & ","           'Column 16
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Units")), """", """""") & ""","           'Column 17
                oLine &= Replace(ADOSupport.GetCleanValue(oDataReader("FormatString")), "0", "Z") & ","          'Column 18
                ' Register12 is stored as text. Only the exact value "1" counts as True, and
                ' anything else, including an empty value, is written as False.
                Dim bDatabaseStorage As Boolean = ADOSupport.GetCleanValue(oDataReader("Register12")) = "1"
                oLine &= ADOSupport.GetCleanBooleanValue(bDatabaseStorage) & "," 'Column 19
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register11")) & ","          'Column 20
                oLine &= """" & ADOSupport.GetCleanValue(oDataReader("Register13")) & ""","          'Column 21
                oLine &= """" & ADOSupport.GetCleanValue(oDataReader("Register14")) & """"          'Column 22
                oLine &= "," & nUsedSectionId 'Column 23
                oLine &= "," & nUsedColumnId 'Column 24

                FileWrite(oLine)
            Loop
        Catch oException As Exception
            Log(oException.ToString)
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes an Info header and then one "Layout Sectional Control" line per drive-info row of
    ''' column type 5. Registers 1 to 15 are written unquoted, followed by the units, the format
    ''' string with 0 replaced by Z, and the record ids.
    ''' </summary>
    Private Sub ExportSectionalControl()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Drive Overview Sectional Control ...")
            Dim sSQL As String = ""
            sSQL &= "Select OSect.Id As SectionId, OCol.Id As ColumnId, OScreen.Name As ScreenName, OSect.Name As SectionName, OCol.Title, OVC.*, OS.* from OverviewDriveInfo OS "
            sSQL &= "Join OverviewColumns OCol On OCol.Id = OS.ColumnId "
            sSQL &= "Join OverviewSections OSect On OSect.Id = OS.SectionId "
            sSQL &= "Join OverviewScreens OScreen On OScreen.Id = OSect.ScreenId "
            sSQL &= "Join OverviewSectionVColumn OVC On OVC.SectionId = OSect.Id And OVC.ColumnId = OCol.Id "
            sSQL &= "Where OScreen.ServerId = " & gnServerId & " And OCol.OverviewColumnTypeId In (5) "
            sSQL &= "Order By OScreen.Id, OS.SectionId, OS.ColumnId"
            oDataReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)

            oLine = "Info Layout Sectional Control," 'Column 1
            oLine &= "Screen Name String,"     'Column 2
            oLine &= "Section Name String,"     'Column 3
            oLine &= "Title String,"     'Column 4
            oLine &= "Register 1 (Group) String,"     'Column 5
            oLine &= "Register 2 (Value to PLC) String,"     'Column 6
            oLine &= "Register 3 (Download Bit) String,"     'Column 7
            oLine &= "Register 4 (Setpoint Min) String,"     'Column 8
            oLine &= "Register 5 (Setpoint Max) String,"     'Column 9
            oLine &= "Register 6 (Control Type) String,"     'Column 10
            oLine &= "Register 7 (Increase Bit) String,"          'Column 11
            oLine &= "Register 8 (Decrease Bit) String,"     'Column 12
            oLine &= "Register 9 (PB Variable 1) String,"     'Column 13
            oLine &= "Register 10 (PB Variable 2) String,"     'Column 14
            oLine &= "Register 11 (PB Variable 3) String,"     'Column 15
            oLine &= "Register 12 (PB Variable 4) String,"     'Column 16
            oLine &= "Register 13 (PB Variable 5) String,"     'Column 17
            oLine &= "Register 14 (Actual Feedback) String,"     'Column 18
            oLine &= "Register 15 (Setpoint Feedback) String,"     'Column 19
            oLine &= "Units String,"     'Column 20
            oLine &= "FormatString String,"          'Column 21
            oLine &= "Section Record Id Integer,"    'Column 22
            oLine &= "Column Record Id Integer"    'Column 23

            FileWrite(oLine)

            Dim nUsedSectionId As Integer
            Dim nUsedColumnId As Integer
            Do While oDataReader.Read()
                nUsedSectionId = oDataReader("SectionId")
                nUsedColumnId = oDataReader("ColumnId")

                oLine = "Layout Sectional Control," 'Column 1
                oLine &= ADOSupport.GetCleanValue(oDataReader("ScreenName")) & ","             'Column 2
                oLine &= ADOSupport.GetCleanValue(oDataReader("SectionName")) & ","             'Column 3
                oLine &= ADOSupport.GetCleanValue(oDataReader("Title")) & ","             'Column 4
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register1")) & ","           'Column 5
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register2")) & ","           'Column 6
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register3")) & ","           'Column 7
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register4")) & ","           'Column 8
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register5")) & ","           'Column 9
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register6")) & ","           'Column 10
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register7")) & ","           'Column 11
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register8")) & ","          'Column 12
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register9")) & ","          'Column 13
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register10")) & ","          'Column 14
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register11")) & ","          'Column 15
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register12")) & ","          'Column 16
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register13")) & ","          'Column 17
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register14")) & ","          'Column 18
                oLine &= ADOSupport.GetCleanValue(oDataReader("Register15")) & ","          'Column 19
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Units")), """", """""") & ""","           'Column 20
                oLine &= Replace(ADOSupport.GetCleanValue(oDataReader("FormatString")), "0", "Z")          'Column 21
                oLine &= "," & nUsedSectionId 'Column 22
                oLine &= "," & nUsedColumnId 'Column 23

                FileWrite(oLine)
            Loop
        Catch oException As Exception
            Log(oException.ToString)
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes an Info header and then one line per feedback state of the column type 5 cells. Rows
    ''' are ordered by screen, section, column, pushbutton (OtherId) and state Index.
    ''' </summary>
    Private Sub ExportSectionalControlFeedbackStates()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Drive Overview Sectional Control Feedback States ...")
            Dim sSQL As String = ""
            sSQL &= "Select OSect.Id As SectionId, OCol.Id As ColumnId, OScreen.Name As ScreenName, OSect.Name As SectionName, OCol.Title, OS.* from OverviewStatuses OS "
            sSQL &= "Join OverviewColumns OCol On OCol.Id = OS.ColumnId "
            sSQL &= "Join OverviewSections OSect On OSect.Id = OS.SectionId "
            sSQL &= "Join OverviewScreens OScreen On OScreen.Id = OSect.ScreenId "
            sSQL &= "Where OS.ServerId = " & gnServerId & " And OCol.OverviewColumnTypeId In (5) "
            sSQL &= "Order By OScreen.Id, OS.SectionId, OS.ColumnId, OS.OtherId, OS.[Index]"
            oDataReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)

            oLine = "Info Layout Sectional Control Feedback State," 'Column 1
            oLine &= "Screen Name String,"     'Column 2
            oLine &= "Section Name String,"     'Column 3
            oLine &= "Title String,"     'Column 4
            oLine &= "PB Integer,"     'Column 5
            oLine &= "Index Integer,"     'Column 6
            oLine &= "Caption String,"     'Column 7
            oLine &= "Foreground Color String,"     'Column 8
            oLine &= "Background Color String,"     'Column 9
            oLine &= "Expression String,"     'Column 10
            oLine &= "Section Record Id Integer,"     'Column 11
            oLine &= "Column Record Id Integer"     'Column 12

            FileWrite(oLine)

            Dim nUsedSectionId As Integer
            Dim nUsedColumnId As Integer
            Do While oDataReader.Read()
                nUsedSectionId = oDataReader("SectionId")
                nUsedColumnId = oDataReader("ColumnId")

                oLine = "Layout Sectional Control Feedback State," 'Column 1
                oLine &= ADOSupport.GetCleanValue(oDataReader("ScreenName")) & ","             'Column 2
                oLine &= ADOSupport.GetCleanValue(oDataReader("SectionName")) & ","             'Column 3
                oLine &= ADOSupport.GetCleanValue(oDataReader("Title")) & ","             'Column 4
                ' The addition runs before the concatenation, so the zero-based OtherId becomes a
                ' one-based label. For example, OtherId 0 is written as PB1, and OtherId 4 as PB5.
                oLine &= "PB" & ADOSupport.GetCleanIntegerValue(oDataReader("OtherId")) + 1 & ","    'Column 5
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("Index")) & ","           'Column 6
                oLine &= ADOSupport.GetCleanValue(oDataReader("Caption")) & ","          'Column 7
                oLine &= """" & ADOSupport.GetCleanValue(oDataReader("ForegroundColor")) & ""","          'Column 8
                oLine &= """" & ADOSupport.GetCleanValue(oDataReader("BackgroundColor")) & ""","          'Column 9
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Expression")), """", """""") & """"          'Column 10
                oLine &= "," & nUsedSectionId 'Column 11
                oLine &= "," & nUsedColumnId 'Column 12

                FileWrite(oLine)
            Loop
        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes the screen lines before the item lines that refer to screens by name.
    ''' </summary>
    Private Sub ExportFeedbackValuesOverview()
        ExportFeedbackValueOverviewScreens()
        ExportFeedbackValueOverviewItems()
    End Sub

    Private Sub ExportMinMaxOverview()
        ExportMinMaxOverviewScreens()
        ExportMinMaxOverviewItems()
    End Sub

    ''' <summary>
    ''' Writes the screens, then their words, then the words' layout entries.
    ''' </summary>
    Private Sub ExportUserDefinedDriveDiagnostics()
        ExportUserDefinedDriveDiagnosticsScreens()
        ExportUserDefinedDriveDiagnosticsScreenWords()
        ExportUserDefinedDriveDiagnosticsWordLayouts()
    End Sub

    ''' <summary>
    ''' Runs the drive overview exporters in order: screens, sections and columns first, then the
    ''' detail lines that name them and carry their record ids.
    ''' </summary>
    Private Sub ExportDriveOverview()
        ExportScreens()
        ExportSections()
        ExportColumns()
        ExportCaptionControlStates()
        ExportValues()
        ExportCaptionStatus()
        ExportSetpoint()
        ExportSectionalControl()
        ExportSectionalControlFeedbackStates()
    End Sub

    ''' <summary>
    ''' Writes the permissive screens first, then each screen's permissive tree with its states.
    ''' </summary>
    Private Sub ExportPermissives()
        ExportPermissivesScreens()
        ExportPermissivesPerms()
        ExportPermissivesStates()
    End Sub

    ''' <summary>
    ''' Writes one "User Right" line per right of the server: the quoted name and its integer bit.
    ''' </summary>
    Private Sub ExportUserRights()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting User Rights ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select * From UserRights Where ServerId = " & gnServerId, gsConnectionString, 30)

            Do While oDataReader.Read()
                oLine = "User Right,"
                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("Name")), """", """""") & ""","
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("Bit"))

                FileWrite(oLine)
            Loop

        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one "User" line per user of the server: the quoted user name, the integer rights
    ''' bitmask, and the stored password hash exactly as held in the column, unquoted.
    ''' </summary>
    Private Sub ExportUsers()
        Dim oDataReader As SqlClient.SqlDataReader = Nothing
        Dim oLine As String

        Try
            Log("Exporting Users ...")

            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select * From Users Where ServerId = " & gnServerId, gsConnectionString, 30)

            Do While oDataReader.Read()
                oLine = "User,"

                oLine &= """" & Replace(ADOSupport.GetCleanValue(oDataReader("UserName")), """", """""") & ""","                     'Column 2
                oLine &= ADOSupport.GetCleanIntegerValue(oDataReader("RightsBitmask")) & ","          'Column 3
                oLine &= ADOSupport.GetCleanValue(oDataReader("PasswordHash"))                      'Column 4

                FileWrite(oLine)
            Loop

        Catch oException As Exception
        Finally
            If oDataReader Is Nothing = False AndAlso oDataReader.IsClosed = False Then
                oDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rights are written before the users whose bitmasks refer to them.
    ''' </summary>
    Private Sub ExportUserInfo()
        ExportUserRights()
        ExportUsers()
    End Sub

    ''' <summary>
    ''' Writes the whole export in a fixed section order. Each checked section is written, and
    ''' ExportGroups runs in every export between messages and tags.
    ''' </summary>
    Private Sub ExportFile()
        ' This is the first FileWrite of a run, so it replaces any previous file content, and the
        ' version record always opens the export.
        FileWrite("Editor Version,4")

        If chkUserDefinedDriveDiagnostics.Checked = True Then
            ExportUserDefinedDriveDiagnostics()
        End If

        If chkTrends.Checked = True Then
            ExportTrends()
        End If

        If chkEventCategories.Checked = True Then
            ExportEventCategories()
        End If

        If chkMessages.Checked = True Then
            ExportMessages()
        End If
        ' This call is not behind a checkbox, because ExportTags needs oGroupList filled in this
        ' run. Whether group lines are written is decided inside ExportGroups by chkGroups.
        ExportGroups()

        If chkTags.Checked = True Then
            ExportTags()
        End If

        If chkUsers.Checked = True Then
            ExportUserInfo()
        End If

        If chkDriveOverview.Checked = True Then
            ExportDriveOverview()
        End If

        If chkPermissives.Checked = True Then
            ExportPermissives()
        End If

        If chkMinMaxOverview.Checked = True Then
            ExportMinMaxOverview()
        End If

        If chkFeedbackOverviews.Checked = True Then
            ExportFeedbackValuesOverview()
        End If
    End Sub

    ''' <summary>
    ''' Refuses an empty file name. Otherwise it marks the next write as a fresh file, runs the
    ''' export, and logs the start and end times around it.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        If txtFileName.Text = "" Then
            MsgBox("Export file can't be blank.")
        Else
            Log("Export file '" & txtFileName.Text & "' started at " & Format(Now, "HH:mm:ss"))

            ' Resetting the flag here makes each export overwrite the target file instead of
            ' appending to the previous run.
            bNewFile = True
            ExportFile()

            Log("Export complete at " & Format(Now, "HH:mm:ss"))
        End If
    End Sub

    ''' <summary>
    ''' The four Update and Fix calls run first, before any setting is read. The file path and the
    ''' checkbox states are then restored from the per-user registry, and finally the Enabled-column
    ''' check and Interfaces.xml loading are done once for the life of the form.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateUserDefinedDriveDiagnosticsDatabase()
        UpdateMinMaxOverviewDatabase()
        UpdateScreenSortOrder()
        FixDriveInfoLengthColumn()

        ' Falls back to a fixed default path when no file has been saved yet.
        txtFileName.Text = RegistryFunctions.GetUserRegistryValue("UHMI\Editor\GenericFullExport", "File", "C:\A.csv", False)

        ' Each checkbox is on only when its stored value is "1". Tags and Drive Overview default
        ' to on, and every other section defaults to off.
        chkTags.Checked = IIf(RegistryFunctions.GetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkTags", "1", False) = "1", True, False)
        chkGroups.Checked = IIf(RegistryFunctions.GetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkGroups", "0", False) = "1", True, False)
        chkDriveOverview.Checked = IIf(RegistryFunctions.GetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkDriveOverview", "1", False) = "1", True, False)
        chkTrends.Checked = IIf(RegistryFunctions.GetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkTrends", "0", False) = "1", True, False)
        chkEventCategories.Checked = IIf(RegistryFunctions.GetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkEventCategories", "0", False) = "1", True, False)
        chkPermissives.Checked = IIf(RegistryFunctions.GetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkPermissives", "0", False) = "1", True, False)
        chkUsers.Checked = IIf(RegistryFunctions.GetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkUsers", "0", False) = "1", True, False)
        chkMessages.Checked = IIf(RegistryFunctions.GetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkMessages", "0", False) = "1", True, False)
        chkUserDefinedDriveDiagnostics.Checked = IIf(RegistryFunctions.GetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkUserDefinedDriveDiagnostics", "0", False) = "1", True, False)
        chkMinMaxOverview.Checked = IIf(RegistryFunctions.GetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkMinMaxOverview", "0", False) = "1", True, False)
        chkFeedbackOverviews.Checked = IIf(RegistryFunctions.GetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkFeedbackOverviews", "0", False) = "1", True, False)

        ' Both must finish before any export. ExportMessages reads m_bIncludesEnabled, and
        ' GetAdditionalInfo reads oInterfaces.
        IncludesColumn()
        LoadInterfaces()
    End Sub

    ''' <summary>
    ''' Saves each checkbox as 1 or 0 and the file path under the same registry key that _Load
    ''' reads, so the next opening of the form restores them.
    ''' </summary>
    Private Sub _HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.HandleDestroyed
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkTags", IIf(chkTags.Checked, 1, 0))
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkGroups", IIf(chkGroups.Checked, 1, 0))
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkDriveOverview", IIf(chkDriveOverview.Checked, 1, 0))
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkTrends", IIf(chkTrends.Checked, 1, 0))
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkEventCategories", IIf(chkEventCategories.Checked, 1, 0))
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkPermissives", IIf(chkPermissives.Checked, 1, 0))
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkUsers", IIf(chkUsers.Checked, 1, 0))
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkMessages", IIf(chkMessages.Checked, 1, 0))
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkUserDefinedDriveDiagnostics", IIf(chkUserDefinedDriveDiagnostics.Checked, 1, 0))
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkMinMaxOverview", IIf(chkMinMaxOverview.Checked, 1, 0))
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\GenericFullExport", "chkFeedbackOverviews", IIf(chkFeedbackOverviews.Checked, 1, 0))
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\GenericFullExport", "File", txtFileName.Text)
    End Sub
End Class
