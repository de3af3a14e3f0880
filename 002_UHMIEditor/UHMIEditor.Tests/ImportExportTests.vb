Imports System.IO
Imports UHMIEditor.UHMIEditorGlobal

''' <summary>
''' The Import / Export menu's jobs against the SQL Server stand-in: exports of a filled database
''' imported into a second database made from the schema, and the RSLogix tag import.
''' </summary>
<Collection("SQL")>
Public Class ImportExportTests
    Implements IDisposable
    ''' <summary>
    ''' The "SQL" collection's shared fixture, used to create the databases each test fills.
    ''' </summary>
    Private ReadOnly oSql As SqlStandIn
    ''' <summary>
    ''' Gives each test a fresh folder, since xUnit makes an instance per test. The "N" format
    ''' writes the Guid as 32 hex digits with no hyphens.
    ''' </summary>
    Private ReadOnly sFolder As String = Path.Combine(Path.GetTempPath(), "uhmi-import-export-" & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal oSqlStandIn As SqlStandIn)
        oSql = oSqlStandIn
        ' The folder is created here so that every test can write its CSV files before any screen
        ' opens.
        Directory.CreateDirectory(sFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes every file the test wrote.
        Directory.Delete(sFolder, True)
    End Sub

    ''' <summary>Makes the editor work on another database and server, as File / Select Database does.</summary>
    Private Shared Sub UseDatabase(ByVal sConnection As String, ByVal nServerId As Integer)
        ' The import screens opened after this call work on the new database, as the row
        ' comparisons in the tests show.
        gsConnectionString = sConnection
        gnServerId = nServerId
    End Sub

    Private Shared Sub Exec(ByVal sConnection As String, ByVal sSQL As String, ByVal nServerId As Integer)
        Using oConnection As New Data.SqlClient.SqlConnection(sConnection)
            oConnection.Open()
            Dim oCommand As New Data.SqlClient.SqlCommand(sSQL, oConnection)
            oCommand.Parameters.AddWithValue("@S", nServerId)
            ' An upper bound of 9 gives 10 bytes: Int32 100 at offset 0, Int32 150 at offset 4 and
            ' UInt16 1 at offset 8, in machine byte order. On a little-endian machine Rows shows
            ' this as "64-00-00-00-96-00-00-00-01-00".
            Dim aInfo(9) As Byte
            BitConverter.GetBytes(100).CopyTo(aInfo, 0)
            BitConverter.GetBytes(150).CopyTo(aInfo, 4)
            BitConverter.GetBytes(CUShort(1)).CopyTo(aInfo, 8)
            oCommand.Parameters.Add("@Info", SqlDbType.VarBinary).Value = aInfo
            oCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The rows a query gives, each as its values joined by "|", sorted.</summary>
    Private Shared Function Rows(ByVal sConnection As String, ByVal sSQL As String, ByVal nServerId As Integer) As List(Of String)
        ' Each field is prefixed with "|", so a row of Speed and NULL becomes "|Speed|".
        ' Convert.ToString gives "" for DBNull, so NULL and '' compare equal.
        Dim oRows As New List(Of String)
        Using oConnection As New Data.SqlClient.SqlConnection(sConnection)
            oConnection.Open()
            Dim oCommand As New Data.SqlClient.SqlCommand(sSQL, oConnection)
            oCommand.Parameters.AddWithValue("@S", nServerId)
            Using oReader As Data.SqlClient.SqlDataReader = oCommand.ExecuteReader()
                Do While oReader.Read()
                    Dim sRow As String = ""
                    For n As Integer = 0 To oReader.FieldCount - 1
                        Dim oValue As Object = oReader(n)
                        ' Byte arrays become hyphenated hex so that Messages.Info can be compared
                        ' as text.
                        If TypeOf oValue Is Byte() Then oValue = BitConverter.ToString(oValue)
                        ' The invariant culture keeps a decimal such as 0.5 from turning into
                        ' "0,5".
                        sRow &= "|" & Convert.ToString(oValue, Globalization.CultureInfo.InvariantCulture)
                    Next
                    oRows.Add(sRow)
                Loop
            End Using
        End Using
        ' Sorting makes the list independent of the order rows come back in, so two databases can
        ' be compared list to list.
        oRows.Sort()
        Return oRows
    End Function

    ''' <summary>A message, a trend, an event category, two groups (one with a comma in its name) and two tags, one with no trend and no units.</summary>
    Private Shared Sub FillTags(ByVal sConnection As String, ByVal nServerId As Integer, ByVal bTags As Boolean)
        ' The unfiltered Select Id subqueries below assume one row each in Trends, EventCategories
        ' and Messages, so this runs at most once per database.
        Exec(sConnection, "Insert Trends (ServerId, Name, RawHours, ReducedHours, RawSampleRateMs, ReducedSampleRate, RawBlockSampleCount, ReducedBlockSampleCount, RawBlockCount, ReducedBlockCount) Values (@S, 'Live', 24, 720, 1000, 60, 100, 100, 10, 10)", nServerId)
        Exec(sConnection, "Insert EventCategories (ServerId, Name, ForeColor, BackColor, Flags, ShortName, SortOrder) Values (@S, 'Fault', 'Red', 'White', 1, 'F', 0)", nServerId)
        Exec(sConnection, "Insert Messages (ServerId, Name, RecordType, Enabled, Description, InputSize, OutputSize, InputRateMs, OutputRateMs, InputStatusSize, OutputStatusSize, ConfigSize, Info) Values (@S, 'Drive1', 2, 1, 'Drive one', 64, 0, 50, 0, 0, 0, 0, @Info)", nServerId)
        ' With bTags False the database gets only the trend, category and message, so tags
        ' imported into it can resolve those names.
        If Not bTags Then Return
        ' Area1 goes first because the later rows look it up by name.
        Exec(sConnection, "Insert Variables (ServerId, Type, Parent, DataTypeId, Name, Unresolved, SortOrder) Values (@S, 1, 0, 1, 'Area1', 0, 1)", nServerId)
        ' A comma inside a group name must survive the CSV round trip.
        Exec(sConnection, "Insert Variables (ServerId, Type, Parent, DataTypeId, Name, Unresolved, SortOrder) Values (@S, 1, (Select Id From Variables Where Name = 'Area1'), 1, 'Pumps, east', 0, 2)", nServerId)
        ' Speed sits in 'Pumps, east', which lies under Area1, so its parent lookup needs both
        ' groups to exist already.
        Exec(sConnection, "Insert Variables (ServerId, Type, Unresolved, Name, Description, MessageId, DataTypeId, ByteOffset, BitOffset, Parent, Units, ScaleFactor, ScaleOffset, Flags, EventCategoryId, EventText, EventFlags, EventClassMask, UserItem1, UserItem2, RawMin, RawMax, TrendId) " &
             "Values (@S, 0, 0, 'Speed', 'Line speed', (Select Id From Messages), 5, 4, 0, (Select Id From Variables Where Name = 'Pumps, east'), 'm/min', 0.5, 1, 0, (Select Id From EventCategories), 'Line speed', 0, 0, 'u1', 'u2', 0, 100, (Select Id From Trends))", nServerId)
        ' The doubled quotes give the description Drive "on". Running has empty units and a NULL
        ' TrendId, which tests the left joins in sTagRows.
        Exec(sConnection, "Insert Variables (ServerId, Type, Unresolved, Name, Description, MessageId, DataTypeId, ByteOffset, BitOffset, Parent, Units, ScaleFactor, ScaleOffset, Flags, EventCategoryId, EventText, EventFlags, EventClassMask, UserItem1, UserItem2, RawMin, RawMax, TrendId) " &
             "Values (@S, 0, 0, 'Running', 'Drive ""on""', (Select Id From Messages), 3, 0, 3, (Select Id From Variables Where Name = 'Area1'), '', 1, 0, 4, (Select Id From EventCategories), 'Drive on', 0, 0, '', '', 0, 0, NULL)", nServerId)
    End Sub

    ''' <summary>Users, a drive overview, permissives and the overview and diagnostics screens.</summary>
    Private Shared Sub FillScreens(ByVal sConnection As String, ByVal nServerId As Integer)
        ' Parents go in before children because each child finds its parent with an unfiltered
        ' subquery. That works only while the parent table holds one row, as OverviewScreens and
        ' OverviewSections do here.
        Exec(sConnection, "Insert UserRights (ServerId, Name, Bit) Values (@S, 'Setpoints', 3)", nServerId)
        Exec(sConnection, "Insert Users (ServerId, UserName, PasswordHash, RightsBitMask) Values (@S, 'Bob', 'ABC123', 8)", nServerId)
        Exec(sConnection, "Insert OverviewScreens (ServerId, Name, SortOrder, UserRightsId) Values (@S, 'Drives', 1, (Select Id From UserRights))", nServerId)
        Exec(sConnection, "Insert OverviewSections (ServerId, ScreenId, Name, Prefix, Suffix, SortOrder, RollCalibration) Values (@S, (Select Id From OverviewScreens), 'Unwind', 'UW', 'A', 1, 0)", nServerId)
        Exec(sConnection, "Insert OverviewColumns (ServerId, ScreenId, OverviewColumnTypeId, Title, Units, FormatString, ForegroundColor, BackgroundColor, BargraphEnabled, BargraphMin, BargraphMax, SortOrder, RollCalibration, SPAD) Values (@S, (Select Id From OverviewScreens), 1, 'State', '', '', 'Black', 'White', 0, 0, 0, 1, 0, 0)", nServerId)
        Exec(sConnection, "Insert OverviewColumns (ServerId, ScreenId, OverviewColumnTypeId, Title, Units, FormatString, ForegroundColor, BackgroundColor, BargraphEnabled, BargraphMin, BargraphMax, SortOrder, RollCalibration, SPAD) Values (@S, (Select Id From OverviewScreens), 2, 'Speed', 'm/min', '0.0', 'Black', 'White', 1, 0, 100, 2, 0, 0)", nServerId)
        Exec(sConnection, "Insert OverviewStatuses (ServerId, ColumnId, SectionId, [Index], Caption, ForegroundColor, BackgroundColor, Expression) Values (@S, (Select Id From OverviewColumns Where Title = 'State'), (Select Id From OverviewSections), 0, 'Run', 'Lime', 'Black', 'Running')", nServerId)
        Exec(sConnection, "Insert OverviewSectionVColumn (SectionId, ColumnId, Expression, Units, FormatString, SetpointExpression) Values ((Select Id From OverviewSections), (Select Id From OverviewColumns Where Title = 'Speed'), 'Speed', 'm/min', '0.0', '')", nServerId)
        ' Each string is split on commas into type id, title and sort order; "4, 'Setpoint', 4"
        ' gives 4, 'Setpoint' and 4 spliced into the values. A title here therefore cannot contain
        ' a comma.
        For Each sColumn As String In {"3, 'Fault', 3", "4, 'Setpoint', 4", "5, 'Jog', 5"}
            Exec(sConnection, "Insert OverviewColumns (ServerId, ScreenId, OverviewColumnTypeId, Title, Units, FormatString, ForegroundColor, BackgroundColor, BargraphEnabled, BargraphMin, BargraphMax, SortOrder, RollCalibration, SPAD) Values (@S, (Select Id From OverviewScreens), " & sColumn.Split(","c)(0) & "," & sColumn.Split(","c)(1) & ", '%', '0', 'Black', 'White', 0, 0, 0," & sColumn.Split(","c)(2) & ", 0, 0)", nServerId)
        Next
        ' The drive info refers to the diagnostics screen 'Fault Word' by its text, and that
        ' screen is inserted further down.
        Exec(sConnection, "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, UserDefinedDriveDiagnosticsScreenName) Values ((Select Id From OverviewSections), (Select Id From OverviewColumns Where Title = 'Fault'), 32, 'DriveFault', 'DriveWarning', 'Fault Word')", nServerId)
        Exec(sConnection, "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register4, Register5, Register12) Values ((Select Id From OverviewSections), (Select Id From OverviewColumns Where Title = 'Setpoint'), 10, 'Download', 'Ack', '0', '100', 'Speed', '1')", nServerId)
        Exec(sConnection, "Insert OverviewSectionVColumn (SectionId, ColumnId, Expression, Units, FormatString, SetpointExpression) Values ((Select Id From OverviewSections), (Select Id From OverviewColumns Where Title = 'Setpoint'), 'Speed', '%', '0', 'SpeedRef')", nServerId)
        Exec(sConnection, "Insert OverviewDriveInfo (SectionId, ColumnId, FaultType, Register1, Register2, Register3, Register9) Values ((Select Id From OverviewSections), (Select Id From OverviewColumns Where Title = 'Jog'), 11, 'Group1', 'JogValue', 'JogDownload', 'JogPB')", nServerId)
        Exec(sConnection, "Insert OverviewSectionVColumn (SectionId, ColumnId, Expression, Units, FormatString, SetpointExpression) Values ((Select Id From OverviewSections), (Select Id From OverviewColumns Where Title = 'Jog'), '', '%', '0', '')", nServerId)
        Exec(sConnection, "Insert OverviewStatuses (ServerId, ColumnId, SectionId, OtherId, [Index], Caption, ForegroundColor, BackgroundColor, Expression) Values (@S, (Select Id From OverviewColumns Where Title = 'Jog'), (Select Id From OverviewSections), 0, 0, 'Jogging', 'Lime', 'Black', 'JogPB')", nServerId)
        Exec(sConnection, "Insert PermissiveScreens (ServerId, Name, SortOrder) Values (@S, 'Start', 1)", nServerId)
        Exec(sConnection, "Insert Permissives (ServerId, ScreenId, ParentId, Name, UserHelp, MaintenanceHelp, ExternalHelpLocation, IsBlank, IsHeader, ExternalHelp, SortOrder) Values (@S, (Select Id From PermissiveScreens), 0, 'Guards', 'Close guards', '', '', 0, 1, 0, 1)", nServerId)
        ' The subquery finds 'Guards' as the parent because it is then the only permissive. Once
        ' this row exists, the same subquery would match two rows.
        Exec(sConnection, "Insert Permissives (ServerId, ScreenId, ParentId, Name, UserHelp, MaintenanceHelp, ExternalHelpLocation, IsBlank, IsHeader, ExternalHelp, SortOrder) Values (@S, (Select Id From PermissiveScreens), (Select Id From Permissives), 'Door', '', 'Switch S1', '', 0, 0, 0, 2)", nServerId)
        Exec(sConnection, "Insert PermissiveStates (PermissiveId, [Index], Caption, ForegroundColor, BackgroundColor, Expression) Values ((Select Id From Permissives Where Name = 'Door'), 0, 'Closed', 'Lime', 'Black', 'Running')", nServerId)
        Exec(sConnection, "Insert MinMaxOverviewScreens (ServerId, Name, SortOrder) Values (@S, 'Temps', 1)", nServerId)
        Exec(sConnection, "Insert MinMaxOverviewScreenItems (MinMaxOverviewScreenId, ServerId, Title, MinValue, MinLabel, MaxValue, MaxLabel, Expression, FormatString, ShowCaption, InRangeCaption, InRangeForeColor, InRangeBackColor, OutRangeCaption, OutRangeForeColor, OutRangeBackColor, SortOrder) " &
             "Values ((Select Id From MinMaxOverviewScreens), @S, 'Oil', '0', 'Low', '90', 'High', 'Speed', '0.0', 1, 'OK', 'Black', 'Lime', 'Bad', 'White', 'Red', 1)", nServerId)
        Exec(sConnection, "Insert FeedbackValuesOverviewScreens (ServerId, Name, SortOrder) Values (@S, 'Values', 1)", nServerId)
        Exec(sConnection, "Insert FeedbackValuesOverviewScreenItems (FeedbackValuesOverviewScreenId, ServerId, Title, Expression, Units, FormatString, SortOrder) Values ((Select Id From FeedbackValuesOverviewScreens), @S, 'Line', 'Speed', 'm/min', '0.0', 1)", nServerId)
        ' This table has no ServerId column, which is why its query in sFullRows carries no server
        ' filter.
        Exec(sConnection, "Insert UserDefinedDriveDiagnosticsScreens (Name) Values ('Fault Word')", nServerId)
        Exec(sConnection, "Insert UserDefinedDriveDiagnosticsScreenWords (UserDefinedDriveDiagnosticsScreenID, Name, Type, ClientLabel, FillInEmptyValues, Visible, SortOrder) Values ((Select Id From UserDefinedDriveDiagnosticsScreens), 'Status', 16, 'Drive Status', 0, 1, 0)", nServerId)
        Exec(sConnection, "Insert UserDefinedDriveDiagnosticsWordLayout (UserDefinedDriveDiagnosticsScreenWordID, [Index], SetColor, ClearColor, ClientLabel) Values ((Select Id From UserDefinedDriveDiagnosticsScreenWords), 0, 'Lime', 'Control', 'Running')", nServerId)
    End Sub

    ''' <summary>What the tag jobs move, with ids replaced by the names they stand for.</summary>
    Private Shared ReadOnly sTagRows As String =
        "Select V.Name, V.Description, M.Name, V.DataTypeId, V.ByteOffset, V.BitOffset, G.Name, V.Units, V.ScaleFactor, V.ScaleOffset, V.Flags, E.Name, V.UserItem1, V.UserItem2, T.Name " &
        "From Variables V Left Join Messages M On M.Id = V.MessageId Left Join Variables G On G.Id = V.Parent Left Join EventCategories E On E.Id = V.EventCategoryId Left Join Trends T On T.Id = V.TrendId Where V.Type = 0 And V.ServerId = @S"

    ''' <summary>What the full jobs move, one query a table.</summary>
    Private Shared ReadOnly sFullRows() As String = {
        "Select Name, RawHours, ReducedHours, RawSampleRateMs, ReducedSampleRate, RawBlockSampleCount, ReducedBlockSampleCount, RawBlockCount, ReducedBlockCount From Trends Where ServerId = @S",
        "Select Name, ForeColor, BackColor, Flags, ShortName, SortOrder From EventCategories Where ServerId = @S",
        "Select Name, RecordType, Enabled, Description, InputSize, OutputSize, InputRateMs, OutputRateMs, InputStatusSize, OutputStatusSize, ConfigSize, Info From Messages Where ServerId = @S",
        "Select V.Name, P.Name From Variables V Left Join Variables P On P.Id = V.Parent Where V.Type = 1 And V.ServerId = @S",
        sTagRows & " Union All Select V.Name, V.EventText, V.EventFlags, V.EventClassMask, V.RawMin, V.RawMax, '', '', '', '', '', '', '', '', '' From Variables V Where V.Type = 0 And V.ServerId = @S",
        "Select U.UserName, U.PasswordHash, U.RightsBitMask, R.Name, R.Bit From Users U, UserRights R Where U.ServerId = @S And R.ServerId = @S",
        "Select S.Name, S.SortOrder, R.Name From OverviewScreens S Left Join UserRights R On R.Id = S.UserRightsId Where S.ServerId = @S",
        "Select Name, Prefix, Suffix, SortOrder From OverviewSections Where ServerId = @S",
        "Select OverviewColumnTypeId, Title, Units, FormatString, ForegroundColor, BackgroundColor, BargraphEnabled, BargraphMin, BargraphMax, SortOrder From OverviewColumns Where ServerId = @S",
        "Select S.OtherId, S.[Index], S.Caption, S.ForegroundColor, S.BackgroundColor, S.Expression, C.Title, X.Name From OverviewStatuses S Join OverviewColumns C On C.Id = S.ColumnId Join OverviewSections X On X.Id = S.SectionId Where S.ServerId = @S",
        "Select V.Expression, V.Units, V.FormatString, V.SetpointExpression, C.Title From OverviewSectionVColumn V Join OverviewColumns C On C.Id = V.ColumnId Where C.ServerId = @S",
        "Select C.Title, D.FaultType, D.Register1, D.Register2, D.Register3, D.Register4, D.Register5, D.Register9, D.Register12, D.UserDefinedDriveDiagnosticsScreenName From OverviewDriveInfo D Join OverviewColumns C On C.Id = D.ColumnId Where C.ServerId = @S",
        "Select S.Name, S.SortOrder, P.Name, P.UserHelp, P.MaintenanceHelp, P.IsHeader, P.SortOrder, Q.Name From Permissives P Join PermissiveScreens S On S.Id = P.ScreenId Left Join Permissives Q On Q.Id = P.ParentId Where P.ServerId = @S",
        "Select P.Name, T.[Index], T.Caption, T.ForegroundColor, T.BackgroundColor, T.Expression From PermissiveStates T Join Permissives P On P.Id = T.PermissiveId Where P.ServerId = @S",
        "Select S.Name, I.Title, I.MinValue, I.MinLabel, I.MaxValue, I.MaxLabel, I.Expression, I.FormatString, I.ShowCaption, I.InRangeCaption, I.InRangeForeColor, I.InRangeBackColor, I.OutRangeCaption, I.OutRangeForeColor, I.OutRangeBackColor, I.SortOrder From MinMaxOverviewScreenItems I Join MinMaxOverviewScreens S On S.Id = I.MinMaxOverviewScreenId Where S.ServerId = @S",
        "Select S.Name, I.Title, I.Expression, I.Units, I.FormatString, I.SortOrder From FeedbackValuesOverviewScreenItems I Join FeedbackValuesOverviewScreens S On S.Id = I.FeedbackValuesOverviewScreenId Where S.ServerId = @S",
        "Select S.Name, W.Name, W.Type, W.ClientLabel, W.FillInEmptyValues, W.Visible, W.SortOrder, L.[Index], L.SetColor, L.ClearColor, L.ClientLabel From UserDefinedDriveDiagnosticsScreens S Left Join UserDefinedDriveDiagnosticsScreenWords W On W.UserDefinedDriveDiagnosticsScreenID = S.Id Left Join UserDefinedDriveDiagnosticsWordLayout L On L.UserDefinedDriveDiagnosticsScreenWordID = W.Id"}

    ''' <summary>
    ''' Ticks every checkbox on the form, however deeply nested, except chkBackup and
    ''' chkDriveOverviewInteractive, which it clears.
    ''' </summary>
    Private Shared Sub CheckAll(ByVal frm As Form)
        For Each oBox As CheckBox In AllControls(frm).OfType(Of CheckBox)()
            oBox.Checked = oBox.Name <> "chkBackup" AndAlso oBox.Name <> "chkDriveOverviewInteractive"
        Next
    End Sub

    ''' <summary>
    ''' Depth-first and lazy: each control is followed by all of its descendants before its next
    ''' sibling.
    ''' </summary>
    Private Shared Function AllControls(ByVal oParent As Control) As IEnumerable(Of Control)
        Return oParent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>
    ''' Fills database A fully, exports it, imports the file into B, and requires every query in
    ''' sFullRows to give the same sorted rows on both.
    ''' </summary>
    <Fact>
    Public Sub FullExportImportedIntoASecondDatabaseGivesTheSameRows()
        Using oUi As New Ui
            Dim nServerA, nServerB As Integer
            Dim sA As String = oSql.CreateDatabaseWithServer(nServerA)
            Dim sB As String = oSql.CreateDatabaseWithServer(nServerB)
            FillTags(sA, nServerA, True)
            FillScreens(sA, nServerA)
            oUi.SetStart(sA, nServerA, 0)
            oUi.Start()
            Dim sFile As String = Path.Combine(sFolder, "full.csv")

            oUi.Click("Import / Export", "Generic CSV Full Export")
            Dim frmExport = oUi.Screen(Of UHMIEditor.frmExportFullGenericCSV)("Full Generic CSV Export")
            frmExport.txtFileName.Text = sFile
            CheckAll(frmExport)
            Ui.Raise(frmExport, "btnOk_Click")

            ' The switch comes after the export and before the import screen opens, so the export
            ' reads A and the import writes B.
            UseDatabase(sB, nServerB)
            oUi.Click("Import / Export", "Generic CSV Full Import")
            Dim frmImport = oUi.Screen(Of UHMIEditor.frmImportFullGenericCSV)("Full Generic CSV Import")
            frmImport.txtFileName.Text = sFile
            CheckAll(frmImport)
            Ui.Raise(frmImport, "btnGo_Click")

            ' Zero errors and no "Bad Trend Name" mean every reference in the file resolved in B.
            Assert.Equal("0", frmImport.txtErrorCount.Text)
            Assert.DoesNotContain("Bad Trend Name", frmImport.txtLog.Text)
            ' The queries name rows instead of using ids, so they match although A and B number
            ' rows differently. The tag query adds a second row per tag, padded with '' to the
            ' fifteen columns of sTagRows, and users are paired with every right. Each query must
            ' return rows on A, so no check passes on two empty lists.
            For Each sQuery As String In sFullRows
                Dim oRowsA As List(Of String) = Rows(sA, sQuery, nServerA)
                Assert.NotEmpty(oRowsA)
                Assert.Equal(oRowsA, Rows(sB, sQuery, nServerB))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A tags-only round trip: B gets the same message, trend and category but no tags, and after
    ''' the import sTagRows must match on both with no messages shown.
    ''' </summary>
    <Fact>
    Public Sub TagExportImportedIntoASecondDatabaseGivesTheSameTags()
        Using oUi As New Ui
            Dim nServerA, nServerB As Integer
            Dim sA As String = oSql.CreateDatabaseWithServer(nServerA)
            Dim sB As String = oSql.CreateDatabaseWithServer(nServerB)
            FillTags(sA, nServerA, True)
            FillTags(sB, nServerB, False)
            oUi.SetStart(sA, nServerA, 0)
            oUi.Start()
            Dim sFile As String = Path.Combine(sFolder, "tags.csv")

            oUi.Click("Import / Export", "Generic CSV Tag Export")
            Dim frmExport = oUi.Screen(Of UHMIEditor.frmExportGenericCSV)("Generic CSV Export")
            frmExport.txtFileName.Text = sFile
            frmExport.chkTrend.Checked = True
            frmExport.chkFlags.Checked = True
            Ui.Raise(frmExport, "btnAll_Click")
            Ui.Raise(frmExport, "btnOk_Click")

            UseDatabase(sB, nServerB)
            oUi.Click("Import / Export", "Generic CSV Tag Import")
            Dim frmImport = oUi.Screen(Of UHMIEditor.frmImportGenericCSV)("Generic CSV Import")
            frmImport.txtFileName.Text = sFile
            Ui.Raise(frmImport, "btnAll_Click")
            Ui.Raise(frmImport, "btnGo_Click")

            ' Speed and Running are expected, with message, group, event and trend given by name;
            ' Running has no trend, so its last field is empty.
            Dim oRowsA As List(Of String) = Rows(sA, sTagRows, nServerA)
            Assert.Equal(2, oRowsA.Count)
            Assert.Equal(oRowsA, Rows(sB, sTagRows, nServerB))
            Assert.Empty(oUi.oMessages)
        End Using
    End Sub

    ''' <summary>
    ''' The RSLogix file holds a TAG line for the INT[32] array Drive1, two ALIAS lines pointing
    ''' into it, and a COMMENT line that gives Running its description.
    ''' </summary>
    <Fact>
    Public Sub LogixImportAddsTheTagsOfAnRSLogixExport()
        Using oUi As New Ui
            Dim nServer As Integer
            Dim sConnection As String = oSql.CreateDatabaseWithServer(nServer)
            FillTags(sConnection, nServer, False)
            oUi.SetStart(sConnection, nServer, 0)
            oUi.Start()
            Dim sFile As String = Path.Combine(sFolder, "logix.csv")
            File.WriteAllLines(sFile, {
                "remark,""CSV-Import-Export""",
                "0.3",
                "TYPE,SCOPE,NAME,DESCRIPTION,DATATYPE,SPECIFIER,ATTRIBUTES",
                "TAG,,Drive1,""Drive one"",""INT[32]"","""",""(RADIX := Decimal)""",
                "ALIAS,,Speed,""Line speed"","""",""Drive1[2]"",""(RADIX := Decimal)""",
                "ALIAS,,Running,"""","""",""Drive1[1].3"",""(RADIX := Decimal)""",
                "COMMENT,,Drive1,""Drive on"","""",""Running"""})
            ' The hook fills in the file path, picks the standard option and confirms.
            oUi.oDialogs.Add(Function(f)
                                 Dim frmFile = TryCast(f, UHMIEditor.frmImport)
                                 If frmFile Is Nothing Then Return False
                                 frmFile.txtFileName.Text = sFile
                                 frmFile.rdoStandard.Checked = True
                                 frmFile.btnOk.PerformClick()
                                 Return True
                             End Function)

            oUi.Click("Import / Export", "RA Logix EthernetIP Import")
            Dim frm = oUi.Screen(Of UHMIEditor.frmImportEthernetIP)("Traditional Logix Import")
            Ui.Raise(frm, "btnAll_Click")
            Ui.Raise(frm, "btnGo_Click")

            ' The offsets follow the aliases at two bytes per INT element: Drive1[2] gives byte 4,
            ' bit 0, and Drive1[1].3 gives byte 2, bit 3. Both tags get message Drive1, scale
            ' factor 1 and trend Live.
            Assert.Equal({"|Running|Drive on|Drive1|3|2|3|||1|0|0||||Live", "|Speed|Line speed|Drive1|1|4|0|||1|0|0||||Live"}, Rows(sConnection, sTagRows, nServer))
            Assert.Empty(oUi.oMessages)
        End Using
    End Sub
    ''' <summary>Opens the full import on a database and imports a file written for the purpose.</summary>
    Private Shared Function FullImport(ByVal oUi As Ui, ByVal sFile As String, ByVal sLines() As String) As UHMIEditor.frmImportFullGenericCSV
        ' The file is rewritten on each call. The screen is opened only if it is not already open,
        ' so a second call reuses the same form.
        File.WriteAllLines(sFile, sLines)
        If oUi.Screen(Of UHMIEditor.frmImportFullGenericCSV)("Full Generic CSV Import") Is Nothing Then oUi.Click("Import / Export", "Generic CSV Full Import")
        Dim frm = oUi.Screen(Of UHMIEditor.frmImportFullGenericCSV)("Full Generic CSV Import")
        frm.txtFileName.Text = sFile
        CheckAll(frm)
        Ui.Raise(frm, "btnGo_Click")
        Return frm
    End Function

    <Fact>
    Public Sub FullImportLogsBadRecordsWithTheirLineAndGoesOn()
        Using oUi As New Ui
            Dim nServer As Integer
            Dim sConnection As String = oSql.CreateDatabaseWithServer(nServer)
            oUi.SetStart(sConnection, nServer, 0)
            oUi.Start()
            Dim frm = FullImport(oUi, Path.Combine(sFolder, "bad.csv"), {
                "Editor Version,4",
                "Trend,""Live"",24,720,1000,60,100,100,10,10",
                "Message,""M1"",Memory,True,"""",8,0,50,0,0,0,0",
                "Tag,""Lost"","""",""Nowhere"",""int16"",0,0,,"""",1,0,0,,"""",0,0,,,0,0,""Live""",
                "Trend,""Bad ""quote"",1,1,1,1,1,1,1,1",
                "Tag,""Kept"","""",""M1"",""int16"",2,0,Area9,"""",1,0,0,,"""",0,0,,,0,0,""Live""",
                "Tag,""Kept"","""",""M1"",""int16"",4,0,,"""",1,0,0,,"""",0,0,,,0,0,""Live""",
                "Trend,""Slow"",x,720,1000,60,100,100,10,10",
                "Tag,""Odd"","""",""M1"",""int16"",6,0,,"""",1,0,0,""Nobody"","""",0,0,,,0,0,""Gone"""})

            Dim sLog As String = frm.txtLog.Text.Replace(vbCr, "")
            Assert.Contains("Error: Bad 'Tag' record at line # 4(Lost)" & vbLf & "  Bad Message Name", sLog)
            Assert.Contains("Error: Malformed record at line # 5", sLog)
            Assert.Contains("Error: Bad 'Tag' record at line # 7(Kept)" & vbLf & "  Duplicate Tag Name", sLog)
            Assert.Contains("Error: Bad 'Trend' record at line # 8" & vbLf & "  Bad Raw Hours", sLog)
            Assert.Contains("Error: Bad 'Tag' record at line # 9(Odd)" & vbLf & "  Bad Event Name,Bad Trend Name", sLog)
            Assert.Equal("3", frm.txtErrorCount.Text)
            Assert.Equal(0, Ui.Sql(sConnection, "Select Count(*) From Variables Where Name = 'Lost'"))
            Assert.Equal(2, Ui.Sql(sConnection, "Select Count(*) From Variables Where Name = 'Kept'"))
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From Variables Where Name = 'Odd' And EventCategoryId Is Null And TrendId Is Null"))
            Assert.Equal("Area9", Ui.Sql(sConnection, "Select G.Name From Variables V Join Variables G On G.Id = V.Parent Where V.Name = 'Kept'"))
            ' Only Live remains in Trends, because both later trend records were dropped.
            Assert.Equal("Live", Ui.Sql(sConnection, "Select Group_Concat(Name) From Trends"))
        End Using
    End Sub

    ''' <summary>
    ''' Imports the same file twice into a database that already holds 'Fault Word', answering the
    ''' conflict with Overwrite the first time and with Insert as "Fault Word 2" the second time.
    ''' </summary>
    <Fact>
    Public Sub DiagnosticsScreenOfAnExistingNameIsOverwrittenOrInsertedUnderANewName()
        Using oUi As New Ui
            Dim nServer As Integer
            Dim sConnection As String = oSql.CreateDatabaseWithServer(nServer)
            FillScreens(sConnection, nServer)
            Exec(sConnection, "Insert UserDefinedDriveDiagnosticsScreens (Name) Values ('Other')", nServer)
            oUi.SetStart(sConnection, nServer, 0)
            oUi.Start()
            ' The hook reads nAnswer each time it runs, so setting the variable later switches the
            ' answer for the second import.
            Dim nAnswer As Integer = 2
            oUi.oDialogs.Add(Function(f)
                                 Dim frmExists = TryCast(f, UHMIEditor.frmUserDefinedDriveDiagnosticsScreenAlreadyExists)
                                 If frmExists Is Nothing Then Return False
                                 If nAnswer = 2 Then
                                     frmExists.btnOverwrite.PerformClick()
                                 Else
                                     frmExists.txtNewName.Text = "Fault Word 2"
                                     frmExists.btnInsert.PerformClick()
                                 End If
                                 Return True
                             End Function)
            Dim sLines() As String = {
                "Editor Version,4",
                "User Defined Drive Diagnostics Screen,""Fault Word""",
                "User Defined Drive Diagnostics Screen Word,""Fault Word"",""Alarm"",1,"""",False,True,0",
                "User Defined Drive Diagnostics Screen Word Layout,""Fault Word"",""Alarm"",0,""Tripped"",""Red"",""Control"""}
            Dim sScreens As String = "Select S.Name, W.Name, L.ClientLabel From UserDefinedDriveDiagnosticsScreens S Left Join UserDefinedDriveDiagnosticsScreenWords W On W.UserDefinedDriveDiagnosticsScreenID = S.Id Left Join UserDefinedDriveDiagnosticsWordLayout L On L.UserDefinedDriveDiagnosticsScreenWordID = W.Id"

            FullImport(oUi, Path.Combine(sFolder, "screen.csv"), sLines)
            ' Overwriting replaces Fault Word's Status word with Alarm, and a word count of 1
            ' shows the old word was deleted. 'Other' has no words, so its left-joined fields are
            ' NULL and print empty.
            Assert.Equal({"|Fault Word|Alarm|Tripped", "|Other||"}, Rows(sConnection, sScreens, nServer))
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From UserDefinedDriveDiagnosticsScreenWords"))

            nAnswer = 1
            FullImport(oUi, Path.Combine(sFolder, "screen.csv"), sLines)
            ' Insert leaves the overwritten Fault Word unchanged and adds Fault Word 2 with its
            ' own word and layout.
            Assert.Equal({"|Fault Word 2|Alarm|Tripped", "|Fault Word|Alarm|Tripped", "|Other||"}, Rows(sConnection, sScreens, nServer))
        End Using
    End Sub
    ''' <summary>
    ''' The import updates Speed and adds New Tag. Ghost (unknown message) and Odd (invalid type)
    ''' end up in no row. Running is missing from the file, so it is offered as unresolved, and the
    ''' hook deletes it.
    ''' </summary>
    <Fact>
    Public Sub TagImportUpdatesAddsAndOffersTheTagsNotInTheFileAsUnresolved()
        Using oUi As New Ui
            Dim nServer As Integer
            Dim sConnection As String = oSql.CreateDatabaseWithServer(nServer)
            FillTags(sConnection, nServer, True)
            oUi.SetStart(sConnection, nServer, 0)
            oUi.Start()
            Dim sFile As String = Path.Combine(sFolder, "tagrules.csv")
            File.WriteAllLines(sFile, {
                "Tag Name,Description,Message Name,Data Type,Byte Offset,Bit Offset,Group Name,Units,Event Name,Scale Factor,Scale Offset,User 1,User 2",
                """Speed"",""New text"",""Drive1"",""real32"",8,0,,"""",,1,0,"""",""""",
                """Ghost"","""",""Nowhere"",""int16"",0,0,,"""",,1,0,"""",""""",
                """Odd"","""",""Drive1"",""string"",0,0,,"""",,1,0,"""",""""",
                """New Tag"","""",""Drive1"",""int16"",12,0,Area1,"""",,1,0,"""","""""})
            Dim oAdded, oUpdated, oUnresolved As String()
            oUi.oDialogs.Add(Function(f)
                                 Dim frmResults = TryCast(f, UHMIEditor.frmImportOldResults)
                                 If frmResults Is Nothing Then Return False
                                 ' The lists are filled at the end of the results' Load.
                                 If frmResults.lstUnresolvedVariables.Items.Count = 0 Then Return True
                                 oAdded = frmResults.lstVariablesAdded.Items.Cast(Of String)().ToArray()
                                 oUpdated = frmResults.lstVariablesUpdated.Items.Cast(Of String)().ToArray()
                                 oUnresolved = frmResults.lstUnresolvedVariables.Items.Cast(Of String)().ToArray()
                                 frmResults.btnDeleteAllUnresolved.PerformClick()
                                 Return True
                             End Function)

            oUi.Click("Import / Export", "Generic CSV Tag Import")
            Dim frm = oUi.Screen(Of UHMIEditor.frmImportGenericCSV)("Generic CSV Import")
            frm.txtFileName.Text = sFile
            Ui.Raise(frm, "btnAll_Click")
            Ui.Raise(frm, "btnGo_Click")

            ' "New Tag" is stored as "New_Tag", with its space turned into an underscore.
            Assert.Equal({"New_Tag"}, oAdded)
            Assert.Equal({"Speed"}, oUpdated)
            Assert.Equal({"Running"}, oUnresolved)
            Assert.Contains("Invalid data type 'string' for tag 'Odd'", frm.txtLog.Text)
            ' Speed keeps event Fault and trend Live although the file's Event Name is empty,
            ' while its empty group and units clear them. New_Tag lands in Area1 at byte 12 with
            ' trend Live, and Running is gone.
            Assert.Equal({"|New_Tag||Drive1|1|12|0|Area1||1|0|0||||Live", "|Speed|New text|Drive1|5|8|0|||1|0|0|Fault|||Live"}, Rows(sConnection, sTagRows, nServer))
        End Using
    End Sub
End Class
