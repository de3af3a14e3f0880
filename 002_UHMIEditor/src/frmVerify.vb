Imports System.Data.SqlClient
Imports System.IO

Public Class frmVerify

  Private Sub frmVerify_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ' Refresh progress bar information.
    prbVerify.Value = 0
  End Sub

  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
    Dim VerifyInfo As New Dictionary(Of Integer, clsVerifyInfo)
    Dim DB As DBStatsType
    Dim oImportAutoMax As ImportAutoMax
    Dim RawTrendFileSize As Long
    Dim ReducedTrendFileSize As Long

    ' Refresh progress bar information.
    prbVerify.Value = 0

    ' Delete any variable information
    lstDuplicates.Items.Clear()
    ' The lists must be emptied first because the checks add to them and the all-clear test below
    ' reads their counts.
    lstBadFormat.Items.Clear()
    lstNoGroup.Items.Clear()
    lstInvalidMessage.Items.Clear()
    lstInvalidEvents.Items.Clear()
    lstInvalidDatatype.Items.Clear()
    lstMessageEmpty.Items.Clear()
    lstMessageOverlap.Items.Clear()

    ' Tag holds either a SQL connection string or an ImportAutoMax for a spreadsheet. It must be
    ' set before Start is pressed.
    If Me.Tag.GetType.Name = "String" Then
      ' We have a SQL database.
      oImportAutoMax = New ImportAutoMax
      ' This fills VerifyInfo, which VerifyMessages reads later, so this call has to run before
      ' it.
      DB = oImportAutoMax.VerifyVariables(Me.Tag, ReportFile, prbVerify, lstDuplicates, lstBadFormat,
             lstNoGroup, lstInvalidMessage, lstInvalidEvents, lstInvalidDatatype, _
             lstMessageOverlap, VerifyInfo)
      If DB.VariableCount > 0 Then VerifySupport.TrendFileSizes(Me.Tag, DB.TrendBytes, RawTrendFileSize, ReducedTrendFileSize)
    Else
      ' We have an Excel Spreadsheet
      oImportAutoMax = Me.Tag
      DB = oImportAutoMax.VerifyVariables("", ReportFile, prbVerify, lstDuplicates, lstBadFormat,
             lstNoGroup, lstInvalidMessage, lstInvalidEvents, lstInvalidDatatype, _
             lstMessageOverlap, VerifyInfo)
      If DB.VariableCount > 0 Then VerifySupport.TrendFileSizes("", DB.TrendBytes, RawTrendFileSize, ReducedTrendFileSize)
    End If

    If DB.VariableCount > 0 Then
      With DB

        ' Display information.
        txtCount.Text = .VariableCount
        txtEvents.Text = .EventCount
        txtTrended.Text = .TrendedCount
        txtGroups.Text = .GroupCount
        txtMessageCount.Text = .MessageCount
      End With

      ' Estimate trend file sizes.
      txtRawTrendSize.Text = Format(RawTrendFileSize, "#,##0")
      txtReducedTrendSize.Text = Format(ReducedTrendFileSize, "#,##0")
      ' Rounds the total to the nearest MByte: &H80000 is half of 2^20. For example, 1,572,864
      ' bytes plus 524,288 is 2,097,152, and shifting right by 20 gives 2.
      txtRqrdFree.Text = Format((RawTrendFileSize + ReducedTrendFileSize + &H80000) >> 20, "#,##0") & " MBytes"

      If ReportFile IsNot Nothing Then
        ReportFile.WriteLine()
        ReportFile.WriteLine("Database Summary")
        ReportFile.WriteLine("  Total Variables: " & txtCount.Text)
        ReportFile.WriteLine("  Event Variables: " & txtEvents.Text)
        ReportFile.WriteLine("  Trended Variables: " & txtTrended.Text)
        ReportFile.WriteLine("  Variable Groups: " & txtGroups.Text)
        ReportFile.WriteLine("  Messages: " & txtMessageCount.Text)
        ReportFile.WriteLine()

        ReportFile.WriteLine("Trend files summaries")
        ReportFile.WriteLine("  Raw Trend file: " & txtRawTrendSize.Text)
        ReportFile.WriteLine("  Reduced Trend File: " & txtReducedTrendSize.Text)
        ReportFile.WriteLine("  Total Disk usage: " & txtRqrdFree.Text)
        ReportFile.WriteLine()
        ' The report is closed and released after one run, so each new report needs File > Open
        ' again.
        ReportFile.Close()
        ReportFile.Dispose()
        ReportFile = Nothing
      End If

      ' Green only when all six variable lists are empty. Any problem unticks the box instead.
      If (lstDuplicates.Items.Count = 0) And (lstBadFormat.Items.Count = 0) And (lstNoGroup.Items.Count = 0) _
          And (lstInvalidMessage.Items.Count = 0) And (lstInvalidEvents.Items.Count = 0) And _
            (lstInvalidDatatype.Items.Count = 0) Then
        chkDupVars.BackColor = Color.LightGreen
      Else
        chkDupVars.ResetBackColor()
        chkDupVars.Checked = False
      End If

      ' VerifyMessages is a static routine. So lets retrieve the information from
      ' this sub function instead of stroing all the module level varaibels. :-)
      ' We do like information so we can validate that the variable names used in the
      ' message are contained with the message as an input, output or result variable.
      VerifySupport.VerifyMessages(prbVerify, TabPage2, lstMessageEmpty, VerifyInfo)
    End If
    If ReportFile IsNot Nothing Then
      ReportFile.Close()
      ReportFile.Dispose()
      ReportFile = Nothing
    End If
    ' Reset progress bar information.
    prbVerify.Value = 100
  End Sub

  ''' <summary>
  ''' Opened from the File menu, passed to VerifyVariables and finished by Start.
  ''' </summary>
  Private ReportFile As System.IO.StreamWriter = Nothing

  Private Sub mnuOpenLogfile_Click(sender As Object, e As EventArgs) Handles mnuOpenLogfile.Click
    Dim LogSource As String

    With dlgOpenLogfile
      ' Filter information.
      .CheckFileExists = False
      .ReadOnlyChecked = False

      ' Since we have an Initial Catalog defined, lets try an use it for a file name.
      ' But first lets see what we have for input.
      If Me.Tag.GetType.Name = "String" Then
        Dim SQLConnect As New System.Data.SqlClient.SqlConnectionStringBuilder(Me.Tag)
        ' Use standard directory
        .InitialDirectory = "C:\Program Files\FendaTo\UHMI\Log"

        ' Use SQL server database initial catalog as the name of this file. Don't worry about the extenstion 
        ' because if the user has the extension entered in the dialog box or they enter the extension and 
        ' it is not already entered then they entered it. And if .AddExtension is true then it won't duplicate it's self.
        .FileName = SQLConnect.InitialCatalog
        LogSource = "SQLDatabase " & .FileName

      Else
        ' Now with the file name extension.
        Dim ExcelFileName As New System.IO.FileInfo(ExcelRoutines.GetExcelFileName())

        ' Set up for storing.
        .InitialDirectory = ExcelFileName.DirectoryName
        ' Drops the extension, so "Plant.xlsx" becomes "Plant" and the dialog adds ".Log".
        .FileName = Strings.Left(ExcelFileName.Name, ExcelFileName.Name.Length - ExcelFileName.Extension.Length)
        LogSource = "Excel Spreadsheet " & .FileName
      End If

      ' Add .Log extension if not entered.
      .AddExtension = True
      .DefaultExt = "Log"
      .Filter = "Text logfile (*.LOG)|*.LOG"
      ' Display the dialog.
      If (.ShowDialog() = Windows.Forms.DialogResult.OK) Then
        ' Open file for output
        If ReportFile IsNot Nothing Then ReportFile.Dispose()
        ReportFile = New System.IO.StreamWriter(.FileName)

        ReportFile.WriteLine("Verify Report for: " & LogSource)
        ReportFile.WriteLine("Verify ran on " & Now())
        ReportFile.WriteLine()
      End If
    End With
  End Sub
End Class
