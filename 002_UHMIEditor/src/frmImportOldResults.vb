' Imports tag variables from a CSV file into the Variables table for one server, then lists which
' tags were added, updated or left unresolved. Load restores the window geometry, loads the data
' type and event category lookups, fills a DataSet with the server's existing tag rows, and builds
' the adapter's insert and update commands. It then flags every tag of the messages found in the
' file as unresolved, parses the file into VariableImport.oVariables, and merges each visible
' variable into the DataSet through AdjustDatabase before one adapter Update writes everything
' back. Written rows get Unresolved cleared, so only tags the file did not reach stay flagged, and
' the buttons delete them or mark them resolved. PreLoad pre-scans the file and can clear
' bShowDialog, but Load does the import, so the public fields must be set before the form loads.
Imports FendaToCommon
Imports UHMIControls
Imports System.Data.SqlClient
Imports UHMIEditor.VariableImport

Public Class frmImportOldResults
    ''' <summary>
    ''' When False, EventText is left alone for RSLogixVariable and SLCVariable rows; GenericCSV
    ''' rows get EventText from the description either way.
    ''' </summary>
    Public bUpdatingEventText As Boolean = True
    ''' <summary>
    ''' Controls whether Description is written, on both the add and the update path.
    ''' </summary>
    Public bUpdatingDescription As Boolean = True
    ''' <summary>
    ''' Read only on the RSLogixVariable paths, and by Load to decide whether to fetch
    ''' nDefaultTrendId for a non-generic import. The constructor's optional argument defaults to
    ''' True and replaces this initial False.
    ''' </summary>
    Public bTrendingAll As Boolean = False
    ''' <summary>
    ''' Chooses the generic CSV pre-scanner and loader instead of the default ones, in both PreLoad
    ''' and Load.
    ''' </summary>
    Public bGenericImport As Boolean = False
    Dim bDebug As Boolean = False

    ' These variables let the outside world set how to load this from a given file.
    Public nServerId As Integer
    ''' <summary>
    ''' Path handed to the VariableImport pre-scan and load routines.
    ''' </summary>
    Public sFileName As String
    ''' <summary>
    ''' Label owned by the caller and passed to the loaders for line progress. Load writes its Text
    ''' directly, so it must be assigned before the form loads.
    ''' </summary>
    Public lblLine As Label
    ''' <summary>
    ''' Load also writes this label's Text directly before the loop's null check, so it must be
    ''' assigned as well.
    ''' </summary>
    Public lblRow As Label
    ''' <summary>
    ''' Passed only to the generic CSV loader.
    ''' </summary>
    Public bParseTagsForGroupInformation As Boolean = True
    Public sSheets As String = "2-12"
    Public nStartingRowNumber As Integer = 9
    ''' <summary>
    ''' Messages chosen for import. The pre-scan and loaders set bInFile, and Load uses only the
    ''' entries with bInFile True to build sMessageIds.
    ''' </summary>
    Public oImportMessageList As New List(Of ImportMessageInfo)

    ''' <summary>
    ''' Uses a case-insensitive comparer, so entries added in lower case still match lookups such as
    ''' "Fault High" in AdjustDatabase.
    ''' </summary>
    Private m_oEventCategories As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Keys are lower-cased and the comparer is the default ordinal one, so oVariable.sDataType
    ''' must match the stored key exactly. A missing key throws KeyNotFoundException, which
    ''' AdjustDatabase catches and reports.
    ''' </summary>
    Private m_oDataTypes As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Maps an SLC data type code to the DataTypes Id, for SLCVariable rows.
    ''' </summary>
    Private m_oSLCDataTypes As New Dictionary(Of Integer, Integer)
    Private m_nLocalVariableId As Integer = -2
    Private oSqlDataAdapter As SqlDataAdapter
    Private dsVariables As New DataSet
    ''' <summary>
    ''' Comma-separated message ids such as "3,7", or "NULL" when none are in the file. It is built
    ''' once in Load and reused by DisplayUnresolved and the delete and resolve buttons.
    ''' </summary>
    Private sMessageIds As String = ""
    Private oConn As SqlConnection
    ''' <summary>
    ''' Lower-cased tag name to Variables Id. When names repeat, the first row seen wins.
    ''' </summary>
    Private oTagNameVsId As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Stays -2 unless Load calls GetTrendId, which returns -1 when no trend is found.
    ''' </summary>
    Private nDefaultTrendId As Integer = -2

    ''' <summary>
    ''' Cleared by PreLoad when the user chooses to abort.
    ''' </summary>
    Public bShowDialog As Boolean = True

    ''' <summary>
    ''' All three arguments are optional and default to True.
    ''' </summary>
    Public Sub New(Optional bUpdateDescriptions As Boolean = True, Optional bUpdateEventText As Boolean = True,
                   Optional bTrendAll As Boolean = True)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        bUpdatingDescription = bUpdateDescriptions
        bUpdatingEventText = bUpdateEventText
        bTrendingAll = bTrendAll
    End Sub

    ''' <summary>
    ''' The query is filtered by nServerId, so nServerId must be set before Load calls this. Names
    ''' that clean to an empty string are skipped. Add throws if two categories share a name,
    ''' compared case-insensitively.
    ''' </summary>
    Private Sub GetEventCategories()
        ' Loads the event categories with name, ID back into a dictionary.

        Dim sSQL As String = "Select * From EventCategories Where ServerId=" & nServerId
        ' The shared helper returns an open reader, which is closed after the loop.
        Dim oRs As SqlDataReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString)
        Do While oRs.Read()
            Dim sName As String = ADOSupport.GetCleanValue(oRs("Name"))
            If sName <> "" Then
                m_oEventCategories.Add(LCase(sName), oRs("Id"))
            End If
        Loop
        oRs.Close()
    End Sub

    ''' <summary>
    ''' Each row is keyed by its RemoteDataType when present, otherwise by its Name, and is also
    ''' indexed by SLCDataType. Add throws if two rows produce the same key in either dictionary.
    ''' </summary>
    Private Sub GetDataTypes()
        ' Loads the data types with name, ID back into a dictionary.

        Dim sSQL As String = "Select * From DataTypes"
        Dim oRs As SqlDataReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString)
        Do While oRs.Read()
            Dim sName As String = ADOSupport.GetCleanValue(oRs("RemoteDataType"))
            If sName = "" Then
                sName = ADOSupport.GetCleanValue(oRs("Name"))
            End If
            m_oDataTypes.Add(LCase(sName), oRs("Id"))

            Dim nSLCDataType As Integer = ADOSupport.GetCleanIntegerValue(oRs("SLCDataType"))
            m_oSLCDataTypes.Add(nSLCDataType, oRs("Id"))

        Loop
        oRs.Close()
    End Sub

    ''' <summary>
    ''' Merges one parsed variable into the in-memory Variables table as an insert or an update.
    ''' Nothing reaches the database until Load calls the adapter's Update. The existing row is
    ''' found case-insensitively through oTagNameVsId and then by primary key, so Load must build
    ''' that dictionary and set the PrimaryKey first. Any exception is shown in a message box and
    ''' the import goes on with the next variable. On the add path a failed lookup leaves no row
    ''' behind, because Rows.Add comes last. On the update path, fields assigned before the failure
    ''' stay changed.
    ''' </summary>
    Private Sub AdjustDatabase(oVariable As VariableImport.Variable)
        ' Put the tag to the database here.  Update if you can.

        Try

            Dim oRow As DataRow = Nothing

            ' An empty dictionary means the table held no tags, so every variable becomes an add.
            If oTagNameVsId.Count > 0 Then
                Dim nId As Integer = -1
                Dim sName As String = LCase(oVariable.sName)
                If oTagNameVsId.ContainsKey(sName) = True Then
                    nId = oTagNameVsId(sName)
                    oRow = dsVariables.Tables("Variables").Rows.Find(nId)
                End If
            End If

            If oRow Is Nothing Then

                ' Its an add.

                lstVariablesAdded.Items.Add(oVariable.sName)

                ' Columns that are not assigned below stay DBNull and are inserted as NULL.
                oRow = dsVariables.Tables("Variables").NewRow
                ' For example, the first added row gets Id -2 and the second gets -3.
                oRow("Id") = m_nLocalVariableId
                m_nLocalVariableId -= 1

                oRow("Name") = oVariable.sName
                If bUpdatingDescription = True Then
                    oRow("Description") = oVariable.sDescription
                End If
                ' The row records the Tag type, but the insert command writes Type as a literal 0
                ' and takes no Type parameter.
                oRow("Type") = CInt(Consts.VariableType.Tag)
                oRow("MessageId") = oVariable.nMessageId
                oRow("ServerId") = nServerId
                oRow("ByteOffset") = oVariable.nByteOffset
                oRow("BitOffset") = oVariable.nBitOffset
                oRow("Unresolved") = 0
                oRow("Flags") = oVariable.nFlags

                ' The variable's source format decides which columns are filled and where the data
                ' type Id comes from.
                Select Case oVariable.nVariableType
                    Case VariableImport.VariableTypeEnum.RSLogixVariable
                        oRow("ScaleFactor") = 1
                        oRow("ScaleOffset") = 0
                        oRow("DataTypeId") = m_oDataTypes(oVariable.sDataType)
                        oRow("Parent") = oVariable.nParentId
                        If bUpdatingEventText = True Then
                            oRow("EventText") = oVariable.sDescription
                        End If
                        If bTrendingAll = True Then
                            ' Whatever GetTrendId returned is written as-is, including -1 when no
                            ' trend was found.
                            oRow("TrendId") = nDefaultTrendId
                        End If
                    Case VariableImport.VariableTypeEnum.SLCVariable
                        oRow("ScaleFactor") = oVariable.fsScaleFactor
                        oRow("ScaleOffset") = oVariable.fsScaleOffset
                        oRow("DataTypeId") = m_oSLCDataTypes(oVariable.nDataType)
                        oRow("Parent") = 0
                        ' Codes 1 and 5 map to Fault High, 2 and 6 to Fault Low, 3 to Alarm High
                        ' and 4 to Alarm Low. Any other code, or a category the server lacks,
                        ' leaves EventCategoryId unset.
                        Select Case oVariable.nEventCategory
                            Case 1, 5
                                If m_oEventCategories.ContainsKey("Fault High") = True Then
                                    oRow("EventCategoryId") = m_oEventCategories("Fault High")
                                End If
                            Case 2, 6
                                If m_oEventCategories.ContainsKey("Fault Low") = True Then
                                    oRow("EventCategoryId") = m_oEventCategories("Fault Low")
                                End If
                            Case 3
                                If m_oEventCategories.ContainsKey("Alarm High") = True Then
                                    oRow("EventCategoryId") = m_oEventCategories("Alarm High")
                                End If
                            Case 4
                                If m_oEventCategories.ContainsKey("Alarm Low") = True Then
                                    oRow("EventCategoryId") = m_oEventCategories("Alarm Low")
                                End If
                        End Select
                        If bUpdatingEventText = True Then
                            oRow("EventText") = oVariable.sEventText
                        End If
                        oRow("Units") = oVariable.sUnits
                        oRow("UserItem1") = oVariable.sUser1
                        oRow("UserItem2") = oVariable.sUser2
                    ' For GenericCSV, -1 in nEventCategoryId or nTrendId means the file gave no
                    ' value, and the column is left NULL.
                    Case VariableImport.VariableTypeEnum.GenericCSV
                        oRow("ScaleFactor") = oVariable.fsScaleFactor
                        oRow("ScaleOffset") = oVariable.fsScaleOffset
                        oRow("DataTypeId") = m_oDataTypes(oVariable.sDataType)
                        oRow("Units") = oVariable.sUnits
                        oRow("EventText") = oVariable.sDescription
                        oRow("Parent") = oVariable.nParentId
                        oRow("UserItem1") = oVariable.sUser1
                        oRow("UserItem2") = oVariable.sUser2
                        If oVariable.nEventCategoryId <> -1 Then
                            oRow("EventCategoryId") = oVariable.nEventCategoryId
                        End If
                        If oVariable.nTrendId <> -1 Then
                            oRow("TrendId") = oVariable.nTrendId
                        End If
                End Select
                ' Adding the row marks it Added, so the adapter's Update sends it through
                ' InsertCommand.
                dsVariables.Tables("Variables").Rows.Add(oRow)

            Else

                ' Its an update.

                If LCase(oVariable.sName) <> LCase(oRow("Name")) Then
                    Stop
                End If

                ' Assigning fields on an existing row marks it Modified, so Update sends it
                ' through UpdateCommand. The row's Unresolved flag is written as 0 by that
                ' command.
                lstVariablesUpdated.Items.Add(oVariable.sName)

                ' The lookup was case-insensitive, so this can only change the casing of the
                ' stored name.
                oRow("Name") = oVariable.sName
                If bUpdatingDescription = True Then
                    oRow("Description") = oVariable.sDescription
                End If
                oRow("MessageId") = oVariable.nMessageId
                oRow("ByteOffset") = oVariable.nByteOffset
                oRow("BitOffset") = oVariable.nBitOffset
                oRow("Unresolved") = 0
                oRow("Flags") = oVariable.nFlags

                Select Case oVariable.nVariableType
                    Case VariableImport.VariableTypeEnum.RSLogixVariable
                        oRow("DataTypeId") = m_oDataTypes(oVariable.sDataType)
                        If bUpdatingEventText = True Then
                            oRow("EventText") = oVariable.sDescription
                        End If
                        ' Otherwise the stored Parent is kept.
                        If oVariable.bVarCameFromDatatype = True Then
                            oRow("Parent") = oVariable.nParentId
                        End If
                        If bTrendingAll = True Then
                            ' A trend already assigned to the tag is kept; only an empty TrendId
                            ' gets the default.
                            If IsDBNull(oRow("TrendId")) Then
                                oRow("TrendId") = nDefaultTrendId
                            End If
                        End If
                    ' Unlike the add path, Parent is not touched for SLC updates.
                    Case VariableImport.VariableTypeEnum.SLCVariable
                        oRow("ScaleFactor") = oVariable.fsScaleFactor
                        oRow("ScaleOffset") = oVariable.fsScaleOffset
                        oRow("DataTypeId") = m_oSLCDataTypes(oVariable.nDataType)
                        Select Case oVariable.nEventCategory
                            Case 1, 5
                                If m_oEventCategories.ContainsKey("Fault High") = True Then
                                    oRow("EventCategoryId") = m_oEventCategories("Fault High")
                                End If
                            Case 2, 6
                                If m_oEventCategories.ContainsKey("Fault Low") = True Then
                                    oRow("EventCategoryId") = m_oEventCategories("Fault Low")
                                End If
                            Case 3
                                If m_oEventCategories.ContainsKey("Alarm High") = True Then
                                    oRow("EventCategoryId") = m_oEventCategories("Alarm High")
                                End If
                            Case 4
                                If m_oEventCategories.ContainsKey("Alarm Low") = True Then
                                    oRow("EventCategoryId") = m_oEventCategories("Alarm Low")
                                End If
                        End Select
                        If bUpdatingEventText = True Then
                            oRow("EventText") = oVariable.sEventText
                        End If
                        oRow("Event") = oVariable
                        oRow("Units") = oVariable.sUnits
                        oRow("UserItem1") = oVariable.sUser1
                        oRow("UserItem2") = oVariable.sUser2
                    Case VariableImport.VariableTypeEnum.GenericCSV
                        oRow("ScaleFactor") = oVariable.fsScaleFactor
                        oRow("ScaleOffset") = oVariable.fsScaleOffset
                        oRow("DataTypeId") = m_oDataTypes(oVariable.sDataType)
                        oRow("Units") = oVariable.sUnits
                        oRow("EventText") = oVariable.sDescription
                        oRow("Parent") = oVariable.nParentId
                        oRow("UserItem1") = oVariable.sUser1
                        oRow("UserItem2") = oVariable.sUser2
                        ' When the file gives no category (-1), the existing category is kept.
                        If oVariable.nEventCategoryId <> -1 Then
                            oRow("EventCategoryId") = oVariable.nEventCategoryId
                        End If
                        ' Unlike the category, a -1 trend clears any existing TrendId to NULL.
                        If oVariable.nTrendId <> -1 Then
                            oRow("TrendId") = oVariable.nTrendId
                        Else
                            oRow("TrendId") = DBNull.Value
                        End If
                End Select

            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Reads from the database, not the DataSet, so it reflects the state after Load's adapter
    ''' Update. It lists the tags of the imported messages that still have Unresolved=1.
    ''' </summary>
    Private Sub DisplayUnresolved()
        ' Display a List of The Unresolved.

        Dim sSQL As String
        sSQL = "Select * From Variables Where Unresolved=1 And MessageId In (" & sMessageIds & ")"
        Dim oRs As SqlDataReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString)
        Do While oRs.Read
            lstUnresolvedVariables.Items.Add(FendaToCommon.ADOSupport.GetCleanValue(oRs("Name")))
        Loop
        oRs.Close()
    End Sub

    ''' <summary>
    ''' Opens a dedicated connection that stays open for the life of the form; HandleDestroyed
    ''' disposes it. Each parameter is bound to a DataTable column by source column name, and
    ''' SqlClient matches parameters by name, so the order of the Add calls does not matter. No
    ''' DeleteCommand is set, and the adapter never removes rows.
    ''' </summary>
    Private Sub SetupDataAdapterCommands()
        oConn = New SqlConnection(gsConnectionString)
        oConn.Open()

        Dim oCmd As New SqlCommand
        Dim sSQL As String
        sSQL = "Insert Variables (Name, Description, DataTypeId, Type, MessageId, ServerId, ScaleFactor, ScaleOffset, Unresolved, Parent, ByteOffset, BitOffset, EventText, EventCategoryId, Units, UserItem1, UserItem2, Flags, TrendId) Values ("
        sSQL &= "@Name,"
        sSQL &= "@Description,"
        sSQL &= "@DataTypeId,"
        sSQL &= "0,"
        sSQL &= "@MessageId,"
        ' nServerId is written into the SQL text when the command is built, so every inserted row
        ' gets the server set at load time regardless of the row's ServerId column.
        sSQL &= nServerId & ","
        sSQL &= "@ScaleFactor,"
        sSQL &= "@ScaleOffset,"
        sSQL &= "0,"
        sSQL &= "@Parent,"
        sSQL &= "@ByteOffset,"
        sSQL &= "@BitOffset,"
        sSQL &= "@EventText,"
        sSQL &= "@EventCategoryId,"
        sSQL &= "@Units,"
        sSQL &= "@UserItem1,"
        sSQL &= "@UserItem2,"
        sSQL &= "@Flags,"
        sSQL &= "@TrendId"
        ' SCOPE_IDENTITY gives the identity produced by this insert. It comes back through the
        ' output @Id, and the adapter copies it into the row's Id column in place of the negative
        ' placeholder.
        sSQL &= "); Select @Id=SCOPE_IDENTITY()"
        oCmd.CommandText = sSQL
        oSqlDataAdapter.InsertCommand = oCmd
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Name", SqlDbType.VarChar, 50, "Name")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Description", SqlDbType.VarChar, 250, "Description")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@DataTypeId", SqlDbType.Int, 4, "DataTypeId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@MessageId", SqlDbType.Int, 4, "MessageId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Parent", SqlDbType.Int, 4, "Parent")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@TrendId", SqlDbType.Int, 4, "TrendId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ByteOffset", SqlDbType.Int, 4, "ByteOffset")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@BitOffset", SqlDbType.Int, 4, "BitOffset")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@EventText", SqlDbType.VarChar, 250, "EventText")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@EventCategoryId", SqlDbType.Int, 4, "EventCategoryId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Units", SqlDbType.VarChar, 50, "Units")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@UserItem1", SqlDbType.VarChar, 50, "UserItem1")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@UserItem2", SqlDbType.VarChar, 50, "UserItem2")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Flags", SqlDbType.Int, 4, "Flags")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ScaleFactor", SqlDbType.Float, 0, "ScaleFactor")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ScaleOffset", SqlDbType.Float, 0, "ScaleOffset")
        ' The output parameter is bound to the Id column, which is how the new identity reaches
        ' the DataRow.
        Dim oParm As SqlParameter = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id",
           SqlDbType.Int, 0, "Id")
        oParm.Direction = ParameterDirection.Output
        oSqlDataAdapter.InsertCommand.Connection = oConn

        oCmd = New SqlCommand
        ' Updates match on the row's Id. Unresolved is forced to 0, and Type and ServerId are left
        ' as stored.
        sSQL = "Update Variables Set"
        sSQL &= " Name=@Name,"
        sSQL &= " Description=@Description,"
        sSQL &= " Unresolved=0,"
        sSQL &= " ByteOffset=@ByteOffset,"
        sSQL &= " BitOffset=@BitOffset,"
        sSQL &= " ScaleFactor=@ScaleFactor,"
        sSQL &= " ScaleOffset=@ScaleOffset,"
        sSQL &= " MessageId=@MessageId,"
        sSQL &= " DataTypeId=@DataTypeId,"
        sSQL &= " EventText=@EventText,"
        sSQL &= " EventCategoryId=@EventCategoryId,"
        sSQL &= " Units=@Units,"
        sSQL &= " UserItem1=@UserItem1,"
        sSQL &= " UserItem2=@UserItem2,"
        sSQL &= " Flags=@Flags,"
        sSQL &= " TrendId=@TrendId,"
        sSQL &= " Parent=@Parent"
        sSQL &= " Where Id=@Id"
        oCmd.CommandText = sSQL
        oSqlDataAdapter.UpdateCommand = oCmd
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Name", SqlDbType.VarChar, 50, "Name")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Description", SqlDbType.VarChar, 250, "Description")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@ByteOffset", SqlDbType.Int, 4, "ByteOffset")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@BitOffset", SqlDbType.Int, 4, "BitOffset")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@MessageId", SqlDbType.Int, 4, "MessageId")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@DataTypeId", SqlDbType.Int, 4, "DataTypeId")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@EventText", SqlDbType.VarChar, 250, "EventText")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@EventCategoryId", SqlDbType.Int, 4, "EventCategoryId")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Units", SqlDbType.VarChar, 50, "Units")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@UserItem1", SqlDbType.VarChar, 50, "UserItem1")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@UserItem2", SqlDbType.VarChar, 50, "UserItem2")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Flags", SqlDbType.Int, 4, "Flags")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 4, "Id")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@TrendId", SqlDbType.Int, 4, "TrendId")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Parent", SqlDbType.Int, 4, "Parent")

        oSqlDataAdapter.UpdateCommand.Parameters.Add("@ScaleFactor", SqlDbType.Float, 0, "ScaleFactor")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@ScaleOffset", SqlDbType.Float, 0, "ScaleOffset")
        oSqlDataAdapter.UpdateCommand = oCmd
        oSqlDataAdapter.UpdateCommand.Connection = oConn
    End Sub

    ''' <summary>
    ''' Saves the window geometry that Load restores, and releases the adapter connection opened by
    ''' SetupDataAdapterCommands.
    ''' </summary>
    Private Sub frmImportOldResults_HandleDestroyed(sender As Object, e As EventArgs) Handles MyBase.HandleDestroyed

        SetUserSetting("ImportResults", "Left", Left)
        SetUserSetting("ImportResults", "Top", Top)
        SetUserSetting("ImportResults", "Width", Width)
        SetUserSetting("ImportResults", "Height", Height)
        If oConn IsNot Nothing Then oConn.Dispose()

    End Sub

    ''' <summary>
    ''' Builds the name-to-Id map from the rows already filled into dsVariables, so it only sees
    ''' this server's tags and must run after Fill. Names are lower-cased and the first occurrence
    ''' wins. The elapsed time goes to the console.
    ''' </summary>
    Private Sub GetTagNameVsIdDataSet()

        Try

            Dim oTimer As New FendaToCommon.HighPrecisionTimer(True)

            oTagNameVsId.Clear()
            For Each oRow As DataRow In dsVariables.Tables("Variables").Rows
                Dim sName As String = LCase(FendaToCommon.ADOSupport.GetCleanValue(oRow("Name")))
                If oTagNameVsId.ContainsKey(sName) = False Then
                    oTagNameVsId.Add(sName, oRow("Id"))
                End If
            Next

            oTimer.Stop()
            Console.WriteLine("GetTagNameVsIdDataSet (new): " & oTimer.Duration * 1000 & " ms")

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the same map by querying the database for every Type 0 variable, with no server
    ''' filter. Ids from other servers would not be found in dsVariables, so AdjustDatabase would
    ''' treat those tags as adds. Exceptions are swallowed, which can leave the map partly filled.
    ''' </summary>
    Private Sub GetTagNameVsIdQuery()

        Dim oRs As SqlDataReader = Nothing

        Try
            Dim oTimer As New FendaToCommon.HighPrecisionTimer(True)

            Dim sSQL As String = "Select Id, Name From Variables Where Type=0"
            oTagNameVsId.Clear()
            oRs = FendaToCommon.ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString)
            Do While oRs.Read = True
                Dim sName As String = LCase(FendaToCommon.ADOSupport.GetCleanValue(oRs("Name")))
                If oTagNameVsId.ContainsKey(sName) = False Then
                    oTagNameVsId.Add(sName, oRs("Id"))
                End If
            Loop

            oTimer.Stop()
            Console.WriteLine("GetTagNameVsIdQuery: " & oTimer.Duration * 1000 & " ms")

        Catch ex As Exception
        Finally
            If oRs IsNot Nothing Then
                If oRs.IsClosed = False Then
                    oRs.Close()
                End If
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns the Id of the trend with the smallest RawSampleRateMs for the server in the global
    ''' gnServerId, or -1 when there is none or the query fails.
    ''' </summary>
    Private Function GetTrendId() As Integer

        Dim sSQL As String
        sSQL = ""
        Dim oRs As SqlDataReader = Nothing

        Try

            ' The Finally block closes the reader even when the early Return runs.
            oRs = FendaToCommon.ADOSupport.ExecuteSQLWithReturn("Select Top 1 * From Trends Where ServerId=" & gnServerId & " Order By RawSampleRateMs ASC", gsConnectionString)
            If oRs.Read = True Then
                Return oRs("Id")
            End If

        Catch ex As Exception
        Finally
            If oRs IsNot Nothing Then
                If oRs.IsClosed = False Then
                    oRs.Close()
                End If
            End If
        End Try

        Return -1

    End Function

    ''' <summary>
    ''' The order of steps matters here. Lookups and the Fill come first, then the commands. Tags of
    ''' the messages in the file are flagged unresolved next, before the file is parsed. The name
    ''' map and primary key are set up, and finally each variable is merged and one batch Update is
    ''' run. Any flagged tag that is not written by that Update keeps Unresolved=1 and shows up in
    ''' the unresolved list.
    ''' </summary>
    Private Sub frmImportOldResults_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Left = CInt(GetUserSetting("ImportResults", "Left", Left))
        Top = CInt(GetUserSetting("ImportResults", "Top", Top))
        Width = CInt(GetUserSetting("ImportResults", "Width", Width))
        Height = CInt(GetUserSetting("ImportResults", "Height", Height))

        lblLine.Text = "Processing Line # ? / " & VariableImport.nCSVLineCount
        lblRow.Text = "Updating Database Row # ? / ?"

        GetDataTypes()
        GetEventCategories()

        lstVariablesAdded.Items.Clear()
        lstVariablesUpdated.Items.Clear()
        lstUnresolvedVariables.Items.Clear()

        ' Fill runs before the Unresolved=1 update below, so the in-memory rows hold the old flag.
        ' Only rows touched by AdjustDatabase are sent back, and the update command writes
        ' Unresolved=0 for them.
        oSqlDataAdapter = New SqlDataAdapter("Select * From Variables Where Type = 0 And ServerId=" & nServerId, gsConnectionString)
        oSqlDataAdapter.Fill(dsVariables, "Variables")

        SetupDataAdapterCommands()

        ' Get the message ID's to put into the unresolve.
        For Each oImportMessage As ImportMessageInfo In oImportMessageList
            ' Messages the pre-scan did not find are left out, so their existing tags are not
            ' flagged unresolved.
            If oImportMessage.bInFile = True Then
                If sMessageIds <> "" Then
                    sMessageIds &= ","
                End If
                sMessageIds &= oImportMessage.nId
            End If
        Next

        ' An empty list becomes NULL, which matches no message.
        If sMessageIds = "" Then sMessageIds = "NULL"

        ' Update the unresolved variables for all message.
        FendaToCommon.ADOSupport.ExecuteSQL("Update Variables Set Unresolved=1 Where MessageId In (" & sMessageIds & ") And Type=0", gsConnectionString)

        GetTagNameVsIdDataSet()
        ' Rows.Find in AdjustDatabase throws MissingPrimaryKeyException unless the key is set
        ' before the merge loop.
        dsVariables.Tables("Variables").PrimaryKey = {dsVariables.Tables("Variables").Columns("Id")}

        ' These are shared collections, so a previous import's variables must be cleared before
        ' the loader refills them.
        VariableImport.oVariables.Clear()
        VariableImport.oVariablesByLowerCaseTagName.Clear()

        Dim oTimer As New FendaToCommon.HighPrecisionTimer(True)
        If bGenericImport = True Then
            VariableImport.LoadGenericCSVFile(oImportMessageList, sFileName, txtLog, lblLine, bParseTagsForGroupInformation)
        Else
            VariableImport.LoadCSVFile(oImportMessageList, sFileName, txtLog, lblLine)
            If bTrendingAll = True Then
                nDefaultTrendId = GetTrendId()
            End If

        End If
        oTimer.Stop()
        LogToTextBoxAndFile(txtLog, "Loading File:  " & Format(oTimer.Duration * 1000, "0") & " ms.")

        Dim nCounter As Integer = 0

        Dim oTimerDb As New FendaToCommon.HighPrecisionTimer(True)
        If VariableImport.oVariables Is Nothing = False Then
            For Each oKVP As KeyValuePair(Of String, Variable) In VariableImport.oVariables
                nCounter += 1
                If lblRow IsNot Nothing Then
                    lblRow.Text = "Updating Database Row # " & nCounter & " / " & VariableImport.oVariables.Count
                    ' Pumps the message loop every 20 rows and on the last one. For example, with
                    ' 45 variables it runs at rows 20, 40 and 45, which keeps the form responsive
                    ' without paying that cost on every row.
                    If nCounter = VariableImport.oVariables.Count Or nCounter Mod 20 = 0 Then
                        Application.DoEvents()
                    End If
                End If

                Dim oVariable As Variable = oKVP.Value
                Try

                    ' Hidden variables are neither added nor updated, so if they belonged to a
                    ' flagged message they stay unresolved.
                    If oVariable.bHidden = False Then
                        AdjustDatabase(oVariable)
                    End If

                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try
            Next
            ' A single call sends all Added rows through InsertCommand and all Modified rows
            ' through UpdateCommand. An exception here is not caught in Load.
            oSqlDataAdapter.Update(dsVariables, "Variables")
            oTimerDb.Stop()
            LogToTextBoxAndFile(txtLog, "Updating Database:  " & Format(oTimerDb.Duration * 1000, "0") & " ms.")
        End If

        DisplayUnresolved()
    End Sub

    ''' <summary>
    ''' Deletes every still-unresolved tag of the imported messages. When sMessageIds is "NULL",
    ''' nothing matches. On success, setting DialogResult closes the modal form; on failure, the
    ''' form stays open.
    ''' </summary>
    Private Sub btnDeleteAllUnresolved_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteAllUnresolved.Click
        Dim sSQL As String
        sSQL = "Delete Variables Where Unresolved=1 And MessageId In (" & sMessageIds & ")"
        Try
            FendaToCommon.ADOSupport.ExecuteSQL(sSQL, gsConnectionString)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        End Try
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Deletes only the selected unresolved names, filtered by server and by Unresolved=1 but not
    ''' by message. Any unresolved tag with that name on the server is therefore removed.
    ''' </summary>
    Private Sub btnDeleteSelectedUnresolved_Click(sender As Object, e As EventArgs) Handles btnDeleteSelectedUnresolved.Click

        Dim sSQL As String
        Dim sTotalVariableNames As String = ""

        If lstUnresolvedVariables.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        For Each s As String In lstUnresolvedVariables.SelectedItems
            If sTotalVariableNames <> "" Then
                sTotalVariableNames &= ","
            End If
            ' Single quotes are doubled inside each literal. For example, Tank'A becomes
            ' 'Tank''A', and the list becomes 'Tank''A','Pump1'.
            sTotalVariableNames &= "'" & Replace(s, "'", "''") & "'"
        Next

        sSQL = "Delete Variables Where ServerId=" & gnServerId & " And Unresolved=1 And Name In ("
        sSQL &= sTotalVariableNames
        sSQL &= ")"

        Try
            FendaToCommon.ADOSupport.ExecuteSQL(sSQL, gsConnectionString)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        End Try

        DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

    End Sub

    ''' <summary>
    ''' Clears the flag for every unresolved tag of the imported messages, then closes the form with
    ''' OK.
    ''' </summary>
    Private Sub btnMarkAllResolved_Click(sender As Object, e As EventArgs) Handles btnMarkAllResolved.Click
        Dim sSQL As String
        sSQL = "Update Variables Set Unresolved=0 Where Unresolved=1 And MessageId In (" & sMessageIds & ")"
        Try
            FendaToCommon.ADOSupport.ExecuteSQL(sSQL, gsConnectionString)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        End Try
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Works the same way as the selected delete but clears the flag instead. On failure, the
    ''' message box also shows the query.
    ''' </summary>
    Private Sub btnMarkSelectedResolved_Click(sender As Object, e As EventArgs) Handles btnMarkSelectedResolved.Click

        Dim sSQL As String
        Dim sTotalVariableNames As String = ""

        If lstUnresolvedVariables.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        For Each s As String In lstUnresolvedVariables.SelectedItems
            If sTotalVariableNames <> "" Then
                sTotalVariableNames &= ","
            End If
            sTotalVariableNames &= "'" & Replace(s, "'", "''") & "'"
        Next

        sSQL = "Update Variables Set Unresolved=0 Where ServerId=" & gnServerId & " And Unresolved=1 And Name In ("
        sSQL &= sTotalVariableNames
        sSQL &= ")"

        Try
            FendaToCommon.ADOSupport.ExecuteSQL(sSQL, gsConnectionString)
        Catch ex As Exception
            MsgBox(ex.ToString & vbCrLf & "Query: " & sSQL)
            Exit Sub
        End Try

        DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    ''' <summary>
    ''' The pre-scan sets bInFile on each entry of oImportMessageList, and that later decides which
    ''' message ids Load flags as unresolved. If no message is missing, the user is not prompted.
    ''' </summary>
    Sub PreLoad()
        ' This function is run before it gets into the main loop... to check to see
        ' if any of the messages to import are missing from the file.

        ' Pre-scan the import file
        If bGenericImport = True Then

            VariableImport.PreScanGenericCSVFile(oImportMessageList, sFileName, txtLog)

        Else

            VariableImport.PreScanCSVFile(oImportMessageList, sFileName, txtLog)

        End If

        Dim sMessage As String = ""
        ' With missing tags A and B, the text is the header, a blank line, then A and B on
        ' separate lines.
        Dim bOutputBlankFirstLine As Boolean = False
        For Each oImportMessage As ImportMessageInfo In oImportMessageList
            If oImportMessage.bInFile = False Then
                If sMessage = "" Then
                    sMessage &= "The following messages (or produced tags) are NOT in the file you selected:" & vbCrLf & vbCrLf
                End If
                If bOutputBlankFirstLine = True Then
                    sMessage &= vbCrLf
                End If
                bOutputBlankFirstLine = True 'Set up to leave a spce between the tags
                sMessage &= oImportMessage.sTagName
            End If
        Next

        If sMessage <> "" Then
            sMessage &= vbCrLf & vbCrLf & "Do you want to continue (Yes) or abort (No)?" &
                        "  If you continue, the messages listed above will not be imported." & vbCrLf
            ' Answering Yes keeps bShowDialog True, and the missing messages are simply skipped by
            ' Load.
            If MsgBox(sMessage, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                bShowDialog = False
            End If

        End If

    End Sub

End Class
