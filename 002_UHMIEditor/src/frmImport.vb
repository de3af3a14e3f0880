' A modal dialog where the user picks a CSV file and import options; clicking OK copies the file
' name, the write and skip-row checkboxes and the chosen format into public fields that the caller
' reads after the dialog closes.
Imports System.Windows.Forms

Public Class frmImport
    ' These are public variables so they can be gotten from the caller.
    Public bWritable As Boolean = False
    Public sFileName As String = ""
    Public eFileFormat As UHMIEditorGlobal.ImportFileFormat
    Public bSkipRow As Boolean = False
    Private Sub btnOpenFile_Click(sender As Object, e As EventArgs) Handles btnOpenFile.Click

        Dim fileImport As OpenFileDialog

        fileImport = New OpenFileDialog()
        fileImport.Title = "CSV file to open"
        fileImport.Filter = "CSV files (*.CSV)|*.csv|All files (*.*)|*.*"
        fileImport.FilterIndex = 1
        fileImport.RestoreDirectory = True

        If fileImport.ShowDialog() = DialogResult.OK Then
            ' Only the text box is updated here; sFileName is filled from it in btnOk_Click, so a
            ' typed path works too.
            txtFileName.Text = fileImport.FileName
        End If

    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click

        bWritable = chkWrite.Checked
        sFileName = txtFileName.Text
        bSkipRow = chkSkipRow.Checked

        ' If no format button is checked, eFileFormat keeps its earlier value.
        If (rdoCustomStandard.Checked = True) Then
            eFileFormat = UHMIEditorGlobal.ImportFileFormat.iffCustomStandard
        End If

        If (rdoCustomSimple.Checked = True) Then
            eFileFormat = UHMIEditorGlobal.ImportFileFormat.iffCustomSimple
        End If

        If (rdoStandard.Checked = True) Then
            eFileFormat = UHMIEditorGlobal.ImportFileFormat.iffStandard
        End If

        ' Setting DialogResult closes a form shown with ShowDialog, so the fields above must
        ' already be set.
        Me.DialogResult = DialogResult.OK

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

    End Sub
End Class
