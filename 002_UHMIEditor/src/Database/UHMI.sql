-- UHMI Database Editor: the database schema (SQL Server), with the rows the editor needs
-- before a user can do anything. Run it in an empty database, e.g. sqlcmd -d UHMI -i UHMI.sql.

-- The server tree (Type 1 group, 2 server; the root has Parent 0).
CREATE TABLE Servers (
    Id int IDENTITY PRIMARY KEY,
    Type int,
    Parent int,
    LongName varchar(50),
    ShortName varchar(50) DEFAULT '',
    RawTrendDirectory varchar(250),
    ReducedTrendDirectory varchar(250),
    TrendConfigDirectory varchar(250),
    EventDirectory varchar(250),
    SnapshotDirectory varchar(250),
    EventHistoryCount int
)
GO

-- Read only: the editor and its imports look these up by Id, lower-cased name and SLCDataType.
CREATE TABLE DataTypes (
    Id int PRIMARY KEY,
    Name varchar(50),
    RemoteDataType varchar(50),
    BitSize int,
    SLCDataType int
)
GO

-- Tags (Type 0) and groups (Type 1).
CREATE TABLE Variables (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Type int,
    Parent int,
    MessageId int,
    EventCategoryId int,
    TrendId int,
    DataTypeId int,
    Name varchar(50),
    BaseTag varchar(50),
    Scope varchar(50),
    Description varchar(250),
    EventText varchar(250),
    Units varchar(50),
    UserItem1 varchar(50),
    UserItem2 varchar(50),
    Alias varchar(50),
    ScaleFactor float,
    ScaleOffset float,
    SortOrder float,
    RawMin float,
    RawMax float,
    Flags int,
    Unresolved int,
    BitOffset int,
    ByteOffset int,
    EventFlags int,
    EventClassMask int
)
GO

CREATE TABLE Messages (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    RecordType int,
    ControllerId int,
    Name varchar(50),
    Description varchar(250),
    PLCDataTypeName varchar(50),
    InputSize int,
    OutputSize int,
    InputStatusSize int,
    OutputStatusSize int,
    ConfigSize int,
    InputRateMs real,
    OutputRateMs real,
    Info varbinary(max),
    Enabled bit,
    Unresolved int
)
GO

CREATE TABLE Controllers (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Name varchar(50),
    PortName varchar(50),
    PortDescription varchar(250),
    IPAddress varchar(50),
    PLCControllerName varchar(50),
    PLCModuleName varchar(50),
    PLCModuleDescription varchar(250),
    PLCModuleIPAddress varchar(50),
    PLCModuleSlot varchar(50),
    PLCMoveProgram varchar(50),
    PLCMoveRoutine varchar(50)
)
GO

CREATE TABLE Trends (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Name varchar(50),
    RawHours decimal(18, 0),
    ReducedHours decimal(18, 0),
    RawSampleRateMs decimal(18, 0),
    ReducedSampleRate decimal(18, 0),
    RawBlockSampleCount decimal(18, 0),
    ReducedBlockSampleCount decimal(18, 0),
    RawBlockCount int,
    ReducedBlockCount int
)
GO

CREATE TABLE EventCategories (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Name varchar(50),
    ShortName varchar(50),
    ForeColor varchar(50),
    BackColor varchar(50),
    Flags int,
    SortOrder float
)
GO

CREATE TABLE EventClasses (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Name varchar(50),
    BitNumber int,
    Flags int
)
GO

-- RecordType and Interval 1..3.
CREATE TABLE CustomEvents (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    RecordType int,
    Name varchar(50),
    Description varchar(250),
    Expression varchar(250),
    EventText varchar(250),
    TriggerCategoryId int,
    IntervalCount int,
    Interval int,
    Flags int,
    TimeOfDay varchar(50),
    EventClassMask int
)
GO

CREATE TABLE EventTrendConfig (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    EventName varchar(50),
    TrendExpressions text
)
GO

CREATE TABLE DataTypeTagAbbreviations (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Long varchar(50),
    Short text
)
GO

