Imports System.Data.SqlClient
Imports System.IO
Imports FendaToCommon
Imports FendaToCommon.RegistryFunctions

''' <summary>
''' Globals and shared routines of the editor: the current database and server, the main window,
''' bit numbers of the Flags columns, the checks that decide which menus show, backup and restore.
''' </summary>
Public Module UHMIEditorGlobal

#Region "Globals"
    Public gsConnectionString As String = ""
    ''' <summary>
    ''' Id of the selected Servers row, or -1 until a server is chosen. LoadImportMessages, the
    ''' CustomEventActions screen and the event class popup filter on it, and new CustomEventActions
    ''' rows take it as their ServerId.
    ''' </summary>
    Public gnServerId As Integer = -1
    ''' <summary>
    ''' Shown in the status bar's server label by UpdateStatusBar.
    ''' </summary>
    Public gsServerName As String = ""
    ''' <summary>
    ''' The main window. While it is Nothing, UpdateStatusBar does nothing, and backup and restore
    ''' run without anyone receiving SQL Server's messages.
    ''' </summary>
    Public goNonMdiMain As NonMdiMain
    Public goLogin As Crownwood.DotNetMagic.Menus.MenuCommand
    Public sCopyrightCustom As String = ""
    Public sRightsCustom As String = ""
    ''' <summary>Run by frmSelectServer after a server is chosen (NonMdiMain rebuilds its menus).</summary>
    Public dServerSelect As Action
    ''' <summary>Run by RestoreCallback when SQL Server reports the restore done; gnLastRestoreStatus is then 1.</summary>
    Public gdOnRestoreCompleteRoutine As Action
    ''' <summary>
    ''' Starts at -1. RestoreRoutine itself never writes it; the status arrives only through the
    ''' main window's RestoreCallback.
    ''' </summary>
    Public gnLastRestoreStatus As Integer = -1
    ''' <summary>Trend given to new variables; -1 for none.</summary>
    Public nAddVariableDefaultTrendId As Integer = -1
    ''' <summary>
    ''' Per-user error log, in its own folder under the local application data folder. LogError
    ''' creates that folder before each write, so it does not have to exist beforehand.
    ''' </summary>
    Public sErrorLogFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ProphecyUHMI", "ProphecyUHMIErrors.log")
#End Region

#Region "Bit numbers"
    ' Variables.Flags
    Public Const nSwapBytesBitNumber As Integer = 0
    ''' <summary>
    ''' These are bit positions, not masks. A flag is set when Flags And 2^n is nonzero; for
    ''' example, nOutputBitNumber 3 means mask 8.
    ''' </summary>
    Public Const nSwapWordsBitNumber As Integer = 1
    Public Const nSwapLongWordsBitNumber As Integer = 2
    Public Const nOutputBitNumber As Integer = 3
    Public Const nCameFromDataTypeBitNumber As Integer = 4
    ' EventFlags of variables, Flags of custom events
    Public Const nVisibleBitNumber As Integer = 0
    ''' <summary>
    ''' Numbered separately from the Variables.Flags bits above because they apply to other columns.
    ''' nVisibleBitNumber and nSwapBytesBitNumber can therefore both be 0 without clashing.
    ''' </summary>
    Public Const nSQLEventBitNumber As Integer = 1
#End Region

#Region "Import names"
    ' Element prefixes in "message.<prefix><number>" addresses of the SLC/MicroLogix import (VariableImport).
    Public Const sPackedBitName As String = "PackedBit_"
    Public Const sDIntName As String = "DInt_"
    Public Const sSIntName As String = "SInt_"
    Public Const sIntName As String = "Int_"
    Public Const sRealName As String = "Real_"
    ''' <summary>
    ''' Old prefixes lack the underscore, so element 5 reads "message.Int5" instead of
    ''' "message.Int_5". Each old name is also the start of its new name, and "Int" is the end of
    ''' "SInt" and "DInt".
    ''' </summary>
    Public Const sOldPackedBitName As String = "PackedBit"
    Public Const sOldDIntName As String = "DInt"
    Public Const sOldSIntName As String = "SInt"
    Public Const sOldIntName As String = "Int"
    Public Const sOldRealName As String = "Real"

    Public Enum ImportFileFormat
        iffStandard
        iffCustomStandard
        iffCustomSimple
    End Enum
