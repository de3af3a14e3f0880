Imports System.IO

''' <summary>
''' Verification of variables against an AutoMAX export (frmVerify). Nothing in the files describes
''' the AutoMAX files it would read, and no menu opens frmVerify: it stays the plainest form that
''' compiles, and finds nothing to count.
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
''' The spreadsheet an AutoMAX import read from. Nothing in the files describes that spreadsheet or
''' reads it, so no name is ever set: the plainest form that compiles.
''' </summary>
Public Module ExcelRoutines
    Private sExcelFileName As String = ""

    Public Function GetExcelFileName() As String
        Return sExcelFileName
    End Function
End Module