CREATE TABLE ConnectionStrings (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Name varchar(50),
    Value text
)
GO

-- Custom Event Actions: the statement run on one of the server's connection strings when one of
-- its custom events fires (both by name).
CREATE TABLE CustomEventActions (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    CustomEventName varchar(50),
    ConnectionStringName varchar(50),
    Statement text
)
GO

CREATE TABLE CustomParameters (
    Id int IDENTITY PRIMARY KEY,
    Name varchar(50),
    Value varchar(250)
)
GO

CREATE TABLE Users (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    UserName varchar(50),
    PasswordHash varchar(50),
    RightsBitMask int
)
GO

CREATE TABLE UserRights (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Name varchar(50),
    Bit int
)
GO

CREATE TABLE OverviewScreens (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Name varchar(50),
    SortOrder float,
    UserRightsId int
)
GO

CREATE TABLE OverviewSections (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    ScreenId int,
    Name varchar(50),
    Prefix varchar(50),
    Suffix varchar(50),
    SortOrder float,
    ShowStatus bit,
    RollCalibration bit
)
GO

-- OverviewColumnTypeId 1..5.
CREATE TABLE OverviewColumns (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    ScreenId int,
    OverviewColumnTypeId int,
    Title varchar(50),
    Units varchar(50),
    FormatString varchar(50),
    ForegroundColor varchar(50),
    BackgroundColor varchar(50),
    BargraphEnabled bit,
    BargraphMin float,
    BargraphMax float,
    SortOrder float,
    RollCalibration bit,
    SPAD bit
)
GO

CREATE TABLE OverviewStatuses (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    ColumnId int,
    SectionId int,
    OtherId int,
    [Index] int,
    Caption varchar(50),
    ForegroundColor varchar(50),
    BackgroundColor varchar(50),
    Expression varchar(250),
    [Else] bit
)
GO

CREATE TABLE OverviewSectionVColumn (
    Id int IDENTITY PRIMARY KEY,
    SectionId int,
    ColumnId int,
    Expression varchar(250),
    Units varchar(50),
    FormatString varchar(50),
    SetpointExpression varchar(250)
)
GO

-- FaultType: the drive model, 32 user defined.
CREATE TABLE OverviewDriveInfo (
    Id int IDENTITY PRIMARY KEY,
    SectionId int,
    ColumnId int,
    FaultType int,
    Register1 varchar(250),
    Register2 varchar(250),
    Register3 varchar(250),
    Register4 varchar(250),
    Register5 varchar(250),
    Register6 varchar(250),
    Register7 varchar(250),
    Register8 varchar(250),
    Register9 varchar(250),
    Register10 varchar(250),
    Register11 varchar(250),
    Register12 varchar(250),
    Register13 varchar(250),
    Register14 varchar(250),
    Register15 varchar(250),
    Register16 varchar(250),
    Register17 varchar(250),
    Register18 varchar(250),
    Register19 varchar(250),
    Register20 varchar(250),
    Register21 varchar(250),
    Register22 varchar(250),
    Register23 varchar(250),
    Register24 varchar(250),
    Register25 varchar(250),
    Register26 varchar(250),
    Register27 varchar(250),
    Register28 varchar(250),
    Register29 varchar(250),
    Register30 varchar(250),
    UserDefinedDriveDiagnosticsScreenName varchar(250)
)
GO

CREATE TABLE UserDefinedDriveDiagnosticsScreens (
    Id int IDENTITY PRIMARY KEY,
    Name varchar(250)
)
GO

CREATE TABLE UserDefinedDriveDiagnosticsScreenWords (
    Id int IDENTITY PRIMARY KEY,
    UserDefinedDriveDiagnosticsScreenID int,
    Name varchar(250),
    Type int,
    ClientLabel varchar(250),
    FillInEmptyValues bit,
    Visible bit,
    SortOrder float
)
GO

