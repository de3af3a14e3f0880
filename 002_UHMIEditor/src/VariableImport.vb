' Builds an in-memory table of imported tags (oVariables, keyed by tag name, plus a lower-cased
' twin) from three sources: rack and variable tables read through OLE DB, a record-typed CSV whose
' 'tag' rows can point at structured data types described in an XML file, and a column-based
' generic CSV. Each loader matches rows against the caller's ImportMessageInfo list by network or
' message name, then works out each tag's message id, data type, byte offset and bit offset. The
' structured path walks data-type members recursively, aligning offsets and inserting group rows
' into the Variables table as it goes. The CSV loaders rely on their pre-scan running first: the
' pre-scan sets nCSVLineCount for the progress text and marks referenced messages through bInFile,
' which the loaders then require. Database work goes through ExecuteSQL/ExecuteSQLWithReturn with
' gsConnectionString and is filtered by gnServerId.
Imports System.Collections.Generic
Imports System.Text
Imports System.Data.OleDb
Imports FendaToCommon.Constants
Imports FendaToCommon.RegistryFunctions
Imports FendaToCommon.ADOSupport
Imports System.IO
Imports UHMIEditor.UHMIEditorGlobal
Imports FendaToCommon

''' <summary>
''' Module-level fields carry state between calls: the result dictionaries, the cached lookups
''' (groups, event categories, abbreviations, aliases, predefined types) and the tally of over-long
''' names.
''' </summary>
Public Module VariableImport
    ''' <summary>
    ''' One message the caller wants tags imported into. The loaders read nId, nMessageType,
    ''' sNetwork, sTagName and bRead, and fill in nItemByteSize, sDataType and bInFile while
    ''' parsing.
    ''' </summary>
    Public Class ImportMessageInfo
        Public nId As Integer
        ''' <summary>
        ''' Byte size of one element of the message's array, set from the bracketed type in a 'tag'
        ''' row (real/dint 4, int 2, sint 1). The post-pass of LoadCSVFile multiplies it by a tag's
        ''' nArrayOffset; it stays 0 when no such row was read.
        ''' </summary>
        Public nItemByteSize As Integer
        Public nMessageType As MessageTypeEnum
        ''' <summary>
        ''' Compared case-insensitively with each variable's network in LoadSLC to decide which
        ''' message a variable belongs to.
        ''' </summary>
        Public sNetwork As String
        ''' <summary>
        ''' Lower-cased element type taken from a 'tag' row, e.g. "dint" from "dint[100]". The
        ''' post-pass copies it to tags whose own sDataType stayed empty.
        ''' </summary>
        Public sDataType As String
        ''' <summary>
        ''' Name compared case-insensitively with the message column of CSV rows: column 2 in both
        ''' CSV formats, and the part before "[" or "." of an alias address.
        ''' </summary>
        Public sTagName As String
        ''' <summary>
        ''' True writes the computed length to InputSize and leaves the output bit clear in nFlags.
        ''' False writes OutputSize and adds 2^nOutputBitNumber to each tag's nFlags.
        ''' </summary>
        Public bRead As Boolean = True
        ''' <summary>
        ''' Set by PreScanCSVFile and PreScanGenericCSVFile when the file references this message.
        ''' Alias rows in LoadCSVFile and every row in LoadGenericCSVFile ignore messages where it
        ''' is still False.
        ''' </summary>
        Public bInFile As Boolean = False
    End Class
    ''' <summary>
    ''' One imported tag. Each loader fills only the fields its source provides and stores the
    ''' object in oVariables under sName.
    ''' </summary>
    Public Class Variable
        Public sName As String
        ''' <summary>
        ''' Id of the owning message. LoadGenericCSVFile uses -1 to mean that no imported message
        ''' matched, and then drops the row.
        ''' </summary>
        Public nMessageId As Integer
        ''' <summary>
        ''' Element index parsed from "[n]" in an alias address; the post-pass of LoadCSVFile turns
        ''' it into a byte offset once the message's element size is known.
        ''' </summary>
        Public nArrayOffset As Integer
        ''' <summary>
        ''' Byte position of the value inside the message data; for booleans, nBitOffset selects the
        ''' bit counted from this byte.
        ''' </summary>
        Public nByteOffset As Integer
        Public nBitOffset As Integer
        Public sDescription As String
        Public sDataType As String
        ''' <summary>
        ''' True means nByteOffset is not yet known. The post-pass of LoadCSVFile computes it from
        ''' nArrayOffset, nItemByteSize and bHighInt; False means the loader already set the final
        ''' offset.
        ''' </summary>
        Public bNeedByteOffset As Boolean

        ''' <summary>
        ''' Source format of the tag. LoadSLC and LoadGenericCSVFile overwrite it; the other paths
        ''' keep the default set in New.
        ''' </summary>
        Public nVariableType As VariableTypeEnum
        ''' <summary>
        ''' Numeric data type code copied from the data_type column by LoadSLC; the CSV paths use
        ''' the text field sDataType instead.
        ''' </summary>
        Public nDataType As Integer
        ''' <summary>
        ''' LoadSLC fills this from the bit_num column; the generic CSV path resolves a category id
        ''' into nEventCategoryId instead.
        ''' </summary>
        Public nEventCategory As Integer
        Public sEventText As String
        Public bEvent As Boolean
        Public sUnits As String
        Public sUser1 As String
        Public sUser2 As String
        Public fsScaleFactor As Single
        Public fsScaleOffset As Single


        ''' <summary>
        ''' Id of the group row (Type=1 in Variables) this tag sits under; 0 means the top level.
        ''' </summary>
        Public nParentId As Integer
        ''' <summary>
        ''' Event category id looked up by name in LoadGenericCSVFile; -1 when the name is blank or
        ''' unknown.
        ''' </summary>
        Public nEventCategoryId As Integer
        ''' <summary>
        ''' Trend id from LoadGenericCSVFile: either the default fastest trend or the one named in
        ''' the "trend name" column; -1 when none applies.
        ''' </summary>
        Public nTrendId As Integer
        ''' <summary>
        ''' Bit mask. Data-type members set 2^nCameFromDataTypeBitNumber, write messages add
        ''' 2^nOutputBitNumber, and a numeric "flags" column in the generic CSV replaces the whole
        ''' value.
        ''' </summary>
        Public nFlags As Integer = 0
        ''' <summary>
        ''' Set from a Hidden="true" attribute on the XML member; hidden members are left out of the
        ''' over-long-name tally.
        ''' </summary>
        Public bHidden As Boolean
        Public bVarCameFromDatatype As Boolean = False
        ''' <summary>
        ''' Set when an alias address names the int_1 half of an element; the post-pass then adds 2
        ''' bytes to the element's start offset.
        ''' </summary>
        Public bHighInt As Boolean = False

        ''' <summary>
        ''' Multi-line text with one "Key=value" pair per line, each ended by CR LF, covering name,
        ''' message, description, type and offsets.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sResult As String = ""
            sResult &= "Name=" & sName & vbCrLf
            sResult &= "Message Id=" & nMessageId & vbCrLf
            sResult &= "Description=" & sDescription & vbCrLf
            sResult &= "DataType=" & sDataType & vbCrLf
            sResult &= "ByteOffset=" & nByteOffset & vbCrLf
            sResult &= "BitOffset=" & nBitOffset & vbCrLf
            Return sResult
        End Function
        ''' <summary>
        ''' LoadCSVFile and the data-type helpers keep this default; LoadSLC and LoadGenericCSVFile
        ''' overwrite it.
        ''' </summary>
        Public Sub New()
            Me.nVariableType = VariableTypeEnum.RSLogixVariable
        End Sub
    End Class
    ''' <summary>
    ''' Values are given explicitly, so the numbers stay the same if members are reordered.
    ''' </summary>
    Public Enum VariableTypeEnum
        SLCVariable = 0
        RSLogixVariable = 1
        GenericCSV = 3
    End Enum
    ''' <summary>
    ''' Cached copy of one group row (Id and Name), held in oEGDGroupList keyed by Id.
    ''' </summary>
    Private Class EGDGroup
        Public Name As String
        Public Id As Integer
    End Class
    ''' <summary>
    ''' Writes one comma-separated console line of the key fields of an SLCVariable, with the two
    ''' names in single quotes.
    ''' </summary>
    Private Sub DumpSLCVariable(ByVal oSLCVariable As SLCVariable)
        Dim sLine As String = ""
        sLine &= "LvarName='" & oSLCVariable.LVarName & "',"
        sLine &= "GvarName='" & oSLCVariable.GVarName & "',"
        sLine &= "Register=" & oSLCVariable.Register & ","
        sLine &= "Bit=" & oSLCVariable.Bit & ","
        sLine &= "BitNumber=" & oSLCVariable.BitNumber & ","
        sLine &= "DataType=" & oSLCVariable.DataType & ","
        sLine &= "Offset=" & oSLCVariable.Offset & ","
        sLine &= "ScaledLowerLimit=" & oSLCVariable.ScaledLowerLimit & ","
        sLine &= "ScaledUpperLimit=" & oSLCVariable.ScaledUpperLimit
        Console.WriteLine(sLine)
    End Sub

    ''' <summary>
    ''' Writes the rack's label and number to the console as one comma-separated line.
    ''' </summary>
    Private Sub DumpSLCRack(ByVal oSLCRack As SLCRack)
        Dim sLine As String = ""
        sLine &= "Label='" & oSLCRack.Label & "',"
        sLine &= "RackNum=" & oSLCRack.RackNum
        Console.WriteLine(sLine)
    End Sub
    ''' <summary>
    ''' Result table shared by every loader, keyed by exact tag name. Dictionary.Add throws
    ''' ArgumentException on a repeated key; LoadGenericCSVFile checks ContainsKey first, while the
    ''' other paths let the exception reach their handlers.
    ''' </summary>
    Public oVariables As New Dictionary(Of String, Variable)
    ''' <summary>
    ''' The same Variable objects keyed by lower-cased name, so 'comment' rows can find a tag
    ''' whatever its case. LoadGenericCSVFile does not add to it.
    ''' </summary>
    Public oVariablesByLowerCaseTagName As New Dictionary(Of String, Variable)
    ''' <summary>
    ''' Reads every rack from the RACK table and, for each rack, its VAR&lt;rack number&gt; table
    ''' through one OLE DB connection. It keeps flagged rows as SLCVariable objects, then turns each
    ''' one into a Variable for every SLC-type message on the same network.
    ''' </summary>
    Private Sub LoadSLC(ByVal oImportMessageInfoList As List(Of ImportMessageInfo), ByVal sPath As String)

        ' Collects the flagged rows from all racks first, so the matching loop runs only after the
        ' connection is closed.
        Dim oSLCVariableList As New List(Of SLCVariable)

        ' Keyed by rack number so the matching loop can find each variable's rack and read
        ' UseGVar. A repeated rack number makes Add throw.
        Dim oSLCRackList As New SortedList(Of Integer, SLCRack)

        Dim oSLCConnection As New OleDbConnection
        Dim oSLCCommand As New OleDbCommand
        Dim oSLCReader As OleDbDataReader = Nothing
        Dim bFound As Boolean = False
        Dim oSLCRack As SLCRack = Nothing
        Dim oSLCVariable As SLCVariable = Nothing

        ' Shares the connection with the rack command; its CommandText is rebuilt per rack, e.g.
        ' rack 3 reads table "VAR3".
        Dim oSLCNestedCommand As New OleDbCommand

        oSLCCommand.CommandText = "Select * From RACK"
        oSLCCommand.Connection = oSLCConnection

        oSLCNestedCommand.Connection = oSLCConnection

        ' Data Source is the folder chosen in FindMatchingPCLinkVariables; Share Deny None opens
        ' the tables without locking out other users of the files.
        oSLCConnection.ConnectionString = "Provider=VFPOLEDB.1;Data Source=" & _
                                            sPath & ";Mode=Share Deny None;Collating Sequence=MACHINE;"
        ' Finally closes the reader and connection even when a query fails. The exception still
        ' reaches the caller, and no variables are added because matching happens after this
        ' block.
        Try
        oSLCConnection.Open()
        ' Variable Record:  F, Message Index(Integer)(2 bytes), Tag Name (String 34 bytes, Maybe more)
        '                   Data Type (1 byte = 1 - Short Integer, 2 - Integer, 3 - Long Integer, 4 - Float),
        '                       Source Device Name (String.  Called Hosted, 5 bytes),
        '                       Name, (String 16 bytes) 
        '                       Configuration Info (User 1 - 2 bytes, Minimum - 4 bytes, Maximum - 4 bytes)
        '                       Other stuff 

        oSLCReader = oSLCCommand.ExecuteReader
        Do While oSLCReader.Read = True

            ' One SLCRack per RACK row; its RackNum names the variable table queried next.
            oSLCRack = New SLCRack
            oSLCRack.Id = GetCleanIDValue(oSLCReader("id"))
            oSLCRack.Description = Trim(GetCleanValue(oSLCReader("Descrip")))
            oSLCRack.Label = Trim(GetCleanValue(oSLCReader("label")))
            oSLCRack.UseGVar = GetCleanBooleanValueFromString(oSLCReader("use_gvar"))
            oSLCRack.RackNum = GetCleanIntegerValue(oSLCReader("rack_num"))
            oSLCRack.Network = GetCleanValue(oSLCReader("network"))
            oSLCRack.DropNumber = GetCleanValue(oSLCReader("drop_num"))
            oSLCRackList.Add(oSLCRack.RackNum, oSLCRack)
            oSLCNestedCommand.CommandText = "Select * From VAR" & oSLCRack.RackNum
            Dim oSLCNestedReader As OleDbDataReader
            oSLCNestedReader = oSLCNestedCommand.ExecuteReader

            Do While oSLCNestedReader.Read = True
                ' Only rows whose qflag column equals this exact marker character are imported;
                ' all other rows are skipped.
                If GetCleanValue(oSLCNestedReader("qflag")) = "û" Then
                    oSLCVariable = New SLCVariable
                    oSLCVariable.RackNum = oSLCRack.RackNum
                    oSLCVariable.LVarName = Trim(GetCleanValue(oSLCNestedReader("lvar_name")))
                    oSLCVariable.GVarName = Trim(GetCleanValue(oSLCNestedReader("gvar_name")))
                    oSLCVariable.Description = Trim(GetCleanValue(oSLCNestedReader("descrip")))
                    oSLCVariable.MasterSlot = GetCleanIntegerValue(oSLCNestedReader("mast_slot"))
                    oSLCVariable.RemoteDrop = GetCleanIntegerValue(oSLCNestedReader("rem_drop"))
                    oSLCVariable.Slot = GetCleanIntegerValue(oSLCNestedReader("slot"))
                    oSLCVariable.Register = GetCleanIntegerValue(oSLCNestedReader("register"))
                    oSLCVariable.Bit = GetCleanIntegerValue(oSLCNestedReader("bit"))
                    oSLCVariable.DataType = GetCleanIntegerValue(oSLCNestedReader("data_type"))
                    oSLCVariable.Network = Trim(GetCleanValue(oSLCNestedReader("network")))
                    oSLCVariable.ArrayDim1 = GetCleanIntegerValue(oSLCNestedReader("array_dim1"))
                    oSLCVariable.ArrayDim2 = GetCleanIntegerValue(oSLCNestedReader("array_dim2"))
                    oSLCVariable.ArrayDim3 = GetCleanIntegerValue(oSLCNestedReader("array_dim3"))
                    oSLCVariable.ArrayDim4 = GetCleanIntegerValue(oSLCNestedReader("array_dim4"))
                    oSLCVariable.DefaultType = GetCleanIntegerValue(oSLCNestedReader("def_type"))
                    oSLCVariable.WayNumber = GetCleanIntegerValue(oSLCNestedReader("way_num"))
                    oSLCVariable.TrendNumber = GetCleanIntegerValue(oSLCNestedReader("trend_num"))
                    oSLCVariable.RIBSArea = GetCleanIntegerValue(oSLCNestedReader("ribs_area"))
                    oSLCVariable.User1 = GetCleanIntegerValue(oSLCNestedReader("user1"))
                    oSLCVariable.User2 = GetCleanIntegerValue(oSLCNestedReader("user2"))
                    oSLCVariable.Polling = GetCleanIntegerValue(oSLCNestedReader("polling"))
                    oSLCVariable.Direction = GetCleanIntegerValue(oSLCNestedReader("direction"))
                    oSLCVariable.Event = GetCleanBooleanValueFromString(oSLCNestedReader("event"))
                    oSLCVariable.ScaleFactor = GetCleanSingleValue(oSLCNestedReader("scale_fact"))
                    oSLCVariable.Offset = GetCleanSingleValue(oSLCNestedReader("offset"))
                    oSLCVariable.UpperLimit = GetCleanSingleValue(oSLCNestedReader("upper_limi"))
                    oSLCVariable.LowerLimit = GetCleanSingleValue(oSLCNestedReader("lower_limi"))
                    oSLCVariable.Units = Trim(GetCleanValue(oSLCNestedReader("units")))
                    oSLCVariable.RawLowerLimit = GetCleanSingleValue(oSLCNestedReader("raw_ll"))
                    oSLCVariable.RawUpperLimit = GetCleanSingleValue(oSLCNestedReader("raw_ul"))
                    oSLCVariable.ScaledLowerLimit = GetCleanSingleValue(oSLCNestedReader("scaled_ll"))
                    oSLCVariable.ScaledUpperLimit = GetCleanSingleValue(oSLCNestedReader("scaled_ul"))
                    oSLCVariable.TrueLabel = Trim(GetCleanValue(oSLCNestedReader("true_label")))
                    oSLCVariable.FalseLabel = Trim(GetCleanValue(oSLCNestedReader("false_labe")))
                    oSLCVariable.BitNumber = GetCleanIntegerValue(oSLCNestedReader("bit_num"))
                    oSLCVariable.AckMask = GetCleanIntegerValue(oSLCNestedReader("ack_mask"))
                    oSLCVariable.Message = Trim(GetCleanValue(oSLCNestedReader("message")))
                    oSLCVariableList.Add(oSLCVariable)
                End If
            Loop
            ' Closed before the next rack so the shared nested command can run a new query.
            oSLCNestedReader.Close()
        Loop
        Finally
            If oSLCReader Is Nothing = False Then oSLCReader.Close()
            oSLCConnection.Close()
        End Try
        ' Each stored variable is paired with each SLC-type message whose network matches
        ' case-insensitively, and every pairing creates a new Variable. Names therefore have to be
        ' unique across all pairings, because Dictionary.Add throws on a repeat.
        For Each oSLCVariable In oSLCVariableList
            For Each oImportMessageInfo In oImportMessageInfoList
                If oImportMessageInfo.nMessageType = MessageTypeEnum.SLCMessageId Then
                    If LCase(oImportMessageInfo.sNetwork) = LCase(oSLCVariable.Network) Then
                        Dim oVariable As New Variable
                        oVariable.nVariableType = VariableTypeEnum.SLCVariable
                        oVariable.nMessageId = oImportMessageInfo.nId
                        ' The rack's use_gvar setting decides which name column identifies the
                        ' variable.
                        If oSLCRackList(oSLCVariable.RackNum).UseGVar Then
                            oVariable.sName = oSLCVariable.GVarName
                        Else
                            oVariable.sName = oSLCVariable.LVarName
                        End If
                        oVariable.sDescription = oSLCVariable.Description
                        oVariable.nDataType = oSLCVariable.DataType

                        ' Register is doubled to give a byte offset, e.g. register 10 becomes byte
                        ' 20; Bit is kept as the bit offset from that byte.
                        oVariable.nByteOffset = oSLCVariable.Register * 2
                        oVariable.nBitOffset = oSLCVariable.Bit

                        ' Event settings pass straight through: the message column becomes the
                        ' event text, and bit_num becomes the category.
                        oVariable.bEvent = oSLCVariable.Event
                        oVariable.sEventText = oSLCVariable.Message
                        oVariable.nEventCategory = oSLCVariable.BitNumber
                        oVariable.fsScaleFactor = oSLCVariable.ScaleFactor
                        oVariable.fsScaleOffset = oSLCVariable.Offset

                        oVariable.sUnits = oSLCVariable.Units
                        ' The integer user fields are stored as text in the string fields sUser1
                        ' and sUser2.
                        oVariable.sUser1 = oSLCVariable.User1
                        oVariable.sUser2 = oSLCVariable.User2

                        ' Both dictionaries receive the same object, so later edits through either
                        ' one are seen by both.
                        oVariables.Add(oVariable.sName, oVariable)
                        oVariablesByLowerCaseTagName.Add(LCase(oVariable.sName), oVariable)
                    End If
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Cache of group rows keyed by Id; LoadEGDGroups fills it, and GetEGDGroupId adds rows it
    ''' creates.
    ''' </summary>
    Private oEGDGroupList As New SortedList(Of Integer, EGDGroup)
    ''' <summary>
    ''' Integer.MinValue means the top trend has not been looked up yet; GetEGDGroupId checks this
    ''' before its lookup.
    ''' </summary>
    Private nEGDTopTrendId As Integer = Integer.MinValue
    ''' <summary>
    ''' Lower-cased event category name mapped to its Id; LoadEGDEventCategories fills it and
    ''' LoadGenericCSVFile reads it.
    ''' </summary>
    Private oEGDEventCategories As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Clears the cache, then reloads every Type=1 row for this server. Add throws if two rows
    ''' share an Id, and the reader is left for the helper's owner to close.
    ''' </summary>
    Private Sub LoadEGDGroups()
        oEGDGroupList.Clear()
        Dim oReader As SqlClient.SqlDataReader
        oReader = ExecuteSQLWithReturn("Select * From Variables Where ServerId=" & gnServerId & " And Type=1", gsConnectionString, 30)
        Do While oReader.Read
            Dim oGroup As New EGDGroup
            oGroup.Id = GetCleanIDValue(oReader("Id"))
            oGroup.Name = GetCleanValue(oReader("Name"))
            oEGDGroupList.Add(oGroup.Id, oGroup)
        Loop
    End Sub

    ''' <summary>
    ''' Takes the Id of the first row a "Top 1" query returns for this server. Errors are swallowed
    ''' and leave the sentinel in place, so a later call tries again.
    ''' </summary>
    Private Sub GetEGDTopTrend()
        '-- Figure out the top trend
        Try
            Dim oReader As SqlClient.SqlDataReader
            oReader = ExecuteSQLWithReturn("Select Top 1 Id From Trends Where ServerId=" & gnServerId, gsConnectionString, 30)
            If oReader.Read = True Then
                nEGDTopTrendId = GetCleanIDValue(oReader("Id"))
            End If
        Catch oEx As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Id of the group with this name (case-insensitive), inserting a new top-level
    ''' group row when the cache has none. Returns 0 if the insert batch yields no row.
    ''' </summary>
    Private Function GetEGDGroupId(ByVal sName As String) As Integer
        If nEGDTopTrendId = Integer.MinValue Then GetEGDTopTrend()
        For Each oKVP As KeyValuePair(Of Integer, EGDGroup) In oEGDGroupList
            ' Linear scan over the cached groups; the first name that matches wins.
            If LCase(sName) = LCase(oKVP.Value.Name) Then Return oKVP.Key
        Next
        ' The new row gets Type 1, Parent 0, DataTypeId 1 and Unresolved 0; single quotes in the
        ' name are doubled so the SQL literal stays well formed.
        Dim sSql As String = ""
        Dim nResult As Integer = 0
        sSql = "Insert Variables (ServerId,Type,Parent,DataTypeId,Name,Unresolved) Values ("
        sSql &= gnServerId & ","
        sSql &= "1,"
        sSql &= "0,"
        sSql &= "1,"
        sSql &= "'" & Replace(sName, "'", "''") & "',"
        sSql &= "0"
        ' SCOPE_IDENTITY in the same batch returns the Id just inserted, which is read back as
        ' column 0.
        sSql &= "); Select SCOPE_IDENTITY() As Id;"
        Dim oReader As SqlClient.SqlDataReader
        oReader = ExecuteSQLWithReturn(sSql, gsConnectionString, 30)
        If oReader.Read Then
            nResult = GetCleanIDValue(oReader(0))
            Dim oGroup As New EGDGroup
            oGroup.Id = nResult
            oGroup.Name = sName
            ' The new group goes into the cache, so a later call with the same name returns it
            ' instead of inserting again.
            oEGDGroupList.Add(oGroup.Id, oGroup)
            Return nResult
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Stays Nothing until the first LookupShortName call; afterwards it maps lower-cased Long
    ''' names to Short names.
    ''' </summary>
    Private oGroupNameAliases As Dictionary(Of String, String) = Nothing

    ''' <summary>
    ''' Rebuilds the category map for this server and skips rows with an empty name. Two names that
    ''' match case-insensitively make Add throw; without a local handler, that exception ends
    ''' LoadGenericCSVFile through its outer Catch.
    ''' </summary>
    Private Sub LoadEGDEventCategories()
        oEGDEventCategories.Clear()
        Dim oReader As SqlClient.SqlDataReader
        oReader = ExecuteSQLWithReturn("Select * From EventCategories Where ServerId=" & gnServerId, gsConnectionString, 30)
        Do While oReader.Read
            Dim sName As String = GetCleanValue(oReader("Name"))
            If sName <> "" Then oEGDEventCategories.Add(LCase(sName), CInt(oReader("Id")))
        Loop
        oReader.Close()
    End Sub
    ''' <summary>
    ''' The dictionary is created before the Try, so a failing query leaves it empty rather than
    ''' Nothing, and LookupShortName does not retry. A repeated Long value throws inside the Try,
    ''' and the rows after it are not loaded.
    ''' </summary>
    Private Sub InitGroupNameAliases()
        oGroupNameAliases = New Dictionary(Of String, String)
        Try
            Dim oReader As SqlClient.SqlDataReader
            oReader = ExecuteSQLWithReturn("Select * From DataTypeTagAbbreviations Where ServerId = " & gnServerId, gsConnectionString, 30)
            Do While oReader.Read
                oGroupNameAliases.Add(LCase(GetCleanValue(oReader("Long"))), GetCleanValue(oReader("Short")))
            Loop
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Case-insensitive lookup that returns the input unchanged when no alias exists. For example,
    ''' with Long "Temperature" and Short "Temp", both "TEMPERATURE" and "temperature" return
    ''' "Temp".
    ''' </summary>
    Private Function LookupShortName(ByVal sInput As String) As String
        If oGroupNameAliases Is Nothing Then InitGroupNameAliases()
        If oGroupNameAliases.ContainsKey(LCase(sInput)) Then
            Return oGroupNameAliases.Item(LCase(sInput))
        Else
            Return sInput
        End If
    End Function
    ''' <summary>
    ''' Case-sensitive Long→Short pairs kept sorted by key. LoadCSVFile resets it to Nothing and
    ''' rebuilds it before the first data-type parse; ParseDataType and InsertDataTypeGroup
    ''' enumerate it, so it must not be Nothing when they run.
    ''' </summary>
    Private oDataTypeTagAbbreviations As SortedList(Of String, String) = Nothing
    ''' <summary>
    ''' Predefined structure definitions, loaded once from disk the first time a connection_status
    ''' member is parsed and reused after that.
    ''' </summary>
    Private oXMLDocRAPredefinedTypes As Xml.XmlDocument = Nothing
    ''' <summary>
    ''' The list is created before the Try, so a failed query leaves it empty. Rows with an empty
    ''' Long or Short are skipped, and for a repeated Long the first row wins.
    ''' </summary>
    Private Sub InitDataTypeTagAbbreviations()
        oDataTypeTagAbbreviations = New SortedList(Of String, String)
        Try
            Dim oReader As SqlClient.SqlDataReader
            oReader = ExecuteSQLWithReturn("Select * From DataTypeTagAbbreviations Where ServerId=" & gnServerId, gsConnectionString, 30)
            Do While oReader.Read
                Dim sLong As String = GetCleanValue(oReader("Long"))
                Dim sShort As String = GetCleanValue(oReader("Short"))
                If sLong <> "" And sShort <> "" Then
                    If oDataTypeTagAbbreviations.ContainsKey(sLong) = False Then
                        oDataTypeTagAbbreviations.Add(sLong, sShort)
                    End If
                End If
            Loop
            oReader.Close()
        Catch oEx As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Registers one 4-byte member at nStartingOffset under group nParentId. It does not move the
    ''' offset; the timer branch of ParseDataType adds 4 itself after each call.
    ''' </summary>
    Private Sub AddDINT(ByVal oXmlNodeDataType As Xml.XmlNode, ByVal sName As String, ByVal sDescription As String, _
                        ByVal nMessageId As Integer, ByVal nParentId As Integer, ByVal sType As String, _
                        ByVal nStartingOffset As Integer, ByVal bMessageRead As Boolean)
        Dim oVariable As New Variable
        oVariable.bVarCameFromDatatype = True
        oVariable.nMessageId = nMessageId
        oVariable.sName = sName
        oVariable.nParentId = nParentId
        oVariable.sDescription = sDescription
        oVariable.sDataType = LCase(sType)
        oVariable.nByteOffset = nStartingOffset
        oVariable.bNeedByteOffset = False
        ' For a read message only the came-from-data-type bit is set; a write message also gets
        ' the output bit. 2^ produces a Double, which is converted back to Integer.
        oVariable.nFlags = 2 ^ nCameFromDataTypeBitNumber + IIf(bMessageRead, 0, 2 ^ nOutputBitNumber)
        oVariables.Add(oVariable.sName, oVariable)
        oVariablesByLowerCaseTagName.Add(LCase(oVariable.sName), oVariable)
        Dim sHidden As String = ""
        ' Compared case-sensitively with "true". The flag is set on the object already stored, so
        ' both dictionaries see it.
        If (oXmlNodeDataType.Attributes("Hidden") Is Nothing) = False Then
            sHidden = oXmlNodeDataType.Attributes("Hidden").Value
            If sHidden = "true" Then oVariable.bHidden = True
        End If
        ' Only visible names over 48 characters go into nTooLongTags and the comma-separated
        ' sTooLongTags, which LoadCSVFile reports at the end.
        If oVariable.bHidden = False Then
            If Len(oVariable.sName) > 48 Then
                nTooLongTags += 1
                If sTooLongTags <> "" Then sTooLongTags &= ", "
                sTooLongTags &= oVariable.sName
            End If
        End If
    End Sub
    ''' <summary>
    ''' Like AddDINT, but records a bool at nBitOffset counted from nStartingOffset; the timer
    ''' branch uses it for the status bits sharing one DINT.
    ''' </summary>
    Private Sub AddBit(ByVal oXmlNodeDataType As Xml.XmlNode, ByVal sName As String, ByVal sDescription As String, _
                       ByVal nMessageId As Integer, ByVal nParentId As Integer, ByVal sType As String, _
                       ByVal nStartingOffset As Integer, ByVal nBitOffset As Integer, ByVal bMessageRead As Boolean)
        Dim oVariable As New Variable
        oVariable.bVarCameFromDatatype = True
        oVariable.nMessageId = nMessageId
        oVariable.sName = sName
        oVariable.nParentId = nParentId
        oVariable.sDescription = sDescription
        oVariable.sDataType = LCase(sType)
        oVariable.nByteOffset = nStartingOffset
        oVariable.nBitOffset = nBitOffset
        oVariable.bNeedByteOffset = False
        oVariable.nFlags = 2 ^ nCameFromDataTypeBitNumber + IIf(bMessageRead, 0, 2 ^ nOutputBitNumber)
        oVariables.Add(oVariable.sName, oVariable)
        oVariablesByLowerCaseTagName.Add(LCase(oVariable.sName), oVariable)
        Dim sHidden As String = ""
        If (oXmlNodeDataType.Attributes("Hidden") Is Nothing) = False Then
            sHidden = oXmlNodeDataType.Attributes("Hidden").Value
            If sHidden = "true" Then oVariable.bHidden = True
        End If
        If oVariable.bHidden = False Then
            If Len(oVariable.sName) > 48 Then
                nTooLongTags += 1
                If sTooLongTags <> "" Then sTooLongTags &= ", "
                sTooLongTags &= oVariable.sName
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds one Variable per elementary member of data type sUDT, named
    ''' "&lt;sTagName&gt;.&lt;member&gt;". It advances the ByRef nStartingOffset through the
    ''' structure using alignment rules, so the caller receives the structure's size. Nested
    ''' structures and timers become group rows through InsertDataTypeGroup, and nested structures
    ''' recurse with the same offset. Names are shortened using oDataTypeTagAbbreviations, which
    ''' must already be loaded.
    ''' </summary>
    Public Sub ParseDataType(ByVal oXMLDocParameter As Xml.XmlDocument, ByVal sTagName As String, ByVal nParentId As Integer, ByVal sUDT As String, ByRef nStartingOffset As Integer, ByVal oMInfo As ImportMessageInfo)
        ' Replacements run in sorted key order as case-sensitive substring replaces, so an earlier
        ' pair can change what a later key matches. Example: with "Temperature"→"Temp",
        ' "Tank.Temperature" becomes "Tank.Temp".
        For Each oKVP As KeyValuePair(Of String, String) In oDataTypeTagAbbreviations
            If InStr(sTagName, oKVP.Key) > 0 Then sTagName = Replace(sTagName, oKVP.Key, oKVP.Value)
        Next
        Dim oXMLDoc As Xml.XmlDocument = oXMLDocParameter
        If LCase(sUDT) = "connection_status" Then
            '-- UGH!!  We have encountered a message which references a special data type ("connection_status")
            '-- but not included it's definition in the RSLogix file.  So we have to define the structure ourself
            '-- based on the CIP Data Type Reference centered around page 301.
            If oXMLDocRAPredefinedTypes Is Nothing Then
                ' Loaded from the application's directory only when first needed; a missing or
                ' invalid file throws to LoadCSVFile's 'tag' handler.
                oXMLDocRAPredefinedTypes = New Xml.XmlDocument
                oXMLDocRAPredefinedTypes.Load(My.Application.Info.DirectoryPath & "\" & "Logix Predefined Data Types.xml")
            End If
            oXMLDoc = oXMLDocRAPredefinedTypes
        End If

        ' All DataType definitions in the document; the loop looks for the one whose Name matches
        ' sUDT.
        Dim oMemberNodeList As Xml.XmlNodeList = oXMLDoc.SelectNodes("RSLogix5000Content/Controller/DataTypes/DataType")
        Dim oXmlNodeUDT As Xml.XmlNode
        For Each oXmlNodeUDT In oMemberNodeList
            If (oXmlNodeUDT.Attributes("Name") Is Nothing) = False Then
                Console.WriteLine("Data Type '" & oXmlNodeUDT.Attributes("Name").Value & "'")
                ' Case-insensitive name match; Exit For after the member loop means only the first
                ' matching definition is used.
                If LCase(oXmlNodeUDT.Attributes("Name").Value) = LCase(sUDT) Then
                    Dim oMemberNodeList2 As Xml.XmlNodeList = oXmlNodeUDT.SelectNodes("Members/Member")

                    '-- Found the user defined structure we are in. 
                    Dim oXmlNodeMember As Xml.XmlNode
                    ' Members are processed in document order, which is what makes the running
                    ' offset correct.
                    For Each oXmlNodeMember In oMemberNodeList2

                        Dim sDescription As String = ""
                        Dim oXmlNodeDescription As Xml.XmlNode = oXmlNodeMember.SelectSingleNode("Description")
                        If oXmlNodeDescription Is Nothing = False Then sDescription = oXmlNodeDescription.InnerText

                        ' DataType, Dimension and Name are required attributes; a missing one
                        ' throws NullReferenceException, which ends this parse through
                        ' LoadCSVFile's 'tag' handler.
                        Dim sType As String = oXmlNodeMember.Attributes("DataType").Value
                        Dim sDimension As String = oXmlNodeMember.Attributes("Dimension").Value
                        ' Val gives 0 for "" or "0", which is treated as a single element. "10"
                        ' gives ten elements named with suffixes _0 to _9.
                        Dim nDimension As Integer = Val(sDimension)
                        If nDimension = 0 Then nDimension = 1
                        Dim sSubTagName As String = oXmlNodeMember.Attributes("Name").Value
                        For Each oKVP As KeyValuePair(Of String, String) In oDataTypeTagAbbreviations
                            If InStr(sSubTagName, oKVP.Key) > 0 Then sSubTagName = Replace(sSubTagName, oKVP.Key, oKVP.Value)
                        Next
                        Select Case LCase(oXmlNodeMember.Attributes("DataType").Value)
                            ' Each timer element takes 12 bytes from a 4-aligned start. The first
                            ' DINT holds status bits 29, 30 and 31 (Dn, TT, EN), Pre follows at +4
                            ' and Acc at +8. Example: an offset of 6 aligns to 8, giving bits at
                            ' 8, Pre at 12, Acc at 16, and the next member at 20.
                            Case "timer"
                                While nStartingOffset Mod 4 <> 0 : nStartingOffset += 1 : End While
                                For nDimensionIndex = 0 To nDimension - 1
                                    Console.WriteLine(nStartingOffset & ":" & sTagName & "." & sSubTagName & IIf(nDimension > 1, "_" & nDimensionIndex, "") & ", " & sType & "[" & nDimensionIndex & "]" & ",Desc='" & sDescription & "'")
                                    Dim sTempBitSubTagName As String = ""
                                    ' Each timer element gets its own group row under nParentId,
                                    ' and its five tags hang under that group.
                                    Dim nStructureGroupId As Integer = InsertDataTypeGroup(sTagName & "." & sSubTagName & IIf(nDimension > 1, "_" & nDimensionIndex, ""), oMInfo.nId, nParentId)
                                    sTempBitSubTagName = sTagName & "." & sSubTagName & IIf(nDimension > 1, "_" & nDimensionIndex, "") & ".Dn"
                                    AddBit(oXmlNodeMember, sTempBitSubTagName, sDescription, oMInfo.nId, nStructureGroupId, "bool", nStartingOffset, 29, oMInfo.bRead)
                                    sTempBitSubTagName = sTagName & "." & sSubTagName & IIf(nDimension > 1, "_" & nDimensionIndex, "") & ".TT"
                                    AddBit(oXmlNodeMember, sTempBitSubTagName, sDescription, oMInfo.nId, nStructureGroupId, "bool", nStartingOffset, 30, oMInfo.bRead)
                                    sTempBitSubTagName = sTagName & "." & sSubTagName & IIf(nDimension > 1, "_" & nDimensionIndex, "") & ".EN"
                                    AddBit(oXmlNodeMember, sTempBitSubTagName, sDescription, oMInfo.nId, nStructureGroupId, "bool", nStartingOffset, 31, oMInfo.bRead)
                                    nStartingOffset += 4
                                    sTempBitSubTagName = sTagName & "." & sSubTagName & IIf(nDimension > 1, "_" & nDimensionIndex, "") & ".Pre"
                                    AddDINT(oXmlNodeMember, sTempBitSubTagName, sDescription, oMInfo.nId, nStructureGroupId, "dint", nStartingOffset, oMInfo.bRead)
                                    nStartingOffset += 4
                                    sTempBitSubTagName = sTagName & "." & sSubTagName & IIf(nDimension > 1, "_" & nDimensionIndex, "") & ".Acc"
                                    AddDINT(oXmlNodeMember, sTempBitSubTagName, sDescription, oMInfo.nId, nStructureGroupId, "dint", nStartingOffset, oMInfo.bRead)
                                    nStartingOffset += 4
                                Next
                            ' Elementary members; "bit" is handled apart because it names a bit
                            ' inside another member instead of taking space.
                            Case "dint", "real", "int", "sint", "bool", "bit"
                                Dim bPrevNodeFound As Boolean = False
                                Dim nRealStartOffsetOfPrevNode As Integer
                                ' A bit member borrows the byte offset of its Target member plus
                                ' its BitNumber. It never moves nStartingOffset, except for
                                ' alignment when it is an array.
                                If LCase(sType) = "bit" Then
                                    Dim sPrevBitNumber As String = ""
                                    Dim sPrevTarget As String = ""
                                    If (oXmlNodeMember.Attributes("BitNumber") Is Nothing) = False AndAlso _
                                            (oXmlNodeMember.Attributes("Target") Is Nothing) = False Then
                                        sPrevBitNumber = oXmlNodeMember.Attributes("BitNumber").Value
                                        ' The target's key is built the same way member names are
                                        ' (parent prefix plus abbreviations), so it matches only
                                        ' if the target member was parsed earlier in this
                                        ' structure.
                                        sPrevTarget = sTagName & "." & oXmlNodeMember.Attributes("Target").Value

                                        For Each oKVP As KeyValuePair(Of String, String) In oDataTypeTagAbbreviations
                                            If InStr(sPrevTarget, oKVP.Key) > 0 Then sPrevTarget = Replace(sPrevTarget, oKVP.Key, oKVP.Value)
                                        Next
                                        If oVariables.ContainsKey(sPrevTarget) = True Then
                                            nRealStartOffsetOfPrevNode = oVariables.Item(sPrevTarget).nByteOffset
                                            bPrevNodeFound = True
                                        Else
                                            ' A missing target is logged and the member is
                                            ' skipped; the offset is unchanged.
                                            LogError("Target '" & sPrevTarget & "' of bit member '" & sSubTagName & "' was not found.")
                                        End If
                                    Else
                                        LogError("Bit member '" & sSubTagName & "' has no BitNumber or Target attribute.")
                                    End If
                                    If bPrevNodeFound = True Then
                                        If nDimension <> 1 Then
                                            While nStartingOffset Mod 4 <> 0 : nStartingOffset += 1 : End While
                                        End If
                                        For nDimensionIndex = 0 To nDimension - 1
                                            Console.WriteLine(nStartingOffset & ":" & "0" & ":" & sTagName & "." & sSubTagName & IIf(nDimension > 1, "_" & nDimensionIndex, "") & ", " & sType & "[" & nDimensionIndex & "]" & ",Desc='" & sDescription & "'")
                                            Dim oVariable As New Variable
                                            oVariable.bVarCameFromDatatype = True
                                            oVariable.nMessageId = oMInfo.nId
                                            oVariable.sName = sTagName & "." & sSubTagName & IIf(nDimension > 1, "_" & nDimensionIndex, "")
                                            oVariable.nParentId = nParentId
                                            oVariable.sDescription = sDescription
                                            oVariable.sDataType = "bool"
                                            ' Every element uses the target's byte offset and the
                                            ' same BitNumber. For example, a target at byte 4 with
                                            ' BitNumber 3 gives byte 4, bit 3.
                                            oVariable.nByteOffset = nRealStartOffsetOfPrevNode
                                            oVariable.nBitOffset = CInt(Val(sPrevBitNumber))
                                            oVariable.bNeedByteOffset = False
                                            oVariable.nFlags = 2 ^ nCameFromDataTypeBitNumber + IIf(oMInfo.bRead, 0, 2 ^ nOutputBitNumber)
                                            oVariables.Add(oVariable.sName, oVariable)
                                            oVariablesByLowerCaseTagName.Add(LCase(oVariable.sName), oVariable)
                                            ' Bit members count toward the over-long tally whether
                                            ' or not they are marked Hidden.
                                            If Len(oVariable.sName) > 48 Then
                                                nTooLongTags += 1
                                                If sTooLongTags <> "" Then sTooLongTags &= ", "
                                                sTooLongTags &= oVariable.sName
                                            End If
                                        Next
                                        If nDimension <> 1 Then
                                            While nStartingOffset Mod 4 <> 0 : nStartingOffset += 1 : End While
                                        End If
                                    End If
                                Else
                                    '-- In this case, we DO need to pad the variables out.. 
                                    Select Case LCase(sType)
                                        ' Alignment before the element: sint none, int to 2, and
                                        ' dint, real and bool to 4. From offset 5, an int starts
                                        ' at 6 and a dint at 8.
                                        Case "sint"
                                        Case "int"
                                            While nStartingOffset Mod 2 <> 0 : nStartingOffset += 1 : End While
                                        Case "dint", "real"
                                            While nStartingOffset Mod 4 <> 0 : nStartingOffset += 1 : End While
                                        Case "bool"
                                            While nStartingOffset Mod 4 <> 0 : nStartingOffset += 1 : End While
                                    End Select
                                    ' Arrays of any type also start on a 4-byte boundary, e.g.
                                    ' sint[3] at offset 5 starts at 8.
                                    If nDimension <> 1 Then
                                        While nStartingOffset Mod 4 <> 0 : nStartingOffset += 1 : End While
                                    End If
                                    For nDimensionIndex = 0 To nDimension - 1
                                        Console.WriteLine(nStartingOffset & ":" & sTagName & "." & sSubTagName & IIf(nDimension > 1, "_" & nDimensionIndex, "") & ", " & sType & "[" & nDimensionIndex & "]" & ",Desc='" & sDescription & "'")
                                        Dim oVariable As New Variable
                                        oVariable.bVarCameFromDatatype = True
                                        oVariable.nMessageId = oMInfo.nId
                                        oVariable.sName = sTagName & "." & sSubTagName & IIf(nDimension > 1, "_" & nDimensionIndex, "")
                                        oVariable.nParentId = nParentId
                                        oVariable.sDescription = sDescription
                                        oVariable.sDataType = LCase(sType)
                                        oVariable.nByteOffset = nStartingOffset
                                        oVariable.bNeedByteOffset = False
                                        oVariable.nFlags = 2 ^ nCameFromDataTypeBitNumber + IIf(oMInfo.bRead, 0, 2 ^ nOutputBitNumber)
                                        ' A name already in oVariables makes Add throw
                                        ' ArgumentException, which aborts the rest of this parse
                                        ' through LoadCSVFile's 'tag' handler.
                                        oVariables.Add(oVariable.sName, oVariable)
                                        oVariablesByLowerCaseTagName.Add(LCase(oVariable.sName), oVariable)
                                        Dim sHidden As String = ""
                                        If (oXmlNodeMember.Attributes("Hidden") Is Nothing) = False Then
                                            sHidden = oXmlNodeMember.Attributes("Hidden").Value
                                            If sHidden = "true" Then
                                                oVariable.bHidden = True
                                            End If
                                        End If
                                        If oVariable.bHidden = False Then
                                            If Len(oVariable.sName) > 48 Then
                                                nTooLongTags += 1
                                                If sTooLongTags <> "" Then sTooLongTags &= ", "
                                                sTooLongTags &= oVariable.sName
                                            End If
                                        End If
                                        ' Advance per element: sint 1, int 2, dint and real 4
                                        ' (Case Else).
                                        Select Case LCase(sType)
                                            Case "sint"
                                                nStartingOffset += 1
                                            Case "int"
                                                nStartingOffset += 2
                                            Case "bool"
                                                ' Bool elements share the starting byte and use the
                                                ' index as bit offset. Only after the last one does
                                                ' the offset move, by (last index \ 8) + 1 bytes:
                                                ' bool[10] moves 9\8+1 = 2 bytes, and a single bool
                                                ' moves 1.
                                                oVariable.nBitOffset = nDimensionIndex
                                                If nDimensionIndex = nDimension - 1 Then nStartingOffset += (nDimensionIndex \ 8) + 1
                                            Case Else
                                                nStartingOffset += 4
                                        End Select
                                    Next
                                    ' Trailing pad so whatever follows an array starts 4-aligned.
                                    If nDimension <> 1 Then
                                        While nStartingOffset Mod 4 <> 0 : nStartingOffset += 1 : End While
                                    End If
                                End If
                            ' Any other type is a nested structure. The offset is aligned to 4, a
                            ' group row is created for it, and the recursion continues the same
                            ' running offset, so nested offsets stay absolute within the message.
                            Case Else
                                While nStartingOffset Mod 4 <> 0 : nStartingOffset += 1 : End While
                                Dim nGrouplessStructureGroupId As Integer = InsertDataTypeGroup(sTagName & "." & sSubTagName, oMInfo.nId, nParentId)
                                ParseDataType(oXMLDoc, sTagName & "." & sSubTagName, nGrouplessStructureGroupId, sType, nStartingOffset, oMInfo)
                        End Select
                    Next
                    ' The end of a structure is rounded up to a multiple of 4, e.g. 7 becomes 8.
                    ' If no definition matched sUDT, nothing is added and the offset stays
                    ' unchanged.
                    While nStartingOffset Mod 4 <> 0 : nStartingOffset += 1 : End While
                    Exit For
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reparents every variable of the message to the top level before deleting its group rows, so
    ''' no remaining row points at a deleted group. Errors are shown in a message box and not
    ''' rethrown.
    ''' </summary>
    Private Sub DeleteGroups(ByVal nMessageId As Integer)
        Dim sSql As String = ""
        sSql &= "Update Variables Set Parent = 0 Where MessageId = " & nMessageId & "; "
        sSql &= "Delete Variables Where Type = 1 And MessageId = " & nMessageId
        Try
            ExecuteSQL(sSql, gsConnectionString)
        Catch oEx As Exception
            MsgBox(oEx.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the parsed structure size in bytes as InputSize for read messages or OutputSize for
    ''' write messages.
    ''' </summary>
    Private Sub UpdateMessageLength(ByVal oInfo As ImportMessageInfo, ByVal nOffset As Integer)
        Dim sSql As String = ""
        If oInfo.bRead Then sSql &= "Update Messages Set InputSize = " & nOffset & " Where Id = " & oInfo.nId Else sSql &= "Update Messages Set OutputSize = " & nOffset & " Where Id = " & oInfo.nId
        Try
            ExecuteSQL(sSql, gsConnectionString)
        Catch oEx As Exception
            MsgBox(oEx.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Inserts a group row (Type 1, scale 1, offset 0, Flags 2) for a structure or timer instance
    ''' and returns its new Id, or -1 after an error or when no row comes back.
    ''' </summary>
    Private Function InsertDataTypeGroup(ByVal sTagName As String, ByVal nMessageId As Integer, ByVal nParentId As Integer) As Integer
        Dim sSql As String = ""
        ' Uses the same abbreviation pass as ParseDataType, so group names match the shortened
        ' prefixes of their member tags.
        For Each oKVP As KeyValuePair(Of String, String) In oDataTypeTagAbbreviations
            If InStr(sTagName, oKVP.Key) > 0 Then sTagName = Replace(sTagName, oKVP.Key, oKVP.Value)
        Next
        sSql &= "Insert Variables (ServerId,Type,Parent,MessageId,DataTypeId,Name,ScaleFactor,ScaleOffset,SortOrder,Flags,Unresolved) Values ("
        sSql &= gnServerId & ","
        sSql &= "1,"
        sSql &= nParentId & ","
        sSql &= nMessageId & ","
        sSql &= "1,"
        sSql &= "'" & Replace(sTagName, "'", "''") & "',"
        sSql &= "1,"  'Scale factor
        sSql &= "0,"  'Scale offset
        sSql &= "0,"
        sSql &= "2,"  'Case when we import from a data type, we do so because the data type was used by something we read.
        '                                                       We can obviously assume that non-read things did not come from data types
        sSql &= "0"
        sSql &= "); Select SCOPE_IDENTITY();"
        Try
            Dim oReader As SqlClient.SqlDataReader
            oReader = ExecuteSQLWithReturn(sSql, gsConnectionString, 30)
            Try
            If oReader.Read Then
                ' Returning inside the Try still runs the Finally that closes the reader; the
                ' identity value is converted to Integer on return.
                Return oReader(0)
            End If
            Finally
                oReader.Close()
            End Try
        Catch oEx As Exception
            MsgBox(oEx.ToString)
        End Try
        ' Reached on failure; callers then use -1 as the parent Id of the children they add.
        Return -1
    End Function
    ''' <summary>
    ''' Returns one more than the largest SortOrder among group rows, treating NULL as 0; for
    ''' example, a maximum of 7 gives 8. Any failure is swallowed and returns 0.
    ''' </summary>
    Private Function GetNextSortOrder() As Double
        Dim sSql As String = ""
        Dim nNextSortOrder As Double = 0
        Dim oReader As SqlClient.SqlDataReader = Nothing
        Try
            sSql = "Select Max(IsNull(SortOrder, 0))+1 From Variables Where Type = 1"
            oReader = ExecuteSQLWithReturn(sSql, gsConnectionString, 30)
            If oReader.Read Then
                nNextSortOrder = oReader(0)
            End If
        Catch oEx As Exception
        Finally
            ' Closes the reader only if it was created and is still open.
            If oReader Is Nothing = False Then If oReader.IsClosed = False Then oReader.Close()
        End Try
        Return nNextSortOrder
    End Function

    ''' <summary>
    ''' Returns the Id of the group named sGroupName under nParent on this server, creating it if
    ''' absent. The result is an Object because no return type is declared, and it is -1 after an
    ''' error.
    ''' </summary>
    Private Function InsertGroup(ByVal nParent As Integer, ByVal sGroupName As String)
        Dim nResult As Integer = 0
        Dim oReader As SqlClient.SqlDataReader = Nothing
        Dim oNestedReader As SqlClient.SqlDataReader = Nothing
        Dim sSql As String = ""
        Try
            ' Reuses an existing group with the same name and parent, so re-running an import does
            ' not duplicate group rows.
            sSql = "Select * From Variables Where Type = 1 And Name = '" & Replace(sGroupName, "'", "''") & "' And Parent = " & nParent & " And ServerId = " & gnServerId
            oReader = ExecuteSQLWithReturn(sSql, gsConnectionString, 30)
            If oReader.Read = True Then
                Return oReader("Id")
            End If

            Dim nNextSortOrder As Double = GetNextSortOrder()
            ' New groups go at the end of the sort order from GetNextSortOrder and are marked with
            ' UserItem1 = -1.
            sSql = "Insert Variables (ServerId,Type,Parent,DataTypeId,Name,UserItem1,Unresolved,SortOrder) Values ("
            sSql &= gnServerId & ","
            sSql &= "1,"
            sSql &= nParent & ","
            sSql &= "1,"
            sSql &= "'" & Replace(sGroupName, "'", "''") & "',"
            sSql &= "-1,"  ' Wanted to tag it so people know it came from the import
            sSql &= "0,"
            sSql &= nNextSortOrder
            sSql &= "); Select SCOPE_IDENTITY() As Id;"
            oNestedReader = ExecuteSQLWithReturn(sSql, gsConnectionString, 30)
            If oNestedReader.Read = True Then
                Return oNestedReader("Id")
            End If

        Catch oEx As Exception
            MsgBox(oEx.ToString)
        Finally
            If oReader Is Nothing = False Then If oReader.IsClosed = False Then oReader.Close()
            If oNestedReader Is Nothing = False Then If oNestedReader.IsClosed = False Then oNestedReader.Close()
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Walks a backslash-separated path from the root and returns the Id of the last level.
    ''' Example: for "Plant\Line1\Pumps", InsertGroup(0,"Plant") returns 12, (12,"Line1") returns
    ''' 15, and (15,"Pumps") returns 20, so the result is 20.
    ''' </summary>
    Private Function InsertFullGroup(ByVal sGroup As String) As Integer
        ' An empty path means the top level, parent 0.
        If sGroup = "" Then Return 0
        Dim oGroups As Object = Split(sGroup, "\")
        Dim nCurrentParent As Integer = 0
        For nLoop As Integer = LBound(oGroups) To UBound(oGroups)
            ' Each level's Id becomes the parent of the next; a -1 from a failed level is passed
            ' on as the next parent.
            nCurrentParent = InsertGroup(nCurrentParent, oGroups(nLoop))
        Next
        Return nCurrentParent
    End Function


    ''' <summary>
    ''' Row count from the last pre-scan, used as the total in the progress text; a load run without
    ''' a fresh pre-scan shows a stale total.
    ''' </summary>
    Public nCSVLineCount As Integer = 0
    ''' <summary>
    ''' Counts data rows and sets bInFile on the first message whose sTagName matches column 2 of
    ''' any row. LoadGenericCSVFile imports only rows whose message is marked, so this must run
    ''' first.
    ''' </summary>
    Public Sub PreScanGenericCSVFile(ByVal oImportMessageInfoList As List(Of ImportMessageInfo), ByVal sFileName As String, ByVal otxtLog As TextBox)
        Dim oFileReader As FileIO.TextFieldParser = Nothing
        Try
            nCSVLineCount = 0

            otxtLog.AppendText("Pre-Scanning file " & sFileName & "." & vbCrLf)
            oFileReader = New FileIO.TextFieldParser(sFileName)
            oFileReader.TextFieldType = FileIO.FieldType.Delimited
            oFileReader.Delimiters = New String() {","}
            oFileReader.HasFieldsEnclosedInQuotes = True
            Dim bFirstLine As Boolean = True
            Do While oFileReader.EndOfData = False
                Try
                    Dim sFields As String() = oFileReader.ReadFields
                    ' The first row is a header and is replaced by the next row, so the count
                    ' excludes it. If the file holds only a header, the header itself is processed
                    ' as data.
                    If bFirstLine = True Then
                        If oFileReader.EndOfData = False Then sFields = oFileReader.ReadFields
                        bFirstLine = False
                    End If
                    If sFields Is Nothing = False Then
                        nCSVLineCount += 1
                        Dim oImportMessageInfoMatch As ImportMessageInfo = Nothing
                        ' Column 2 holds the message name. A row with fewer than three fields
                        ' throws IndexOutOfRangeException, which goes to the outer Catch and ends
                        ' the scan.
                        Dim sTagNameToLower As String = LCase(sFields(2))
                        ' Only the first case-insensitive match is marked, even if several
                        ' messages share the name.
                        For Each oImportMessageInfo As ImportMessageInfo In oImportMessageInfoList
                            If LCase(oImportMessageInfo.sTagName) = sTagNameToLower Then
                                oImportMessageInfoMatch = oImportMessageInfo
                                Exit For
                            End If
                        Next
                        If oImportMessageInfoMatch Is Nothing = False Then
                            oImportMessageInfoMatch.bInFile = True
                        End If
                    End If
                Catch oEx1 As FileIO.MalformedLineException
                    ' A malformed line is reported and skipped; the loop goes on with the next
                    ' line.
                    MsgBox("Possible malformed line." & vbCrLf & oEx1.ToString)
                End Try
            Loop
        Catch oEx As Exception
            MsgBox("Unexpected error:" & vbCrLf & oEx.ToString)
        Finally
            If oFileReader Is Nothing = False Then oFileReader.Close()
            oFileReader = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sends the line to the on-screen log and to LogError.
    ''' </summary>
    Public Sub LogToTextBoxAndFile(ByVal otxtLog As TextBox, ByVal sLine As String)
        otxtLog.AppendText(sLine & vbCrLf)
        LogError(sLine)
    End Sub
    ''' <summary>
    ''' Same as LogToTextBoxAndFile plus a message box, which blocks the import until it is
    ''' dismissed.
    ''' </summary>
    Private Sub LogToTextBoxAndFileAndMsgbox(ByVal otxtLog As TextBox, ByVal sLine As String)
        otxtLog.AppendText(sLine & vbCrLf)
        LogError(sLine & vbCrLf)
        MsgBox(sLine)
    End Sub
    ''' <summary>
    ''' Imports one tag per data row. Columns: 0 name, 1 description, 2 message, 3 type, 4 byte (or
    ''' "byte.bit"), 5 bit, 6 group path, 7 units, 8 event category, 9 scale factor, 10 scale
    ''' offset, 11 and 12 user fields; optional "trend name" and "flags" columns follow from index
    ''' 13. It requires PreScanGenericCSVFile first, creates group rows as needed, and adds results
    ''' to oVariables only.
    ''' </summary>
    Public Sub LoadGenericCSVFile(ByVal oImportMessageInfoList As List(Of ImportMessageInfo), ByVal sFileName As String, _
                                  ByVal otxtLog As TextBox, ByVal lblLineProgress As Label, ByVal bParseTagsForGroupInformation As Boolean)
        Dim oFileReader As FileIO.TextFieldParser = Nothing

        Dim nLineCount As Integer = 0
        Try
            ' Read once before the loop instead of once per row.
            Dim bCustomParametersAvailable As Boolean = CustomParametersAvailable()

            ' Default trend: the first by ascending RawSampleRateMs, i.e. the fastest sampling; -1
            ' if the server has none.
            Dim nTrendId As Integer = GetTrendId()

            Dim nTrendFieldColumn As Integer = -1
            Dim oTrendList As List(Of TrendInfo) = Nothing

            Dim nFlagsFieldColumn As Integer = -1

            ' Refreshed on every import so the category names match the current database.
            LoadEGDEventCategories()
            LogToTextBoxAndFile(otxtLog, "Importing file " & sFileName & ".")
            oFileReader = New FileIO.TextFieldParser(sFileName)
            oFileReader.TextFieldType = FileIO.FieldType.Delimited
            oFileReader.Delimiters = New String() {","}
            oFileReader.HasFieldsEnclosedInQuotes = True
            Dim bFirstLine As Boolean = True
            Do While oFileReader.EndOfData = False
                Try
                    Dim sFields As String() = oFileReader.ReadFields

                    ' The header row locates the optional columns by case-insensitive text; the
                    ' trend list is loaded only when a "trend name" column exists.
                    If bFirstLine = True Then
                        If UBound(sFields) >= 13 Then
                            For nLoopColumns As Integer = 13 To UBound(sFields)
                                If LCase(sFields(nLoopColumns)) = "trend name" Then
                                    nTrendFieldColumn = nLoopColumns
                                    oTrendList = GetTrendList()
                                End If
                                If LCase(sFields(nLoopColumns)) = "flags" Then
                                    nFlagsFieldColumn = nLoopColumns
                                End If
                            Next
                        End If

                        ' As in the pre-scan, the header is replaced by the next row so line
                        ' numbering matches.
                        If oFileReader.EndOfData = False Then sFields = oFileReader.ReadFields
                        bFirstLine = False
                    End If
                    Dim bSuccess As Boolean = True
                    If sFields Is Nothing = False Then
                        nLineCount += 1
                        If lblLineProgress Is Nothing = False Then
                            lblLineProgress.Text = "Processing Line # " & nLineCount & " / " & nCSVLineCount
                            ' Yields to the UI every 20 rows and on the last row, keeping the form
                            ' responsive without paying that cost on each line.
                            If nLineCount = nCSVLineCount Or nLineCount Mod 20 = 0 Then
                                Application.DoEvents()
                            End If
                        End If
                        ' A row is skipped when the name is empty or columns 1 to 5 are all empty.
                        ' Rows with fewer than six fields throw into the outer Catch, which ends
                        ' the import.
                        If sFields(0) = "" Then
                            bSuccess = False
                        ElseIf sFields(1) = "" And sFields(2) = "" And sFields(3) = "" And sFields(4) = "" And sFields(5) = "" Then
                            bSuccess = False
                        End If
                        If bSuccess = True Then
                            Dim oVariable As New Variable
                            oVariable.nVariableType = VariableTypeEnum.GenericCSV
                            oVariable.sName = sFields(0)
                            Dim sCustomGroup As String = ""
                            ' Column 6 can carry a full backslash-separated group path.
                            If sFields(6) Is Nothing = False Then
                                If sFields(6) <> "" Then
                                    sCustomGroup = sFields(6)
                                End If
                            End If
                            ' A trailing backslash is dropped: "Area\" becomes "Area", and a lone
                            ' "\" means the top level.
                            If Right(sCustomGroup, 1) = "\" Then
                                If sCustomGroup = "\" Then
                                    sCustomGroup = ""
                                Else
                                    sCustomGroup = Left(sCustomGroup, Len(sCustomGroup) - 1)
                                End If
                            End If
                            ' Backslashes in the name turn into dots, e.g. "Area1\Pump\Speed"
                            ' becomes "Area1.Pump.Speed".
                            If InStr(oVariable.sName, "\") Then
                                Dim oSplit As Object = Split(oVariable.sName, "\")
                                oVariable.sName = Replace(oVariable.sName, "\", ".")
                                '-- We may not want to parse out the groups.. We may have the entire group hierarchy in column 6 
                                '-- Depending on how the import is set up. 
                                If bParseTagsForGroupInformation Then
                                    ' Every segment except the last is appended to the group path:
                                    ' with an empty column 6 this gives "Area1\Pump"; with column
                                    ' 6 "Plant" it gives "Plant\Area1\Pump".
                                    For nLoop As Integer = LBound(oSplit) To UBound(oSplit) - 1
                                        If sCustomGroup <> "" Then sCustomGroup &= "\"
                                        sCustomGroup &= oSplit(nLoop)
                                    Next
                                End If
                            End If


                            ' sAlias keeps the trimmed original so a change can be logged.
                            ' Example: "Tank 1 Level (ft)" becomes "Tank_1_Level_ft", because
                            ' spaces turn into underscores and parentheses are dropped.
                            oVariable.sName = Trim(oVariable.sName)
                            Dim sAlias As String = oVariable.sName
                            oVariable.sName = Replace(oVariable.sName, " ", "_")
                            oVariable.sName = Replace(oVariable.sName, "/", "_")
                            oVariable.sName = Replace(oVariable.sName, "-", "_")
                            oVariable.sName = Replace(oVariable.sName, ">", "GT")
                            oVariable.sName = Replace(oVariable.sName, "<", "LT")
                            oVariable.sName = Replace(oVariable.sName, "#", "N")
                            oVariable.sName = Replace(oVariable.sName, "&", "AND")
                            oVariable.sName = Replace(oVariable.sName, ",", "")
                            oVariable.sName = Replace(oVariable.sName, "=", "_EQ_")
                            oVariable.sName = Replace(oVariable.sName, "(", "")
                            oVariable.sName = Replace(oVariable.sName, ")", "")
                            oVariable.sName = Replace(oVariable.sName, "[", "_")
                            oVariable.sName = Replace(oVariable.sName, "]", "")
                            ' Renames are only logged; the cleaned name is what gets stored.
                            If sAlias <> oVariable.sName Then LogToTextBoxAndFile(otxtLog, "Tag '" & sAlias & "' has invalid characters in it.  Changed to '" & oVariable.sName & "'.")

                            ' Names over 48 characters are logged but still imported.
                            If Len(oVariable.sName) > 48 Then LogToTextBoxAndFile(otxtLog, "Tag '" & oVariable.sName & "' has too many characters.  The maximum tag length is 48 characters.  This tag will be inserted into the database but will NOT be loaded correctly by the kernel.")

                            ' Only descriptions with text are considered for the custom byte
                            ' rewrite below.
                            oVariable.sDescription = sFields(1)
                            If oVariable.sDescription <> "" Then
                                If bCustomParametersAvailable Then
                                    Dim bFixDegreeCharacters As Boolean = GetCustomParameter("FixDegreeCharacters", "false") = "true"
                                    If bFixDegreeCharacters Then
                                        ' The description is round-tripped through code page 437,
                                        ' and every byte equal to 63 is changed to 167 before
                                        ' decoding back.
                                        Dim oEncoding As Encoding = Encoding.GetEncoding("IBM437")
                                        Dim oBytes() As Byte = oEncoding.GetBytes(oVariable.sDescription)
                                        For nByteLoop = LBound(oBytes) To UBound(oBytes)
                                            If oBytes(nByteLoop) = 63 Then oBytes(nByteLoop) = 167
                                        Next
                                        oVariable.sDescription = oEncoding.GetString(oBytes)
                                    End If
                                End If
                            End If


                            ' The event text defaults to the description.
                            oVariable.sEventText = oVariable.sDescription
                            oVariable.nMessageId = -1

                            Dim sMessageName As String = LCase(sFields(2))

                            ' Only messages marked by PreScanGenericCSVFile are candidates, and
                            ' the first name match wins.
                            For Each oImportMessageInfo As ImportMessageInfo In oImportMessageInfoList
                                If oImportMessageInfo.bInFile = True Then
                                    If LCase(oImportMessageInfo.sTagName) = sMessageName Then
                                        oVariable.nMessageId = oImportMessageInfo.nId
                                        Exit For
                                    End If
                                End If
                            Next

                            ' Rows whose message is not being imported are dropped without a log
                            ' entry.
                            If oVariable.nMessageId = -1 Then
                                '-- Variable is in a message that we are not importing
                            Else
                                oVariable.sDataType = LCase(sFields(3))
                                ' Normalises type names, e.g. "WORD" becomes int, "Int32" becomes
                                ' dint, "boolean" becomes bool and "Byte" becomes sint. A plain
                                ' "int" maps to dint while "int16" maps to int. An unknown type is
                                ' logged and the row dropped.
                                Select Case oVariable.sDataType
                                    Case "int16", "word"
                                        oVariable.sDataType = "int"
                                    Case "int", "int32", "dint", "lint", "dword"
                                        oVariable.sDataType = "dint"
                                    Case "bit", "bool", "boolean"
                                        oVariable.sDataType = "bool"
                                    Case "real", "float", "real32"
                                        oVariable.sDataType = "real"
                                    Case "byte"
                                        oVariable.sDataType = "sint"
                                    Case Else
                                        bSuccess = False
                                        LogToTextBoxAndFile(otxtLog, "Invalid data type '" & sFields(3) & "' for tag '" & oVariable.sName & "'")
                                End Select
                                If bSuccess = True Then
                                    '-- Default to the TrendId of the shortest trend (usually "live" unless the customer changed it)
                                    If nTrendFieldColumn = -1 Then
                                        ' Without a trend column every tag gets the default
                                        ' fastest trend.
                                        oVariable.nTrendId = nTrendId
                                    Else
                                        ' With a trend column the cell must equal a trend name
                                        ' after lower-casing. A blank cell leaves -1 silently; an
                                        ' unknown name also leaves -1 but is logged.
                                        oVariable.nTrendId = -1
                                        For Each oTrendInfo As TrendInfo In oTrendList
                                            If oTrendInfo.Name = LCase(sFields(nTrendFieldColumn)) Then
                                                oVariable.nTrendId = oTrendInfo.Id
                                                Exit For
                                            End If
                                        Next
                                        '-- Note: Trend is optional
                                        If LCase(sFields(nTrendFieldColumn)) <> "" Then
                                            If oVariable.nTrendId = -1 Then
                                                LogToTextBoxAndFile(otxtLog, "Invalid trend '" & sFields(nTrendFieldColumn) & "' for tag '" & oVariable.sName & "'")
                                            End If
                                        End If
                                    End If
                                    ' A numeric flags cell replaces the default mask of 0, e.g.
                                    ' "6" gives 6; blank or non-numeric cells leave it unchanged.
                                    If nFlagsFieldColumn <> -1 Then
                                        Dim sFlags As String = sFields(nFlagsFieldColumn)
                                        If sFlags <> "" Then
                                            If IsNumeric(sFlags) Then
                                                oVariable.nFlags = Val(sFlags)
                                            End If
                                        End If
                                    End If
                                    '-- WE HAVE A BIG PROBLEM IF THEY ARE IMPORTING BIT PACKED DATA
                                    If oVariable.sDataType = "bool" Then

                                        ' For bools, "12.3" in column 4 means byte 12, bit 3, and
                                        ' column 5 is ignored. Otherwise columns 4 and 5 give byte
                                        ' and bit, with blanks treated as 0. Non-numeric text
                                        ' throws InvalidCastException into the outer Catch, which
                                        ' ends the import.
                                        If InStr(sFields(4), ".") > 0 Then
                                            Dim oSplit As Object = Split(sFields(4), ".")
                                            oVariable.nByteOffset = oSplit(0)
                                            oVariable.nBitOffset = oSplit(1)
                                        Else
                                            If sFields(4) = "" Then sFields(4) = "0" '-- 6/25/2010
                                            If sFields(5) = "" Then sFields(5) = "0" '-- 6/25/2010
                                            oVariable.nByteOffset = sFields(4)
                                            oVariable.nBitOffset = sFields(5)
                                        End If
                                    Else
                                        ' Other types take column 4 as the byte offset and bit 0;
                                        ' a blank or non-numeric column 4 fails conversion and
                                        ' ends the import through the outer Catch.
                                        oVariable.nByteOffset = sFields(4)
                                        oVariable.nBitOffset = 0
                                    End If
                                    ' InsertFullGroup returns 0 for an empty path, so ungrouped
                                    ' tags sit at the top level.
                                    If sCustomGroup <> "" Then
                                        oVariable.nParentId = InsertFullGroup(sCustomGroup)
                                    Else
                                        oVariable.nParentId = InsertFullGroup(sCustomGroup)
                                    End If
                                    oVariable.sUnits = sFields(7)
                                    ' Case-insensitive lookup in the map loaded by
                                    ' LoadEGDEventCategories; -1 when absent.
                                    If oEGDEventCategories.ContainsKey(LCase(sFields(8))) Then
                                        oVariable.nEventCategoryId = oEGDEventCategories(LCase(sFields(8)))
                                    Else
                                        oVariable.nEventCategoryId = -1
                                    End If
                                    If sFields(8) <> "" Then
                                        If oVariable.nEventCategoryId = -1 Then
                                            LogToTextBoxAndFile(otxtLog, "Invalid event category '" & sFields(8) & "' for tag '" & oVariable.sName & "'")
                                        End If
                                    End If
                                    ' Blank scale factor defaults to 1 and blank scale offset to 0
                                    ' before conversion to Single.
                                    If sFields(9) = "" Then sFields(9) = 1
                                    oVariable.fsScaleFactor = sFields(9)
                                    If sFields(10) = "" Then sFields(10) = 0
                                    oVariable.fsScaleOffset = sFields(10)
                                    oVariable.sUser1 = sFields(11)
                                    oVariable.sUser2 = sFields(12)
                                    ' For a repeated name the first row wins and later ones are
                                    ' only logged.
                                    If oVariables.ContainsKey(oVariable.sName) Then
                                        LogToTextBoxAndFile(otxtLog, "Duplicate tag '" & oVariable.sName & "'.  It will not be imported.")
                                    Else
                                        oVariables.Add(oVariable.sName, oVariable)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Catch oEx1 As FileIO.MalformedLineException
                    LogToTextBoxAndFileAndMsgbox(otxtLog, "Possible malformed line." & vbCrLf & oEx1.ToString)
                End Try
            Loop
        Catch oEx As Exception
            LogToTextBoxAndFileAndMsgbox(otxtLog, "Unexpected error:" & vbCrLf & oEx.ToString)
        Finally
            If oFileReader Is Nothing = False Then oFileReader.Close()
            oFileReader = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Trend row as used for name matching; Name is stored lower-cased so it can be compared with
    ''' lower-cased CSV cells.
    ''' </summary>
    Private Class TrendInfo
        Public Id As Integer
        Public Name As String
    End Class
    ''' <summary>
    ''' All trends for this server, fastest sampling first. Errors are swallowed, so the caller may
    ''' get a partial or empty list.
    ''' </summary>
    Private Function GetTrendList() As List(Of TrendInfo)
        Dim sSql As String = ""
        Dim oReader As SqlClient.SqlDataReader = Nothing

        Dim oTrends As New List(Of TrendInfo)


        Try
            oReader = ExecuteSQLWithReturn("Select * From Trends Where ServerId=" & gnServerId & " Order By RawSampleRateMs ASC", gsConnectionString, 30)
            Do While oReader.Read
                Dim oTrend As New TrendInfo
                oTrend.Id = oReader("Id")
                oTrend.Name = LCase(GetCleanValue(oReader("Name")))
                oTrends.Add(oTrend)
            Loop
        Catch oEx As Exception
        Finally
            If oReader Is Nothing = False Then If oReader.IsClosed = False Then oReader.Close()
        End Try

        Return oTrends
    End Function

    ''' <summary>
    ''' Id of the fastest-sampling trend, or -1 when there is none or the query fails; the Finally
    ''' closes the reader on every path.
    ''' </summary>
    Private Function GetTrendId() As Integer
        Dim sSql As String = ""
        Dim oReader As SqlClient.SqlDataReader = Nothing
        Try
            oReader = ExecuteSQLWithReturn("Select Top 1 * From Trends Where ServerId=" & gnServerId & " Order By RawSampleRateMs ASC", gsConnectionString, 30)
            If oReader.Read Then
                Return oReader("Id")
            End If
        Catch oEx As Exception
        Finally
            If oReader Is Nothing = False Then If oReader.IsClosed = False Then oReader.Close()
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Counts every row and sets bInFile on a message when a 'tag' row with an empty alias column
    ''' names it. The alias rows of LoadCSVFile only match marked messages, so this must run before
    ''' the load.
    ''' </summary>
    Public Sub PreScanCSVFile(ByVal oImportMessageInfoList As List(Of ImportMessageInfo), ByVal sFileName As String, ByVal otxtLog As TextBox)
        Dim sDI48List As String = ""
        Dim oFileReader As FileIO.TextFieldParser = Nothing
        nCSVLineCount = 0
        otxtLog.AppendText("Pre-Scanning file " & sFileName & "." & vbCrLf)
        Try
            oFileReader = New FileIO.TextFieldParser(sFileName)
            oFileReader.TextFieldType = FileIO.FieldType.Delimited
            oFileReader.Delimiters = New String() {","}
            oFileReader.HasFieldsEnclosedInQuotes = True
            Do While oFileReader.EndOfData = False
                Try
                    Dim sFields As String() = oFileReader.ReadFields
                    If sFields Is Nothing = False Then
                        nCSVLineCount += 1
                        ' Column 0 holds the record type; only 'tag' rows affect the messages, and
                        ' unknown types are echoed to the console.
                        Select Case LCase(sFields(0))
                            Case "remark"
                                '-- Not sure about the remark.. One of these could contain a DataType Definition and it is especially painful in an Indramat File
                            Case "alias"
                            Case "comment"
                            Case "tag"
                                Try
                                    '-- I need to call "Replace" around aliasnames, comment, msgname, name, and stringdefault
                                    Dim sMNAME As String = Replace(LCase(sFields(2)), Chr(34), "")

                                    ' Column 2 (lower-cased, double quotes removed) is matched
                                    ' against sTagName, but only for messages of the
                                    ' MessageTypeEnum kind compared on the next line.
                                    Dim bFoundMatchingMessage As Boolean = False
                                    Dim oImportMessageInfo As ImportMessageInfo = Nothing

                                    For Each oIMI As ImportMessageInfo In oImportMessageInfoList
                                        If oIMI.nMessageType = MessageTypeEnum.MicroLogixMessageId Then
                                            '-- This check SHOULD be good enough
                                            If LCase(oIMI.sTagName) = sMNAME Then
                                                oImportMessageInfo = oIMI
                                                bFoundMatchingMessage = True
                                                '-- Didn't do a break here before. It could go through and find more than 1 IMessageInfo if the
                                                '-- same tag name was in more than 1 message type.  Not sure that would even happen.
                                                '-- But even if it did, I think matching the first would be fine.
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    Dim sAliasName As String = Replace(LCase(sFields(1)), Chr(34), "")
                                    ' Only a 'tag' row with an empty alias column marks its
                                    ' message; rows that name an alias do not.
                                    If bFoundMatchingMessage = True And sAliasName = "" Then
                                        oImportMessageInfo.bInFile = True
                                    End If

                                Catch oEx1 As Exception
                                    MsgBox("Possible malformed 'tag' line." & vbCrLf & oEx1.ToString)
                                End Try
                            Case "type"
                            Case Else
                                Console.WriteLine(sFields(0))
                        End Select

                    End If
                Catch oEx1 As FileIO.MalformedLineException
                    MsgBox("Possible malformed line." & vbCrLf & oEx1.ToString)
                End Try
            Loop
        Catch oEx As Exception
            MsgBox("Unexpected error:" & vbCrLf & oEx.ToString)
        Finally
            If oFileReader Is Nothing = False Then oFileReader.Close()
            oFileReader = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Count and comma-separated list of over-long visible names, reset at the start of LoadCSVFile
    ''' and filled by the data-type helpers.
    ''' </summary>
    Private nTooLongTags As Integer
    Private sTooLongTags As String
    ''' <summary>
    ''' Reads a record-typed CSV: 'alias' rows become tags, 'comment' rows overwrite descriptions,
    ''' and 'tag' rows set a message's element type or expand a structured type from an XML file. A
    ''' final pass fills in byte offsets left pending by alias rows. Needs PreScanCSVFile first for
    ''' bInFile and the progress total.
    ''' </summary>
    Public Sub LoadCSVFile(ByVal oImportMessageInfoList As List(Of ImportMessageInfo), ByVal sFileName As String, ByVal otxtLog As TextBox, ByVal lblLineProgress As Label)
        Dim sXmlPath As String = ""
        ' Once an XML file has been loaded, later structured 'tag' rows skip the Yes/No prompt.
        ' Answering No, or cancelling the file dialog, leaves it False, so the next such row asks
        ' again.
        Dim bHaveAskedAboutXmlStructure As Boolean = False
        Dim sDataTypeGroup As String
        Dim sUnused As String = ""
        Dim oVariable As Variable
        ' Abbreviations are loaded at most once per run, at the first structured 'tag' row.
        Dim bHaveInitedDatatypeNameAbbreviations As Boolean = False
        nTooLongTags = 0
        sTooLongTags = ""

        ' Cleared so this run loads a fresh copy from the database before the first data-type
        ' parse.
        oDataTypeTagAbbreviations = Nothing

        Dim oFileReader As FileIO.TextFieldParser = Nothing
        LogToTextBoxAndFile(otxtLog, "Importing file " & sFileName & ".")
        Dim nLineCount As Integer = 0
        Try
            oFileReader = New FileIO.TextFieldParser(sFileName)
            oFileReader.TextFieldType = FileIO.FieldType.Delimited
            oFileReader.Delimiters = New String() {","}
            oFileReader.HasFieldsEnclosedInQuotes = True
            Do While oFileReader.EndOfData = False
                Try
                    Dim sFields As String() = oFileReader.ReadFields
                    If sFields Is Nothing = False Then
                        nLineCount += 1
                        If lblLineProgress Is Nothing = False Then
                            lblLineProgress.Text = "Processing Line # " & nLineCount & " / " & nCSVLineCount
                            If nLineCount = nCSVLineCount Or nLineCount Mod 20 = 0 Then
                                Application.DoEvents()
                            End If
                        End If
                        ' Record type in column 0, compared case-insensitively.
                        Select Case LCase(sFields(0))
                            Case "remark"
                                '-- Not sure about the remark.. One of these could contain a DataType Definition and it is especially painful in an Indramat File
                            Case "alias"

                                ' Alias rows use column 2 for the alias name, column 3 for the
                                ' description and column 5 for the device address, which is
                                ' lower-cased. Any exception, including a repeated alias name, is
                                ' logged and shown, and the row is skipped.
                                Try
                                    '-- I need to call "Replace" around aliasnames, comment, msgname, name, and stringdefault
                                    Dim sAliasName As String = Replace(sFields(2), Chr(34), "")
                                    Dim sTextDescription As String = Replace(sFields(3), Chr(34), "")
                                    Dim sICPDevAddr As String = Replace(LCase(sFields(5)), Chr(34), "")

                                    ' Bracketed form "<message>[<index>][.<part>]", e.g.
                                    ' "msg[5].int_1.3".
                                    Dim nBracket1 As Integer = InStr(sICPDevAddr, "[")
                                    If nBracket1 > 0 Then
                                        Dim sMNAME As String = Left(sICPDevAddr, nBracket1 - 1)
                                        Dim bFoundMatchingMessage As Boolean = False
                                        Dim nMessageId As Integer = -1
                                        Dim sArrayNum As String
                                        Dim oImportMessageInfo As ImportMessageInfo = Nothing
                                        For Each oIMI As ImportMessageInfo In oImportMessageInfoList
                                            ' Only messages marked by PreScanCSVFile and of the
                                            ' compared type can own an alias.
                                            If oIMI.bInFile = True And oIMI.nMessageType = MessageTypeEnum.MicroLogixMessageId Then
                                                If LCase(oIMI.sTagName) = sMNAME Then
                                                    nMessageId = oIMI.nId
                                                    oImportMessageInfo = oIMI
                                                    bFoundMatchingMessage = True
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        If bFoundMatchingMessage Then
                                            oVariable = New Variable
                                            oVariable.nMessageId = nMessageId
                                            ' The search for "]" starts at the "[" position; "[5]"
                                            ' gives index 5, and a non-numeric index leaves
                                            ' nArrayOffset at 0.
                                            Dim nBracket2 As Integer = InStr(nBracket1, sICPDevAddr, "]")
                                            If nBracket2 > 0 Then
                                                sArrayNum = Mid(sICPDevAddr, nBracket1 + 1, nBracket2 - nBracket1 - 1)
                                                If IsNumeric(sArrayNum) Then oVariable.nArrayOffset = sArrayNum
                                            End If

                                            ' The text after the first dot is examined. "int_0" or
                                            ' "int_1" picks the low or high 16-bit half, and a
                                            ' further ".n" makes it a bool at bit n; any other
                                            ' text is taken as a bit number of the element. With
                                            ' no dot at all, the type is left empty and later
                                            ' inherited from the message.
                                            Dim nDotPosition As Integer = InStr(sICPDevAddr, ".")
                                            If nDotPosition > 0 Then
                                                sArrayNum = Right(sICPDevAddr, Len(sICPDevAddr) - nDotPosition)
                                                If Left(sArrayNum, 5) = "int_0" Or Left(sArrayNum, 5) = "int_1" Then
                                                    oVariable.sDataType = "int"
                                                    If Left(sArrayNum, 5) = "int_1" Then oVariable.bHighInt = True
                                                    nDotPosition = InStr(sArrayNum, ".")
                                                    If nDotPosition > 0 Then
                                                        sArrayNum = Right(sArrayNum, Len(sArrayNum) - nDotPosition)
                                                        If IsNumeric(sArrayNum) Then oVariable.nBitOffset = sArrayNum
                                                        oVariable.sDataType = "bool"
                                                    End If
                                                Else
                                                    If IsNumeric(sArrayNum) Then oVariable.nBitOffset = sArrayNum
                                                    oVariable.sDataType = "bool"
                                                End If
                                            End If
                                            oVariable.sName = sAliasName
                                            oVariable.sDescription = sTextDescription
                                            ' The byte offset waits for the post-pass because the
                                            ' message's element size may come from a 'tag' row
                                            ' later in the file.
                                            oVariable.bNeedByteOffset = True
                                            ' 0 for read messages; write messages get the output
                                            ' bit.
                                            oVariable.nFlags = IIf(oImportMessageInfo.bRead, 0, 2 ^ nOutputBitNumber)
                                            oVariables.Add(sAliasName, oVariable)
                                            oVariablesByLowerCaseTagName.Add(LCase(sAliasName), oVariable)
                                        End If
                                    Else
                                        '-- See if there are alternatives
                                        If InStr(sICPDevAddr, ".") > 0 Then
                                            ' Dotted form "<message>.<type name><byte
                                            ' offset>[.<bit>]": segment 0 is the message, segment
                                            ' 1 combines a type name constant with the byte
                                            ' offset, and segment 2 is the bit for packed
                                            ' booleans.
                                            Dim oSplit As Object = Split(sICPDevAddr, ".")
                                            Dim bFoundMatchingMessage As Boolean = False
                                            Dim nMessageId As Integer = -1

                                            Dim oImportMessageInfo As ImportMessageInfo = Nothing
                                            For Each oIMI As ImportMessageInfo In oImportMessageInfoList
                                                If oIMI.bInFile = True And oIMI.nMessageType = MessageTypeEnum.MicroLogixMessageId Then
                                                    If LCase(oIMI.sTagName) = oSplit(0) Then
                                                        nMessageId = oIMI.nId
                                                        oImportMessageInfo = oIMI
                                                        bFoundMatchingMessage = True
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                            If bFoundMatchingMessage Then
                                                Dim bUsefulData As Boolean = True
                                                oVariable = New Variable
                                                oVariable.nMessageId = nMessageId
                                                '-- IMPORTANT: we have to handle "Pack" data.. (i.e. floating point values were placed into integers)
                                                If InStr(oSplit(1), LCase(sPackedBitName)) > 0 Or InStr(oSplit(1), LCase(sOldPackedBitName)) > 0 Then
                                                    ' The first type name found in segment 1 decides the
                                                    ' type, so the order of these tests matters whenever
                                                    ' one constant contains another. Packed bits are
                                                    ' tested first.
                                                    oVariable.sDataType = "bool"
                                                    ' Removing the current name constant must leave a
                                                    ' number; otherwise the older spelling is tried, and
                                                    ' if neither leaves a number the byte offset stays
                                                    ' 0.
                                                    If IsNumeric(Replace(oSplit(1), LCase(sPackedBitName), "")) Then
                                                        oVariable.nByteOffset = Replace(oSplit(1), LCase(sPackedBitName), "")
                                                    Else
                                                        If IsNumeric(Replace(oSplit(1), LCase(sOldPackedBitName), "")) Then
                                                            oVariable.nByteOffset = Replace(oSplit(1), LCase(sOldPackedBitName), "")
                                                        End If
                                                    End If
                                                    ' Segment 2 is required for packed bits; without it
                                                    ' the index throws, and the alias handler logs the
                                                    ' row.
                                                    oVariable.nBitOffset = oSplit(2)
                                                ElseIf InStr(oSplit(1), LCase(sDIntName)) > 0 Or InStr(oSplit(1), LCase(sOldDIntName)) > 0 Then
                                                    oVariable.sDataType = "dint"
                                                    If IsNumeric(Replace(oSplit(1), LCase(sDIntName), "")) Then
                                                        oVariable.nByteOffset = Replace(oSplit(1), LCase(sDIntName), "")
                                                    Else
                                                        If IsNumeric(Replace(oSplit(1), LCase(sOldDIntName), "")) Then
                                                            oVariable.nByteOffset = Replace(oSplit(1), LCase(sOldDIntName), "")
                                                        End If
                                                    End If
                                                ElseIf InStr(oSplit(1), LCase(sSIntName)) > 0 Or InStr(oSplit(1), LCase(sOldSIntName)) > 0 Then
                                                    oVariable.sDataType = "sint"
                                                    If IsNumeric(Replace(oSplit(1), LCase(sSIntName), "")) Then
                                                        oVariable.nByteOffset = Replace(oSplit(1), LCase(sSIntName), "")
                                                    Else
                                                        If IsNumeric(Replace(oSplit(1), LCase(sOldSIntName), "")) Then
                                                            oVariable.nByteOffset = Replace(oSplit(1), LCase(sOldSIntName), "")
                                                        End If
                                                    End If
                                                ElseIf InStr(oSplit(1), LCase(sIntName)) > 0 Or InStr(oSplit(1), LCase(sOldIntName)) > 0 Then
                                                    oVariable.sDataType = "int"
                                                    If IsNumeric(Replace(oSplit(1), LCase(sIntName), "")) Then
                                                        oVariable.nByteOffset = Replace(oSplit(1), LCase(sIntName), "")
                                                    Else
                                                        If IsNumeric(Replace(oSplit(1), LCase(sOldIntName), "")) Then
                                                            oVariable.nByteOffset = Replace(oSplit(1), LCase(sOldIntName), "")
                                                        End If
                                                    End If
                                                ElseIf InStr(oSplit(1), LCase(sRealName)) > 0 Or InStr(oSplit(1), LCase(sOldRealName)) > 0 Then
                                                    oVariable.sDataType = "real"
                                                    If IsNumeric(Replace(oSplit(1), LCase(sRealName), "")) Then
                                                        oVariable.nByteOffset = Replace(oSplit(1), LCase(sRealName), "")
                                                    Else
                                                        If IsNumeric(Replace(oSplit(1), LCase(sOldRealName), "")) Then
                                                            oVariable.nByteOffset = Replace(oSplit(1), LCase(sOldRealName), "")
                                                        End If
                                                    End If
                                                Else
                                                    ' An unrecognised segment means the row is ignored.
                                                    bUsefulData = False
                                                End If
                                                If bUsefulData = True Then
                                                    oVariable.sName = sAliasName
                                                    oVariable.sDescription = sTextDescription
                                                    ' The offset is already final here, so the post-pass
                                                    ' skips these tags.
                                                    oVariable.bNeedByteOffset = False
                                                    oVariable.nFlags = IIf(oImportMessageInfo.bRead, 0, 2 ^ nOutputBitNumber)
                                                    oVariables.Add(sAliasName, oVariable)
                                                    oVariablesByLowerCaseTagName.Add(LCase(sAliasName), oVariable)
                                                End If
                                            End If
                                        End If
                                    End If
                                Catch oEx1 As Exception
                                    LogToTextBoxAndFileAndMsgbox(otxtLog, "Possible malformed 'alias' line." & vbCrLf & oEx1.ToString)
                                End Try
                            ' Column 5 names the tag and column 3 holds the comment. The tag id is
                            ' rewritten so "Pump[3]" becomes "Pump_3", then looked up exactly,
                            ' then in the capitalised variant, then case-insensitively. An empty
                            ' comment or an unknown tag changes nothing.
                            Case "comment"
                                Dim sMNAME As String = Replace(LCase(sFields(2)), Chr(34), "")
                                Dim sCommentToAdd As String = Replace(sFields(3), Chr(34), "")
                                Dim sTAG_ID As String = Replace(sFields(5), Chr(34), "")
                                If sTAG_ID <> "" Then
                                    sTAG_ID = Replace(sTAG_ID, "]", "")
                                    sTAG_ID = Replace(sTAG_ID, "[", "_")
                                    ' Keeps the first character and lower-cases the rest, e.g.
                                    ' "PUMP_3" becomes "Pump_3".
                                    Dim sAlternativeTAG_ID As String = Left(sTAG_ID, 1) & LCase(Right(sTAG_ID, Len(sTAG_ID) - 1))
                                    If oVariables.ContainsKey(sTAG_ID) Then
                                        If sCommentToAdd <> "" Then oVariables(sTAG_ID).sDescription = sCommentToAdd
                                    ElseIf oVariables.ContainsKey(sAlternativeTAG_ID) Then
                                        If sCommentToAdd <> "" Then oVariables(sAlternativeTAG_ID).sDescription = sCommentToAdd
                                    ElseIf oVariablesByLowerCaseTagName.ContainsKey(LCase(sTAG_ID)) Then
                                        If sCommentToAdd <> "" Then oVariablesByLowerCaseTagName(LCase(sTAG_ID)).sDescription = sCommentToAdd
                                    End If
                                End If
                            ' 'tag' rows describe a whole message: column 1 must be empty, column
                            ' 2 names the message and column 4 gives its type. Unlike alias rows,
                            ' this match does not require bInFile.
                            Case "tag"

                                '-- I need to call "Replace" around aliasnames, comment, msgname, name, and stringdefault
                                Try
                                    Dim sMNAME As String = Replace(LCase(sFields(2)), Chr(34), "")
                                    Dim nPosOpenBracket As Integer
                                    Dim nPosCloseBracket As Integer
                                    Dim bFoundMatchingMessage As Boolean = False
                                    Dim oImportMessageInfo As ImportMessageInfo = Nothing
                                    For Each oIMI As ImportMessageInfo In oImportMessageInfoList
                                        If oIMI.nMessageType = MessageTypeEnum.MicroLogixMessageId Then
                                            If LCase(oIMI.sTagName) = sMNAME Then
                                                oImportMessageInfo = oIMI
                                                bFoundMatchingMessage = True
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    Dim sAliasName As String = Replace(LCase(sFields(1)), Chr(34), "")
                                    If bFoundMatchingMessage = True And sAliasName = "" Then
                                        Dim sDType As String = Replace(LCase(sFields(4)), Chr(34), "")
                                        nPosOpenBracket = InStr(sDType, "[")
                                        ' An array type such as "dint[100]" sets the message's
                                        ' element type to "dint" and its element size to 4.
                                        If nPosOpenBracket > 0 Then
                                            oImportMessageInfo.sDataType = Left(sDType, nPosOpenBracket - 1)
                                            nPosCloseBracket = InStr(nPosOpenBracket, sDType, "]")
                                            If nPosCloseBracket > 0 Then
                                                sDType = Mid(sDType, nPosOpenBracket + 1, nPosCloseBracket - nPosOpenBracket - 1)
                                            End If
                                            If Left(oImportMessageInfo.sDataType, 4) = "real" Then oImportMessageInfo.nItemByteSize = 4
                                            If Left(oImportMessageInfo.sDataType, 4) = "dint" Then oImportMessageInfo.nItemByteSize = 4
                                            ' Prefix tests give real and dint 4, int 2 and sint 1;
                                            ' "dig_io" and "udthighlowint" types also count as 4
                                            ' bytes. An unmatched type leaves the previous size,
                                            ' which is 0 by default.
                                            If Left(oImportMessageInfo.sDataType, 3) = "int" Then oImportMessageInfo.nItemByteSize = 2
                                            If Left(oImportMessageInfo.sDataType, 4) = "sint" Then oImportMessageInfo.nItemByteSize = 1
                                            If Left(oImportMessageInfo.sDataType, 6) = "dig_io" Or Left(oImportMessageInfo.sDataType, 13) = "udthighlowint" Then
                                                oImportMessageInfo.nItemByteSize = 4
                                            End If
                                        Else
                                            '-- Here is where we would recurse by parsing a data type into this message.. 
                                            If bHaveAskedAboutXmlStructure OrElse MsgBox("Are you using user defined data types?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                                ' A non-array type is treated as a structure whose
                                                ' layout must come from the XML file.
                                                If bHaveInitedDatatypeNameAbbreviations = False Then
                                                    InitDataTypeTagAbbreviations()
                                                    bHaveInitedDatatypeNameAbbreviations = True
                                                End If
                                                If sXmlPath = "" Then
                                                    Dim oOpenFileDialogStructureXml As New OpenFileDialog
                                                    oOpenFileDialogStructureXml.Title = "Browse to L5X file for this Logix Controller..."
                                                    oOpenFileDialogStructureXml.Filter = "L5X files (*.L5X)|*.L5X|All files (*.*)|*.*"
                                                    oOpenFileDialogStructureXml.FilterIndex = 1
                                                    ' Cancelling leaves sXmlPath empty, so this row is
                                                    ' not expanded.
                                                    If oOpenFileDialogStructureXml.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                                        sXmlPath = oOpenFileDialogStructureXml.FileName
                                                    End If
                                                End If
                                                If sXmlPath <> "" Then
                                                    ' Column 4 holds the structure type name that
                                                    ' ParseDataType looks up.
                                                    Dim sUDT As String = Replace(sFields(4), Chr(34), "")
                                                    Dim oXmlDoc As New Xml.XmlDocument
                                                    Dim nStartingOffset As Integer = 0
                                                    bHaveAskedAboutXmlStructure = True
                                                    ' The XML is reloaded from disk for each structured
                                                    ' 'tag' row.
                                                    oXmlDoc.Load(sXmlPath)

                                                    ' Groups from an earlier import of this message are
                                                    ' removed first, so rebuilding does not stack
                                                    ' duplicate groups.
                                                    DeleteGroups(oImportMessageInfo.nId)

                                                    Dim sMessageName As String = Replace(sFields(2), Chr(34), "")
                                                    ' The top-level group for the message, under the
                                                    ' root (parent 0) and named from column 2 in its
                                                    ' original case.
                                                    Dim nParentId As Integer = InsertDataTypeGroup(sMessageName, oImportMessageInfo.nId, 0)

                                                    ' Adds the member tags and leaves nStartingOffset at
                                                    ' the end of the structure.
                                                    ParseDataType(oXmlDoc, sMessageName, nParentId, sUDT, nStartingOffset, oImportMessageInfo)
                                                    While nStartingOffset Mod 4 <> 0 : nStartingOffset += 1 : End While
                                                    ' The length is padded to a multiple of 4 before
                                                    ' storing. For example, DINT, INT and SINT members
                                                    ' sit at 0, 4 and 6, end at 7, and store 8.
                                                    UpdateMessageLength(oImportMessageInfo, nStartingOffset)
                                                End If
                                            End If
                                        End If
                                    End If
                                Catch oEx1 As Exception
                                    LogToTextBoxAndFileAndMsgbox(otxtLog, "Possible malformed 'tag' line." & vbCrLf & oEx1.ToString) '-- 2/17/2008
                                End Try
                            Case "type"
                            Case Else
                                Console.WriteLine(sFields(0))
                        End Select
                    End If
                Catch oEx1 As FileIO.MalformedLineException
                    LogToTextBoxAndFileAndMsgbox(otxtLog, "Possible malformed line." & vbCrLf & oEx1.ToString)
                End Try
            Loop
        Catch oEx As Exception
            LogToTextBoxAndFileAndMsgbox(otxtLog, "Unexpected error:" & vbCrLf & oEx.ToString)
        Finally
            If oFileReader Is Nothing = False Then oFileReader.Close()
            oFileReader = Nothing
        End Try
        ' A single summary at the end lists every over-long visible name collected by the
        ' data-type helpers.
        If nTooLongTags > 0 Then
            LogToTextBoxAndFileAndMsgbox(otxtLog, "There were " & nTooLongTags & " tags that had a name > 48 characters.  These variables are in the database (the tag names were truncated at 50 characters) but will fail to load when the UHMI Kernel is restarted.  These tags can be made shorter by adding a Look Aside record to shorten the name (import will need to be re-run).  The tags that failed are:" & vbCrLf & sTooLongTags)
        End If

        ' Post-pass: for each tag with a pending offset, the first message with the same Id
        ' supplies the element size and default type.
        For Each kvp As KeyValuePair(Of String, Variable) In oVariables
            If kvp.Value.bNeedByteOffset Then
                For Each oImportMessageInfo As ImportMessageInfo In oImportMessageInfoList
                    If oImportMessageInfo.nId = kvp.Value.nMessageId Then
                        ' Byte offset = index × element size, plus 2 for the high half. For
                        ' example, index 5 with 4-byte elements and int_1 gives 22; with no 'tag'
                        ' row the size is 0, giving 0 or 2.
                        kvp.Value.nByteOffset = kvp.Value.nArrayOffset * oImportMessageInfo.nItemByteSize
                        If kvp.Value.bHighInt Then kvp.Value.nByteOffset += 2
                        ' Tags whose address carried no part after the index inherit the message's
                        ' element type.
                        If kvp.Value.sDataType = "" Then kvp.Value.sDataType = oImportMessageInfo.sDataType
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Runs only if at least one message is SLC-type. It asks for the folder holding the rack
    ''' tables, starting at the folder remembered in the per-user registry, and passes the chosen
    ''' folder to LoadSLC.
    ''' </summary>
    Public Sub FindMatchingPCLinkVariables(ByVal oImportMessageInfoList As List(Of ImportMessageInfo))
        Dim bAnyValidMessages As Boolean = False
        For Each oIMI As ImportMessageInfo In oImportMessageInfoList
            If oIMI.nMessageType = MessageTypeEnum.SLCMessageId Then
                bAnyValidMessages = True
                Exit For
            End If
        Next
        If bAnyValidMessages = False Then Exit Sub
        Dim oFolderBrowserDialog As New FolderBrowserDialog
        ' An empty stored path means the dialog opens at My Computer instead.
        Dim sSLCPath As String = GetUserRegistryValue("ServerManagement\Import", "SLCPath", "", False)
        If sSLCPath = "" Then
            oFolderBrowserDialog.RootFolder = Environment.SpecialFolder.MyComputer
        Else
            oFolderBrowserDialog.SelectedPath = sSLCPath
        End If

        If (oFolderBrowserDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            ' The folder is remembered only when the user confirms; cancelling imports nothing.
            SetUserRegistryValue("ServerManagement\Import", "SLCPath", oFolderBrowserDialog.SelectedPath)
            LoadSLC(oImportMessageInfoList, oFolderBrowserDialog.SelectedPath)
        End If
    End Sub
    ''' <summary>
    ''' One row of the RACK table. UseGVar picks which name column identifies its variables, and
    ''' RackNum also names its VAR table.
    ''' </summary>
    Public Class SLCRack
        Public Id As Integer
        Public Description As String
        Public Label As String
        Public UseGVar As Boolean
        Public RackNum As Integer
        Public Network As String
        Public DropNumber As Integer
    End Class
    ''' <summary>
    ''' One row of a VAR&lt;n&gt; table. LoadSLC copies only some of these fields into Variable; the
    ''' others are read but not passed on.
    ''' </summary>
    Public Class SLCVariable
        Public RackNum As Integer
        Public LVarName As String
        Public GVarName As String
        Public Description As String
        Public MasterSlot As Integer
        Public RemoteDrop As Integer
        Public Slot As Integer
        ''' <summary>
        ''' Doubled by LoadSLC to give the byte offset within the message.
        ''' </summary>
        Public Register As Integer
        Public Bit As Integer
        Public DataType As Integer
        Public Network As String
        Public ArrayDim1 As Integer
        Public ArrayDim2 As Integer
        Public ArrayDim3 As Integer
        Public ArrayDim4 As Integer
        Public DefaultType As Integer
        Public WayNumber As Integer
        Public TrendNumber As Integer
        Public RIBSArea As Integer
        Public User1 As Integer
        Public User2 As Integer
        Public Polling As Integer
        Public Direction As Integer
        Public [Event] As Boolean
        Public ScaleFactor As Single
        Public Offset As Single
        Public UpperLimit As Single
        Public LowerLimit As Single
        Public Units As String
        Public RawLowerLimit As Single
        Public RawUpperLimit As Single
        Public ScaledLowerLimit As Single
        Public ScaledUpperLimit As Single
        Public TrueLabel As String
        Public FalseLabel As String
        Public BitNumber As Integer
        Public AckMask As Integer
        Public Message As String
    End Class
End Module