#End Region

    Public Class Consts
        ''' <summary>Variables.Type</summary>
        Public Enum VariableType
            Tag = 0
            Table = 1
        End Enum
    End Class

#Region "Logging and window helpers"
    ''' <summary>
    ''' Appends a time-stamped line to the log file named by the system registry value LogFileName.
    ''' </summary>
    Public Sub LogToFileWithoutCheck(ByVal sText As String)
        CommonGlobal.LogToFile(sText)
    End Sub

    ''' <summary>
    ''' Writes to sErrorLogFile, not to the registry-named log used by LogToFileWithoutCheck. Every
    ''' step is inside the Try, so a failure such as a locked file or a missing folder right never
    ''' reaches the caller.
    ''' </summary>
    Public Sub LogError(ByVal sText As String)
        Try
            ' CreateDirectory returns quietly when the folder already exists, so calling it on
            ' every write costs only a check.
            Directory.CreateDirectory(Path.GetDirectoryName(sErrorLogFile))
            ' Each line is a timestamp to the second, a space, the text, and a CRLF.
            File.AppendAllText(sErrorLogFile, Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & sText & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Moves a window whose top left corner lies on no screen (e.g. a monitor since removed) to the
    ''' primary screen.
    ''' </summary>
    Public Sub FixLeftTop(ByVal frmForm As Form)
        ' Tests a point 10 pixels inside the corner. A window at Left -5 on a screen starting at 0
        ' is tested at 5, which is on the screen, so it stays where it is. A window at Left -50 is
        ' moved.
        For Each oScreen As System.Windows.Forms.Screen In System.Windows.Forms.Screen.AllScreens
            If oScreen.WorkingArea.Contains(frmForm.Left + 10, frmForm.Top + 10) Then Exit Sub
        Next
        ' Only the position changes; the window keeps its size even if it is larger than the
        ' primary screen.
        frmForm.Left = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Left
        frmForm.Top = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Top
    End Sub

    ''' <summary>Copies a picture of the window to the clipboard.</summary>
    Public Sub ScreenShot(ByVal frmForm As Form)
        ' Width and Height are the outer size, so the picture includes the border and title bar.
        Dim oBitmap As New Bitmap(frmForm.Width, frmForm.Height)
        frmForm.DrawToBitmap(oBitmap, New Rectangle(0, 0, frmForm.Width, frmForm.Height))
        Clipboard.SetImage(oBitmap)
    End Sub

    ''' <summary>Status bar of the main window: "server\database" and the UHMI server.</summary>
    Public Sub UpdateStatusBar()
        ' Can be called before the main window exists, for example while a database is chosen at
        ' startup.
        If goNonMdiMain Is Nothing Then Exit Sub
        goNonMdiMain.lblCurrentDatabase.Text = ""
        ' For "Data Source=SRV1;Initial Catalog=Plant" the label reads "SRV1\Plant". With no
        ' connection string, the label stays blank.
        If gsConnectionString <> "" Then goNonMdiMain.lblCurrentDatabase.Text = ExtractFromConnectionString(gsConnectionString, "Data Source") & "\" & ExtractFromConnectionString(gsConnectionString, "Initial Catalog")
        goNonMdiMain.lblCurrentServer.Text = gsServerName
    End Sub

    Public Function GetUserSetting(ByVal sSection As String, ByVal sKey As String, ByVal oDefault As Object) As Object
        ' Every section sits under UHMI\Editor. For example, section "Grid" is read from
        ' UHMI\Editor\Grid in the user's registry.
        Return GetUserRegistryValue("UHMI\Editor\" & sSection, sKey, oDefault, False)
    End Function

    Public Sub SetUserSetting(ByVal sSection As String, ByVal sKey As String, ByVal oValue As Object)
        SetUserRegistryValue("UHMI\Editor\" & sSection, sKey, oValue)
    End Sub
#End Region

#Region "Database"
    ''' <summary>
    ''' Value of one key of a connection string ("" when absent). Keys match regardless of case and
    ''' of the spaces around them.
    ''' </summary>
    Public Function ExtractFromConnectionString(ByVal sConnectionString As String, ByVal sKey As String) As String
        ' Splits into pairs at ";", then each pair at its first "=", so a value that itself
        ' contains "=" stays whole. Pairs without "=" are skipped, and the first matching key
        ' wins. Example: " initial catalog = Plant " with key "Initial Catalog" gives "Plant".
        For Each sPair As String In Split(sConnectionString, ";")
            Dim nEquals As Integer = InStr(sPair, "=")
            If nEquals > 0 Then
                If LCase(Trim(Left(sPair, nEquals - 1))) = LCase(Trim(sKey)) Then Return Trim(Mid(sPair, nEquals + 1))
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Runs plain SQL without parameters. Fill opens the adapter's connection and closes it again.
    ''' The filled table takes the name sTableName.
    ''' </summary>
    Public Function GetDataSet(ByVal sSQL As String, ByVal sTableName As String, ByVal sConnectionString As String) As DataSet
        Dim oDataSet As New DataSet
        Dim oSqlDataAdapter As New SqlDataAdapter(sSQL, sConnectionString)
        oSqlDataAdapter.Fill(oDataSet, sTableName)
        Return oDataSet
    End Function

    ''' <summary>Runs a parameterized query (names @p0, @p1, ...) and returns its first table.</summary>
    Public Function GetTable(ByVal sSQL As String, ByVal sConnectionString As String, ByVal ParamArray oValues() As Object) As DataTable
        ' Values bind by position: the first value after the connection string becomes @p0, the
        ' next @p1. For example, GetTable("... Where Id = @p0", cs, 5) binds 5. The Using closes
        ' the connection even when Fill throws.
        Dim oTable As New DataTable
        Using oConnection As New SqlConnection(sConnectionString)
            Dim oCommand As New SqlCommand(sSQL, oConnection)
            For n As Integer = 0 To oValues.Length - 1
                oCommand.Parameters.AddWithValue("@p" & n, oValues(n))
            Next
            Dim oSqlDataAdapter As New SqlDataAdapter(oCommand)
            oSqlDataAdapter.Fill(oTable)
        End Using
        Return oTable
    End Function

    ''' <summary>Long name of a Servers row, "" when there is none.</summary>
    Public Function GetServerName(ByVal nServerId As Integer) As String
        Try
            ' A failed query is logged and yields "", the same result as a missing row.
            Dim oTable As DataTable = GetTable("Select LongName From Servers Where Id = @p0", gsConnectionString, nServerId)
            If oTable.Rows.Count > 0 Then Return ADOSupport.GetCleanValue(oTable.Rows(0)("LongName"))
        Catch ex As Exception
            LogError("GetServerName: " & ex.Message)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' True when the current database has the table (sColumn "") or the table's column. False also
    ''' when there is no database to ask.
    ''' </summary>
    Private Function ColumnExists(ByVal sTable As String, ByVal sColumn As String) As Boolean
        ' INFORMATION_SCHEMA.COLUMNS also lists the columns of views, so a view with the table's
        ' name counts too.
        Try
            If sColumn = "" Then
                Return GetTable("Select Top 1 Column_Name From INFORMATION_SCHEMA.columns Where Table_Name = @p0", gsConnectionString, sTable).Rows.Count > 0
            End If
            Return GetTable("Select Top 1 Column_Name From INFORMATION_SCHEMA.columns Where Table_Name = @p0 And Column_Name = @p1", gsConnectionString, sTable, sColumn).Rows.Count > 0
        Catch ex As Exception
            ' Any error gives False, including a missing or unreachable database, so the Available
            ' checks below report a feature as absent.
            Return False
        End Try
    End Function

    Public Function EventClassesAvailable() As Boolean
        ' All three parts must exist. AndAlso stops at the first one missing, so a check runs one
        ' to three queries, each on its own connection.
        Return ColumnExists("EventClasses", "") AndAlso ColumnExists("Variables", "EventClassMask") AndAlso ColumnExists("CustomEvents", "EventClassMask")
    End Function

    Public Function CustomEventsAvailable() As Boolean
        Return ColumnExists("CustomEvents", "")
    End Function

    Public Function AbbreviationsAvailable() As Boolean
        Return ColumnExists("DataTypeTagAbbreviations", "")
    End Function

    Public Function RecipeAvailable() As Boolean
        ' Recipes need all three SimpleRecipe tables. If only some exist, recipes count as
        ' unavailable.
        Return ColumnExists("SimpleRecipeElement", "") AndAlso ColumnExists("SimpleRecipeData", "") AndAlso ColumnExists("SimpleRecipeGeneral", "")
    End Function

    Public Function SetpointsAvailable() As Boolean
        Return ColumnExists("SimpleSetpoints", "")
    End Function

    Public Function SPCAvailable() As Boolean
        ' Both SPC tables must exist.
        Return ColumnExists("SPCDataBanks", "") AndAlso ColumnExists("SPCTestConfig", "")
    End Function

    Public Function CustomParametersAvailable() As Boolean
        Return ColumnExists("CustomParameters", "")
    End Function

    ''' <summary>Value of a row of CustomParameters (Name, Value), or sDefault.</summary>
    Public Function GetCustomParameter(ByVal sName As String, ByVal sDefault As String) As String
        ' A missing row, and any error (logged), both give sDefault. If several rows share the
        ' name, the first row returned is used.
        Try
            Dim oTable As DataTable = GetTable("Select Value From CustomParameters Where Name = @p0", gsConnectionString, sName)
            If oTable.Rows.Count > 0 Then Return ADOSupport.GetCleanValue(oTable.Rows(0)("Value"))
        Catch ex As Exception
            LogError("GetCustomParameter: " & ex.Message)
        End Try
        Return sDefault
    End Function

    Public Function UserDefinedDriveDiagnosticsScreenExists(ByVal sName As String) As Boolean
        Try
            ' A query error is logged and counts as "no such screen".
            Return GetTable("Select Id From UserDefinedDriveDiagnosticsScreens Where Name = @p0", gsConnectionString, sName).Rows.Count > 0
        Catch ex As Exception
            LogError("UserDefinedDriveDiagnosticsScreenExists: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists in an import screen's lvMessages the selected server's messages, of one record type or,
    ''' with none given, all, to be checked: Name, Description and, in hidden columns, the Id and
    ''' the RecordType.
    ''' </summary>
    Public Sub LoadImportMessages(ByVal lvMessages As ListView, Optional ByVal eRecordType As MessageTypeEnum? = Nothing)
        ' The columns are added on every call, so call this once per list view. The zero widths
        ' hide Id and RecordType, but readers still find them as SubItems(2) and SubItems(3);
        ' Description is SubItems(1).
        lvMessages.Columns.Add("Name", 200)
        lvMessages.Columns.Add("Description", 200)
        lvMessages.Columns.Add("Id", 0)
        lvMessages.Columns.Add("RecordType", 0)
        Dim oTable As DataTable
        ' A given type filters by its integer value. With Nothing, every message of the server is
        ' listed.
        If eRecordType.HasValue Then
            oTable = GetTable("Select Id, Name, Description, RecordType From Messages Where ServerId = @p0 And RecordType = @p1", gsConnectionString, gnServerId, CInt(eRecordType.Value))
        Else
            oTable = GetTable("Select Id, Name, Description, RecordType From Messages Where ServerId = @p0", gsConnectionString, gnServerId)
        End If
        For Each oRow As DataRow In oTable.Rows
            Dim oItem As ListViewItem = lvMessages.Items.Add(ADOSupport.GetCleanValue(oRow("Name")))
            oItem.SubItems.Add(ADOSupport.GetCleanValue(oRow("Description")))
            oItem.SubItems.Add(ADOSupport.GetCleanValue(oRow("Id")))
            oItem.SubItems.Add(ADOSupport.GetCleanIntegerValue(oRow("RecordType")))
        Next
    End Sub

#End Region

#Region "Schema upgrades"
    ''' <summary>Runs DDL that creates what an older database lacks; each step checks first.</summary>
    Private Sub ExecuteUpgrade(ByVal sSQL As String)
        ' Errors are shown in full in a message box and are not logged. Each upgrade sends all of
        ' its statements as one batch.
        Try
            ADOSupport.ExecuteSQL(sSQL, gsConnectionString)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Function CreateTableSQL(ByVal sTable As String, ByVal sColumns As String) As String
        ' Every table gets an identity Id and a clustered primary key named PK_<table>. An
        ' existing table is left untouched, even if it lacks some of these columns. sColumns must
        ' not be empty, because a comma follows Id. The trailing "; " lets results be joined into
        ' one batch.
        Return "IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[" & sTable & "]') AND type in (N'U')) CREATE TABLE [dbo].[" & sTable & "](" & _
            "[Id] [int] IDENTITY(1,1) NOT NULL, " & sColumns & ", CONSTRAINT [PK_" & sTable & "] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY]; "
    End Function

    Private Function AddColumnSQL(ByVal sTable As String, ByVal sColumn As String, ByVal sType As String) As String
        ' Added columns are always nullable, so existing rows get NULL. As with CreateTableSQL,
        ' the trailing "; " allows concatenation.
        Return "If Not Exists (Select Column_Name From INFORMATION_SCHEMA.columns Where Table_Name = '" & sTable & "' And Column_Name = '" & sColumn & "') Alter Table " & sTable & " ADD " & sColumn & " " & sType & " NULL; "
    End Function

    Public Sub UpdateUserDefinedDriveDiagnosticsDatabase()
        ' Three tables and one column in one batch. Once all of them exist, running it again
        ' changes nothing.
        ExecuteUpgrade(CreateTableSQL("UserDefinedDriveDiagnosticsScreens", "[Name] [varchar](250) NULL") & _
            CreateTableSQL("UserDefinedDriveDiagnosticsScreenWords", "[UserDefinedDriveDiagnosticsScreenID] [int] NULL, [Name] [varchar](250) NULL, [Type] [int] NULL, [ClientLabel] [varchar](250) NULL, [FillInEmptyValues] [bit] NULL, [Visible] [bit] NULL, [SortOrder] [float] NULL") & _
            CreateTableSQL("UserDefinedDriveDiagnosticsWordLayout", "[UserDefinedDriveDiagnosticsScreenWordID] [int] NULL, [Index] [int] NULL, [SetColor] [varchar](50) NULL, [ClearColor] [varchar](50) NULL, [ClientLabel] [varchar](250) NULL") & _
            AddColumnSQL("OverviewDriveInfo", "UserDefinedDriveDiagnosticsScreenName", "varchar(250)"))
    End Sub

    Public Sub UpdateCustomOverviewsDatabase()
        ExecuteUpgrade(CreateTableSQL("CustomOverviewScreens", "[ServerId] [int] NULL, [Name] [varchar](250) NULL, [Assembly] [varchar](250) NULL, [Module] [varchar](250) NULL, [Routine] [varchar](250) NULL, [SortOrder] [float] NULL"))
    End Sub

    Public Sub UpdateMinMaxOverviewDatabase()
        ' Item rows get two int keys, then 21 varchar(250) columns from the list below, then
        ' ShowCaption and SortOrder. Values such as MinValue are therefore stored as text.
        Dim sItemColumns As String = "[MinMaxOverviewScreenId] [int] NULL, [ServerId] [int] NULL"
        ' Each continued piece of the list ends in a comma; without it, two names would merge into
        ' one column name.
        For Each sColumn As String In Split("Title,MinValue,MinLabel,LowValue,LowLabel,HighValue,HighLabel,MaxValue,MaxLabel,Expression,FormatString," & _
                                            "InRangeCaption,InRangeForeColor,InRangeBackColor,MidRangeCaption,MidRangeForeColor,MidRangeBackColor," & _
                                            "OutRangeCaption,OutRangeForeColor,OutRangeBackColor,MinMaxLowHighBackgroundColor", ",")
            sItemColumns &= ", [" & sColumn & "] [varchar](250) NULL"
        Next
        sItemColumns &= ", [ShowCaption] [bit] NULL, [SortOrder] [float] NULL"
        ExecuteUpgrade(CreateTableSQL("MinMaxOverviewScreens", "[ServerId] [int] NULL, [Name] [varchar](250) NULL, [SortOrder] [float] NULL") & _
            CreateTableSQL("MinMaxOverviewScreenItems", sItemColumns))
    End Sub

    Public Sub UpdateFeedbackValuesDatabase()
        ' Same shape as the MinMax screens: a screen table keyed by server, and an item table
        ' pointing back to it by FeedbackValuesOverviewScreenId.
        ExecuteUpgrade(CreateTableSQL("FeedbackValuesOverviewScreens", "[ServerId] [int] NULL, [Name] [varchar](250) NULL, [SortOrder] [float] NULL") & _
            CreateTableSQL("FeedbackValuesOverviewScreenItems", "[FeedbackValuesOverviewScreenId] [int] NULL, [ServerId] [int] NULL, [Title] [varchar](250) NULL, [Expression] [varchar](250) NULL, [Units] [varchar](250) NULL, [FormatString] [varchar](250) NULL, [SortOrder] [float] NULL"))
    End Sub

    ''' <summary>
    ''' Older databases lack OverviewScreens.SortOrder; screens without one are ordered by Id.
    ''' </summary>
    Public Sub UpdateScreenSortOrder()
        ' The Update runs on every call but only touches rows still NULL. A row with Id 7 gets
        ' SortOrder 7, which keeps the old Id order.
        ExecuteUpgrade(AddColumnSQL("OverviewScreens", "SortOrder", "float") & _
            "Update OverviewScreens Set SortOrder = Id Where SortOrder Is Null; ")
    End Sub

    ''' <summary>
    ''' Widens OverviewDriveInfo.UserDefinedDriveDiagnosticsScreenName to the 250 characters a
    ''' screen name may have.
    ''' </summary>
    Public Sub FixDriveInfoLengthColumn()
        Dim oDataReader As SqlDataReader = Nothing
        Try
            ' Only the result's schema is used. One row is enough for GetSchemaTable to describe
            ' every column.
            oDataReader = ADOSupport.ExecuteSQLWithReturn("Select Top 1 * From OverviewDriveInfo", gsConnectionString, 30)
            Dim oDataTable As DataTable = oDataReader.GetSchemaTable
            oDataReader.Close()
            For Each oColumn As DataRow In oDataTable.Rows
                ' DataType holds the .NET type, so any character column reports "String".
                ' ColumnSize is its declared length: a varchar(50) is widened, while 250 or more
                ' is left alone. The name is compared in lower case, so any casing matches.
                If LCase(oColumn("ColumnName")) = "userdefineddrivediagnosticsscreenname" AndAlso CType(oColumn("DataType"), Type).Name = "String" AndAlso CInt(oColumn("ColumnSize")) < 250 Then
                    ExecuteUpgrade("ALTER TABLE OverviewDriveInfo ALTER COLUMN UserDefinedDriveDiagnosticsScreenName VarChar(250)")
                End If
            Next
        Catch ex As Exception
            LogError("FixDriveInfoLengthColumn: " & ex.Message)
        Finally
            ' Closes the reader when an exception came before the Close above.
            If oDataReader IsNot Nothing AndAlso Not oDataReader.IsClosed Then oDataReader.Close()
        End Try
    End Sub
#End Region

#Region "Backup and restore"
    ''' <summary>
    ''' Backs up the current database into sFileName, asked for when "". SQL Server's messages go to
    ''' the main window's BackupCallback.
    ''' </summary>
    Public Sub BackupRoutine(ByVal sFileName As String)
        ' Only the current database can be backed up; its name comes from the connection string's
        ' Initial Catalog.
        Dim sDatabase As String = ExtractFromConnectionString(gsConnectionString, "Initial Catalog")
        If sDatabase = "" Then
            MsgBox("You must be connected to a database in order to back it up.  Use File, Select Database to connect.")
            Exit Sub
        End If
        If sFileName = "" Then
            Dim dlgSave As New SaveFileDialog
            dlgSave.Title = "Backup file"
            dlgSave.Filter = "Bak files (*.BAK)|*.bak|All files (*.*)|*.*"
            ' The suggested name is the database name, an underscore, an eight-digit date, an
            ' underscore, a four-digit time, and ".bak".
            dlgSave.FileName = sDatabase & "_" & Format(Now, "yyyyMMdd_HHmm") & ".bak"
            ' Puts the process's current directory back after the dialog, so relative paths
            ' elsewhere are not affected.
            dlgSave.RestoreDirectory = True
            If dlgSave.ShowDialog() <> DialogResult.OK Then Exit Sub
            sFileName = dlgSave.FileName
        End If
        Try
            Using oConnection As New SqlConnection(gsConnectionString)
                ' InfoMessage delivers SQL Server's informational messages while the backup runs.
                ' The handler goes on before Open so no message is missed.
                If goNonMdiMain IsNot Nothing Then AddHandler oConnection.InfoMessage, AddressOf goNonMdiMain.BackupCallback
                oConnection.Open()
                ' The path is on the SQL Server machine's disk, not necessarily this computer's.
                ' WITH INIT overwrites the backup sets already in the file, so the file then holds
                ' only this backup.
                Dim oCommand As New SqlCommand("BACKUP DATABASE @Database TO DISK = @File WITH INIT", oConnection)
                ' 0 removes the time limit. A large backup would otherwise stop at the default 30
                ' seconds.
                oCommand.CommandTimeout = 0
                oCommand.Parameters.AddWithValue("@Database", sDatabase)
                oCommand.Parameters.AddWithValue("@File", sFileName)
                oCommand.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' Written to the registry-named log as well as shown, because the full exception helps
            ' with server-side failures.
            LogToFileWithoutCheck("BackupRoutine: " & ex.ToString)
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>The current connection pointed at master, from where a database can be restored.</summary>
    Private Function MasterConnectionString() As String
        ' The builder parses and rebuilds the string, keeping the server and credentials and
        ' changing only the catalog.
        Dim oBuilder As New SqlConnectionStringBuilder(gsConnectionString)
        oBuilder.InitialCatalog = "master"
        Return oBuilder.ConnectionString
    End Function

    ''' <summary>
    ''' Restores sFileName into sDatabaseName. Except for the name the backup came from, the files
    ''' are moved to files named after the target, so they do not clash with the source database's.
    ''' SQL Server's messages go to the main window's RestoreCallback, which runs
    ''' gdOnRestoreCompleteRoutine when the restore succeeded.
    ''' </summary>
    Public Sub RestoreRoutine(ByVal sFileName As String, ByVal sDatabaseName As String, ByVal eBackupOption As BackupOption)
        Try
            Dim sMaster As String = MasterConnectionString()
            ' REPLACE lets the restore overwrite an existing database of the target name.
            Dim sSQL As String = "RESTORE DATABASE @Database FROM DISK = @File WITH REPLACE"
            Dim oFiles As DataTable = Nothing
            ' With FromBackup there is no MOVE, so the files return to the paths stored in the
            ' backup. Otherwise FILELISTONLY gives one row per file, and two rows produce ", MOVE
            ' @Logical0 TO @Physical0, MOVE @Logical1 TO @Physical1".
            If eBackupOption <> BackupOption.FromBackup Then
                oFiles = GetTable("RESTORE FILELISTONLY FROM DISK = @p0", sMaster, sFileName)
                For n As Integer = 0 To oFiles.Rows.Count - 1
                    sSQL &= ", MOVE @Logical" & n & " TO @Physical" & n
                Next
            End If
            ' Connections to the database being replaced would block the restore.
            SqlConnection.ClearAllPools()
            Using oConnection As New SqlConnection(sMaster)
                ' RestoreCallback receives the messages of this connection, including the one that
                ' ends the restore.
                If goNonMdiMain IsNot Nothing Then AddHandler oConnection.InfoMessage, AddressOf goNonMdiMain.RestoreCallback
                oConnection.Open()
                Dim oCommand As New SqlCommand(sSQL, oConnection)
                ' No time limit, as for the backup.
                oCommand.CommandTimeout = 0
                oCommand.Parameters.AddWithValue("@Database", sDatabaseName)
                oCommand.Parameters.AddWithValue("@File", sFileName)
                If oFiles IsNot Nothing Then
                    For n As Integer = 0 To oFiles.Rows.Count - 1
                        Dim sPhysical As String = ADOSupport.GetCleanValue(oFiles.Rows(n)("PhysicalName"))
                        ' Takes the last separator of either kind. It is 0 when there is none, so
                        ' Left(sPhysical, 0) yields an empty folder.
                        Dim nFolderEnd As Integer = Math.Max(InStrRev(sPhysical, "\"), InStrRev(sPhysical, "/"))
                        Dim nDot As Integer = InStrRev(sPhysical, ".")
                        ' "D:\Data\Plant.mdf" gives nFolderEnd 8 and nDot 14, so the folder is
                        ' "D:\Data\" and the extension ".mdf". A dot inside the folder part alone
                        ' gives no extension.
                        Dim sExtension As String = IIf(nDot > nFolderEnd, Mid(sPhysical, nDot), "")
                        ' Log files get "_log", the first row gets no suffix, and later data files
                        ' get "_n". Restoring into Copy gives "D:\Data\Copy.mdf",
                        ' "D:\Data\Copy_log.ldf", and a third data file "Copy_2.ndf".
                        Dim sSuffix As String = IIf(ADOSupport.GetCleanValue(oFiles.Rows(n)("Type")) = "L", "_log", IIf(n = 0, "", "_" & n))
                        oCommand.Parameters.AddWithValue("@Logical" & n, ADOSupport.GetCleanValue(oFiles.Rows(n)("LogicalName")))
                        oCommand.Parameters.AddWithValue("@Physical" & n, Left(sPhysical, nFolderEnd) & sDatabaseName & sSuffix & sExtension)
                    Next
                End If
                oCommand.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            LogToFileWithoutCheck("RestoreRoutine: " & ex.ToString)
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>Name of the database a backup file was taken from, "" when it cannot be read.</summary>
    Public Function GetBackupDatabaseName(ByVal sFileName As String) As String
        Try
            ' HEADERONLY returns one row per backup set in the file; the first set's DatabaseName
            ' is used.
            Dim oTable As DataTable = GetTable("RESTORE HEADERONLY FROM DISK = @p0", MasterConnectionString(), sFileName)
            If oTable.Rows.Count > 0 Then Return ADOSupport.GetCleanValue(oTable.Rows(0)("DatabaseName"))
        Catch ex As Exception
            LogToFileWithoutCheck("GetBackupDatabaseName: " & ex.ToString)
            MsgBox(ex.Message)
        End Try
        Return ""
    End Function

    Public Function DBExists(ByVal sDatabaseName As String) As Boolean
        Try
            ' Asked through master, so it works whatever database the current connection names.
            Return GetTable("Select name From master..sysdatabases Where name = @p0", MasterConnectionString(), sDatabaseName).Rows.Count > 0
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function
#End Region

End Module