CREATE TABLE UserDefinedDriveDiagnosticsWordLayout (
    Id int IDENTITY PRIMARY KEY,
    UserDefinedDriveDiagnosticsScreenWordID int,
    [Index] int,
    SetColor varchar(50),
    ClearColor varchar(50),
    ClientLabel varchar(250)
)
GO

CREATE TABLE PermissiveScreens (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Name varchar(50),
    SortOrder float
)
GO

-- ParentId 0 directly under the screen.
CREATE TABLE Permissives (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    ScreenId int,
    ParentId int,
    Name varchar(100),
    UserHelp varchar(max),
    MaintenanceHelp varchar(max),
    ExternalHelpLocation varchar(250),
    IsBlank bit,
    IsHeader bit,
    ExternalHelp bit,
    SortOrder float
)
GO

CREATE TABLE PermissiveStates (
    Id int IDENTITY PRIMARY KEY,
    PermissiveId int,
    [Index] int,
    Caption varchar(50),
    ForegroundColor varchar(50),
    BackgroundColor varchar(50),
    Expression varchar(250),
    [Else] bit
)
GO

CREATE TABLE MinMaxOverviewScreens (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Name varchar(250),
    SortOrder float
)
GO

CREATE TABLE MinMaxOverviewScreenItems (
    Id int IDENTITY PRIMARY KEY,
    MinMaxOverviewScreenId int,
    ServerId int,
    Title varchar(250),
    MinValue varchar(250),
    MinLabel varchar(250),
    LowValue varchar(250),
    LowLabel varchar(250),
    HighValue varchar(250),
    HighLabel varchar(250),
    MaxValue varchar(250),
    MaxLabel varchar(250),
    Expression varchar(250),
    FormatString varchar(250),
    InRangeCaption varchar(250),
    InRangeForeColor varchar(250),
    InRangeBackColor varchar(250),
    MidRangeCaption varchar(250),
    MidRangeForeColor varchar(250),
    MidRangeBackColor varchar(250),
    OutRangeCaption varchar(250),
    OutRangeForeColor varchar(250),
    OutRangeBackColor varchar(250),
    MinMaxLowHighBackgroundColor varchar(250),
    ShowCaption bit,
    SortOrder float
)
GO

CREATE TABLE FeedbackValuesOverviewScreens (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Name varchar(250),
    SortOrder float
)
GO

CREATE TABLE FeedbackValuesOverviewScreenItems (
    Id int IDENTITY PRIMARY KEY,
    FeedbackValuesOverviewScreenId int,
    ServerId int,
    Title varchar(250),
    Expression varchar(250),
    Units varchar(250),
    FormatString varchar(250),
    SortOrder float
)
GO

CREATE TABLE CustomOverviewScreens (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Name varchar(250),
    Assembly varchar(250),
    Module varchar(250),
    Routine varchar(250),
    SortOrder float
)
GO

CREATE TABLE LiveCurveScreens (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Name varchar(50),
    SortOrder float,
    Feedback1Expression varchar(50),
    Feedback1FormatString varchar(50),
    Feedback1Title varchar(50),
    Feedback1Units varchar(50),
    Feedback2Expression varchar(50),
    Feedback2FormatString varchar(50),
    Feedback2Title varchar(50),
    Feedback2Units varchar(50),
    Feedback3Expression varchar(50),
    Feedback3FormatString varchar(50),
    Feedback3Title varchar(50),
    Feedback3Units varchar(50),
    Feedback4Expression varchar(50),
    Feedback4FormatString varchar(50),
    Feedback4Title varchar(50),
    Feedback4Units varchar(50),
    Feedback5Expression varchar(50),
    Feedback5FormatString varchar(50),
    Feedback5Title varchar(50),
    Feedback5Units varchar(50),
    Feedback6Expression varchar(50),
    Feedback6FormatString varchar(50),
    Feedback6Title varchar(50),
    Feedback6Units varchar(50),
    Feedback7Expression varchar(50),
    Feedback7FormatString varchar(50),
    Feedback7Title varchar(50),
    Feedback7Units varchar(50),
    Feedback8Expression varchar(50),
    Feedback8FormatString varchar(50),
    Feedback8Title varchar(50),
    Feedback8Units varchar(50)
)
GO

