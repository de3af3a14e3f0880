Imports System.ComponentModel
Imports System.Globalization
Imports System.IO

Namespace FendaToCommon

    ''' <summary>Shared helpers of the UHMI programs.</summary>
    Public Module CommonGlobal

        ''' <summary>
        ''' Kinds of word on a user-defined drive diagnostics screen, as stored in
        ''' UserDefinedDriveDiagnosticsScreenWords.Type: the import accepts exactly 1, 16, 32 and 255
        ''' (frmImportFullGenericCSV.OverviewScreensAndTrends.vb, "Type must be 1, 16, 32, or 255").
        ''' </summary>
        Public Enum UserDefinedWordType
            Bit = 1
            Word16Bit = 16
            Word32Bit = 32
            IntegerCode = 255
        End Enum

        ''' <summary>A combo box entry with a number behind its text; the box shows DisplayValue.</summary>
        Public Class ValueIdComboBoxItem
            Public Property Id As Integer
            Public Property DisplayValue As String

            Public Sub New(ByVal nId As Integer, ByVal sDisplayValue As String)
                Id = nId
                DisplayValue = sDisplayValue
            End Sub

            Public Overrides Function ToString() As String
                Return DisplayValue
            End Function
        End Class

        Public Function SetBit(ByVal nValue As Integer, ByVal nBit As Integer) As Integer
            Return nValue Or (1 << nBit)
        End Function

        Public Function ClearBit(ByVal nValue As Integer, ByVal nBit As Integer) As Integer
            Return nValue And Not (1 << nBit)
        End Function

        Public Function Max(ByVal nValue1 As Integer, ByVal nValue2 As Integer) As Integer
            Return If(nValue1 > nValue2, nValue1, nValue2)
        End Function

        ''' <summary>
        ''' The text a colour is stored as: the name of a named or system colour ("Red", "Control"),
        ''' otherwise its components "R, G, B", or "A, R, G, B" when not opaque. Text is accepted as
        ''' well and comes back in that form; Nothing, "" and Color.Empty give "".
        ''' </summary>
        Public Function SerializeColor(ByVal oColor As Object) As String
            If oColor Is Nothing OrElse IsDBNull(oColor) Then Return ""
            If TypeOf oColor Is String Then oColor = DeSerializeColor(CStr(oColor))
            Dim oValue As Color = CType(oColor, Color)
            If oValue.IsEmpty Then Return ""
            Return TypeDescriptor.GetConverter(GetType(Color)).ConvertToString(Nothing, CultureInfo.InvariantCulture, oValue)
        End Function

        ''' <summary>The colour SerializeColor wrote; "" or text that names no colour gives Color.Empty.</summary>
        Public Function DeSerializeColor(ByVal sColor As String) As Color
            If sColor Is Nothing OrElse Trim(sColor) = "" Then Return Color.Empty
            Try
                Dim oColor As Color = CType(TypeDescriptor.GetConverter(GetType(Color)).ConvertFromString(Nothing, CultureInfo.InvariantCulture, Trim(sColor)), Color)
                ' Color.FromName keeps unknown names as a transparent "named" colour.
                If oColor.IsNamedColor AndAlso Not oColor.IsKnownColor Then Return Color.Empty
                Return oColor
            Catch
                Return Color.Empty
            End Try
        End Function

        ''' <summary>
        ''' Appends a time-stamped line to the UHMI log file: the machine setting UHMI\LogFileName, or
        ''' %LocalAppData%\ProphecyUHMI\ProphecyUHMIErrors.log. Logging never raises an error.
        ''' </summary>
        Public Sub LogToFile(ByVal sText As String)
            Try
                Dim sFile As String = CStr(GetSystemRegistryValue("UHMI", "LogFileName", Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ProphecyUHMI", "ProphecyUHMIErrors.log"), False))
                Directory.CreateDirectory(Path.GetDirectoryName(sFile))
                File.AppendAllText(sFile, Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & sText & vbCrLf)
            Catch
            End Try
        End Sub

    End Module

    ''' <summary>A list entry: Name is shown, ItemData is the number behind it (usually a row Id).</summary>
    Public Class ListItemWithId
        Public Property Name As String
        Public Property ItemData As Integer

        Public Sub New(ByVal sName As String, ByVal nItemData As Integer)
            Name = sName
            ItemData = nItemData
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>Measures elapsed time; Duration is in seconds.</summary>
    Public Class HighPrecisionTimer
        Private ReadOnly oStopwatch As New Stopwatch

        Public Sub New(ByVal bStart As Boolean)
            If bStart Then oStopwatch.Start()
        End Sub

        Public Sub Start()
            oStopwatch.Start()
        End Sub

        Public Sub [Stop]()
            oStopwatch.Stop()
        End Sub

        Public ReadOnly Property Duration As Double
            Get
                Return oStopwatch.Elapsed.TotalSeconds
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Messages.RecordType as the message import (frmImportFullGenericCSV.Messages.vb) writes it. The
    ''' export (frmExportFullGenericCSV.vb) turns MessageTypeEnum back into the same names, so each
    ''' member equals its MessageTypeEnum twin. The numbers follow the export's order, with 2 for
    ''' EthernetIP: frmMessages.vb opens interface 2 as "OUTPUT (2)" and gives it the Logix
    ''' controller and produced/consumed columns. They are the Type attributes of Interfaces.xml.
    ''' </summary>
    Public Enum crRecordType
        Memory = 1
        EthernetIP = 2
        PLC5_Talker = 3
        Generic = 4
        EGD = 5
        ABB_VIP = 6
        RAWUDP = 7
        ABB_UDP = 8
        GE_Reflective_Memory = 9
    End Enum

    ''' <summary>
    ''' Message kinds compared with Messages.RecordType (see crRecordType). Output is the Logix
    ''' EthernetIP message (frmMessages.vb: "Set Message Type to OUTPUT (2)", interface key 2).
    ''' MicroLogixMessageId marks the messages whose tags come from a Logix tag CSV
    ''' (VariableImport.LoadCSVFile matches them by produced/consumed tag name), so it is the same
    ''' EthernetIP record type. SLCMessageId marks messages fed from PC Link networks of SLC rack
    ''' files (VariableImport.LoadSLC); no code writes or names that record type, so it takes the
    ''' next free number.
    ''' </summary>
    Public Enum MessageTypeEnum
        eMEMORY = crRecordType.Memory
        eEthernetIP = crRecordType.EthernetIP
        ePLC5 = crRecordType.PLC5_Talker
        eGeneric = crRecordType.Generic
        eEGD = crRecordType.EGD
        eABBVIP = crRecordType.ABB_VIP
        eRAWUDP = crRecordType.RAWUDP
        eABBUDP = crRecordType.ABB_UDP
        eReflectiveMemory = crRecordType.GE_Reflective_Memory
        Output = crRecordType.EthernetIP
        MicroLogixMessageId = crRecordType.EthernetIP
        SLCMessageId = 10
    End Enum

    ''' <summary>Variables.Type: 1 is a group, shown as a menu folder (0 is a tag).</summary>
    Public Enum VariableUHMITagTypesEnum
        uttMenu = 1
    End Enum

    ''' <summary>Where a restore takes its database from (frmFileToRestore).</summary>
    Public Enum BackupOption
        Current
        FromBackup
        [New]
        Other
    End Enum

    ''' <summary>The drive-info part of a drive diagnostics item.</summary>
    Public Class DriveInfoClass
        Public sUserDefinedScreenName As String = ""
    End Class

    ''' <summary>One drive diagnostics item of an overview section.</summary>
    Public Class DriveDiagnosticsInfoClass
        Public SectionName As String = ""
        Public DriveInfo As New DriveInfoClass
    End Class

End Namespace
