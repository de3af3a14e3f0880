Imports System.IO

''' <summary>
''' Verification of variables against an AutoMAX export (frmVerify). Not implemented: returns
''' empty statistics and fills none of the lists.
''' </summary>
Public Class ImportAutoMax
    Public Function VerifyVariables(ByVal sConnectionString As String, ByVal oReportFile As StreamWriter, ByVal prbProgress As ProgressBar,
                                    ByVal lstDuplicates As ListBox, ByVal lstBadFormat As ListBox, ByVal lstNoGroup As ListBox,
                                    ByVal lstInvalidMessage As ListBox, ByVal lstInvalidEvents As ListBox, ByVal lstInvalidDatatype As ListBox,
                                    ByVal lstMessageOverlap As ListBox, ByVal oVerifyInfo As Dictionary(Of Integer, clsVerifyInfo)) As DBStatsType
        Return New DBStatsType
    End Function
End Class

''' <summary>
''' The spreadsheet an AutoMAX import reads from. Nothing sets the name, so GetExcelFileName
''' always returns "".
''' </summary>
Public Module ExcelRoutines
    Private sExcelFileName As String = ""

    Public Function GetExcelFileName() As String
        Return sExcelFileName
    End Function
End Module