CREATE TABLE LiveCurves (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    LiveCurveScreenId int,
    Name varchar(50),
    ClearTag varchar(50),
    ReferenceLabel varchar(50),
    FeedbackLabel varchar(50),
    XTag varchar(50),
    XLabel varchar(50),
    XMin float,
    XMax float,
    YTag varchar(50),
    YLabel varchar(50),
    YMin float,
    YMax float,
    Interval int,
    MaxHistoricalHours int,
    SortOrder float,
    Step bit,
    XLabelShort varchar(50),
    YLabelShort varchar(50),
    EnableTag varchar(50)
)
GO

CREATE TABLE LiveCurveReferences (
    Id int IDENTITY PRIMARY KEY,
    LiveCurveId int,
    XReference varchar(50),
    YReference varchar(50),
    SortOrder float,
    Title varchar(50)
)
GO

CREATE TABLE SimpleRecipeElement (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    Label varchar(50),
    Rvar_Name varchar(50),
    Svar_Name varchar(50),
    Fvar_Name varchar(50),
    Tvar_Name varchar(50),
    DefaultValue varchar(50),
    FormatString varchar(50),
    Units varchar(50),
    DatabaseFieldName varchar(50),
    DataType int,
    DisplayType int,
    HighLimit float,
    LowLimit float,
    SortOrder float
)
GO

-- The recipe screen adds columns D1, D2, ... varchar(50).
CREATE TABLE SimpleRecipeData (
    Id int IDENTITY PRIMARY KEY,
    ServerId int
)
GO

CREATE TABLE SimpleRecipeGeneral (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    AMXDownload varchar(50),
    AMXHand varchar(50),
    CaptureButton varchar(50),
    DownloadButton varchar(50),
    NextButton varchar(50),
    FeedbackLabel varchar(50),
    ReferenceLabel varchar(50),
    NextLabel varchar(50),
    MgrTitle varchar(50),
    DisplayTitle varchar(50),
    SIGMAFormatString bit
)
GO

CREATE TABLE SimpleSetpoints (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    SectionName varchar(50),
    SectionNumber int,
    Parameter varchar(50),
    VarSetpoint varchar(50),
    VarUpdate varchar(50),
    VarFeedback varchar(50),
    Units varchar(50),
    StringFormat varchar(50),
    [Function] varchar(50),
    HighLimit float,
    LowLimit float,
    SortOrder float,
    PBArrayNum int,
    PBNum int,
    Pushbutton bit
)
GO

CREATE TABLE SPCDataBanks (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    DatabankPath varchar(250),
    DatabankName varchar(50),
    Enabled bit
)
GO

CREATE TABLE SPCTestConfig (
    Id int IDENTITY PRIMARY KEY,
    ServerId int,
    DatabankID int,
    DataTablePath varchar(250),
    DataTableName varchar(50),
    SourceColumnName varchar(50),
    ResultTagConfigured bit
)
GO
-- spInsertServer 'long name', 'short name', parent, type: adds a Servers row and returns it.
CREATE PROCEDURE spInsertServer @LongName varchar(50), @ShortName varchar(50), @Parent int, @Type int
AS
INSERT Servers (Type, Parent, LongName, ShortName) VALUES (@Type, @Parent, @LongName, @ShortName)
SELECT * FROM Servers WHERE Id = SCOPE_IDENTITY()
GO

-- spDeleteServer id: deletes a server or group with all below it in the tree, and their rows.
CREATE PROCEDURE spDeleteServer @Id int
AS
WITH Tree (Id, Depth) AS (SELECT Id, 0 FROM Servers WHERE Id = @Id
    UNION ALL SELECT s.Id, t.Depth + 1 FROM Servers s INNER JOIN Tree t ON s.Parent = t.Id WHERE t.Depth < 100)
