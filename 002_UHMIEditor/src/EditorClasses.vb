''' <summary>
''' OverviewDriveInfo.FaultType codes, as the full CSV import and export name them.
''' </summary>
Public Class DriveType
    Public Enum DriveTypeEnum
        DTE_None = 0
        DTE_Events = 1
        DTE_ACS800_Standard = 2
        DTE_DCS800 = 3
        DTE_ACS800_Systems = 4
        DTE_DotNet_Custom = 5
        DTE_Gpp4card = 6
        DTE_GV3000 = 7
        DTE_SD3000Nonregen = 8
        DTE_SD3000Regen = 9
        DTE_Custom = 10
        DTE_CustomVScript = 11
        DTE_ACS800_SystemsNoCurrentFeedback = 12
        DTE_SA3000 = 13
        DTE_SA3000_Parallel2 = 14
        DTE_PowerFlex700S = 15
        DTE_PowerFlex700SII = 16
        DTE_PowerFlex700VC = 17
        DTE_PowerFlex755 = 18
        DTE_SA3000_Parallel1 = 19
        DTE_SA3000_Parallel3 = 20
        DTE_SB3000_Parallel1 = 21
        DTE_SB3000_Parallel2 = 22
        DTE_SB3000_Parallel3 = 23
        DTE_SD3000_PlusNonregen = 24
        DTE_SD3000_PlusRegen = 25
        DTE_FP3000 = 26
        DTE_SigmaCustom = 27
        DTE_ACS800_Supply = 28
        DTE_GE_Vacon_LV7000_Drive = 29
        DTE_GE_Vacon_LV7000_Source = 30
        DTE_PowerFlex700ADC = 31
        DTE_UserDefined = 32
    End Enum
End Class

''' <summary>
''' A user defined drive diagnostics screen offered as a status type (frmOverviewTags).
''' </summary>
Public Class UserDefinedDriveInfo
    Public Name As String = ""
    Public Id As Integer
    Public WordCount As Integer
End Class

''' <summary>
''' One status row of an overview cell; the values are kept as read from the row.
''' </summary>
Public Class StateClass
    Public Caption As Object
    Public Expression As Object
    Public ForegroundColor As Object
    Public BackgroundColor As Object
    Public OtherId As Object
    Public [Else] As Object
End Class

''' <summary>
''' The copy/paste buffer of one overview cell (frmOverviewTags Copy and Paste).
''' </summary>
Public Class CopyClass
    Public sColumnType As String = ""
    Public sStatusType As String = ""
    Public sExpression As String = ""
    Public bBargraphEnabled As Boolean
    Public fdBargraphMin As Double
    Public fdBargraphMax As Double
    Public sSetpointExpression As String = ""
    Public sUnitsOverride As String = ""
    Public sFormatStringOverride As String = ""
    Public sRegister1 As String = ""
    Public sRegister2 As String = ""
    Public sRegister3 As String = ""
    Public sRegister4 As String = ""
    Public sRegister5 As String = ""
    Public sRegister6 As String = ""
    Public sRegister7 As String = ""
    Public sRegister8 As String = ""
    Public sRegister9 As String = ""
    Public sRegister10 As String = ""
    Public sRegister11 As String = ""
    Public sRegister12 As String = ""
    Public sRegister13 As String = ""
    Public sRegister14 As String = ""
    Public sRegister15 As String = ""
    Public sRegister16 As String = ""
    Public sRegister17 As String = ""
    Public sRegister18 As String = ""
    Public sRegister19 As String = ""
    Public sRegister20 As String = ""
    Public sRegister21 As String = ""
    Public sRegister22 As String = ""
    Public sRegister23 As String = ""
    Public sRegister24 As String = ""
    Public sRegister25 As String = ""
    Public sRegister26 As String = ""
    Public sRegister27 As String = ""
    Public sRegister28 As String = ""
    Public sRegister29 As String = ""
    Public sRegister30 As String = ""
    ''' <summary>States keyed by their position in the copied cell.</summary>
    Public oStates As New Dictionary(Of Integer, StateClass)
End Class

''' <summary>
''' The caption feedback states of a permissive.
''' </summary>
Public Class CaptionFeedbackStateItemCollection
    Inherits List(Of StateClass)
End Class