DELETE Servers WHERE Id IN (SELECT Id FROM Tree);
DELETE Variables WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE Messages WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE Controllers WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE Trends WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE EventCategories WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE EventClasses WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE CustomEvents WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE EventTrendConfig WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE DataTypeTagAbbreviations WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE ConnectionStrings WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE Users WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE UserRights WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE OverviewScreens WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE OverviewSections WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE OverviewColumns WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE OverviewStatuses WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE OverviewSectionVColumn WHERE SectionId NOT IN (SELECT Id FROM OverviewSections);
DELETE OverviewDriveInfo WHERE SectionId NOT IN (SELECT Id FROM OverviewSections);
DELETE PermissiveScreens WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE Permissives WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE PermissiveStates WHERE PermissiveId NOT IN (SELECT Id FROM Permissives);
DELETE MinMaxOverviewScreens WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE MinMaxOverviewScreenItems WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE FeedbackValuesOverviewScreens WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE FeedbackValuesOverviewScreenItems WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE CustomOverviewScreens WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE LiveCurveScreens WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE LiveCurves WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE LiveCurveReferences WHERE LiveCurveId NOT IN (SELECT Id FROM LiveCurves);
DELETE SimpleRecipeElement WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE SimpleRecipeData WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE SimpleRecipeGeneral WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE SimpleSetpoints WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE SPCDataBanks WHERE ServerId NOT IN (SELECT Id FROM Servers);
DELETE SPCTestConfig WHERE ServerId NOT IN (SELECT Id FROM Servers)
GO

-- spDeletePermissive id: deletes a permissive with the permissives below it and their states.
CREATE PROCEDURE spDeletePermissive @Id int
AS
WITH Tree (Id, Depth) AS (SELECT Id, 0 FROM Permissives WHERE Id = @Id
    UNION ALL SELECT p.Id, t.Depth + 1 FROM Permissives p INNER JOIN Tree t ON p.ParentId = t.Id WHERE t.Depth < 100)
DELETE Permissives WHERE Id IN (SELECT Id FROM Tree);
DELETE PermissiveStates WHERE PermissiveId NOT IN (SELECT Id FROM Permissives)
GO

-- spDeletePermissiveScreen id: deletes a permissive screen with its permissives and their states.
CREATE PROCEDURE spDeletePermissiveScreen @Id int
AS
DELETE PermissiveScreens WHERE Id = @Id
DELETE Permissives WHERE ScreenId = @Id
DELETE PermissiveStates WHERE PermissiveId NOT IN (SELECT Id FROM Permissives)
GO

-- StripDollarNTQByServer server id: takes the Logix control codes $N, $T (a blank) and $Q (a
-- double quote) out of the server's tag descriptions and event texts.
CREATE PROCEDURE StripDollarNTQByServer @ServerId int
AS
UPDATE Variables SET Description = REPLACE(REPLACE(REPLACE(Description, '$N', ' '), '$T', ' '), '$Q', '"'),
    EventText = REPLACE(REPLACE(REPLACE(EventText, '$N', ' '), '$T', ' '), '$Q', '"')
WHERE ServerId = @ServerId
GO

INSERT Servers (Type, Parent, LongName, ShortName) VALUES (1, 0, 'UHMI/Prophecy Servers', '')
INSERT DataTypes (Id, Name, RemoteDataType, BitSize, SLCDataType) VALUES (1, 'Int16', 'INT', 16, 1)
INSERT DataTypes (Id, Name, RemoteDataType, BitSize, SLCDataType) VALUES (2, 'int32', 'DINT', 32, 2)
INSERT DataTypes (Id, Name, RemoteDataType, BitSize, SLCDataType) VALUES (3, 'bit', 'BOOL', 1, 3)
INSERT DataTypes (Id, Name, RemoteDataType, BitSize, SLCDataType) VALUES (4, 'byte', 'SINT', 8, 4)
INSERT DataTypes (Id, Name, RemoteDataType, BitSize, SLCDataType) VALUES (5, 'real32', 'REAL', 32, 5)
INSERT DataTypes (Id, Name, RemoteDataType, BitSize, SLCDataType) VALUES (6, 'real64', 'LREAL', 64, 6)
GO
