Imports FendaToCommon
Imports UHMIEditor.VariableImport

''' <summary>
''' Imports the tags of the checked messages from a CSV file written by frmExportGenericCSV:
''' frmImportOldResults pre-scans and loads it and shows what was added, updated and left
''' unresolved.
''' </summary>
Public Class frmImportGenericCSV

    ''' <summary>
    ''' Picking a file only fills txtFileName; nothing is read until Go is pressed, and a cancelled
    ''' dialog keeps the path already there.
    ''' </summary>
    Private Sub btnOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click
        Dim dlgOpen As New OpenFileDialog()
        dlgOpen.Title = "File to import"
        dlgOpen.Filter = "CSV files (*.CSV)|*.csv|All files (*.*)|*.*"
        dlgOpen.FilterIndex = 1
        dlgOpen.RestoreDirectory = True

        If dlgOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtFileName.Text = dlgOpen.FileName
        End If
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        ' Both checks run before anything is written to txtLog, so a missing file or an empty
        ' selection leaves the log unchanged.
        If txtFileName.Text = "" OrElse Not IO.File.Exists(txtFileName.Text) Then
            MsgBox("Import file '" & txtFileName.Text & "' does not exist.")
            Exit Sub
        End If
        If lvMessages.CheckedItems.Count = 0 Then
            MsgBox("Check the messages whose tags are to be imported.")
            Exit Sub
        End If

        ' frmImportOldResults gets the server, the file and this form's two progress labels, so it
        ' can update lblLine and lblRow on this screen while it reads the file.
        Dim frm As New frmImportOldResults
        frm.bGenericImport = True
        frm.nServerId = gnServerId
        frm.sFileName = txtFileName.Text
        frm.lblLine = lblLine
        frm.lblRow = lblRow
        ' SubItems(2) is the hidden Id column and SubItems(3) the RecordType.
        For Each oItem As ListViewItem In lvMessages.CheckedItems
            Dim oInfo As New ImportMessageInfo
            oInfo.nId = oItem.SubItems(2).Text
            oInfo.sTagName = oItem.Text
            oInfo.nMessageType = oItem.SubItems(3).Text
            frm.oImportMessageList.Add(oInfo)
        Next

        ' PreLoad always runs, but the results dialog opens only when the child sets bShowDialog;
        ' either way the child's log is copied here afterwards, between the start and end times.
        txtLog.AppendText("Import file '" & txtFileName.Text & "' started at " & Format(Now(), "HH:mm:ss") & vbCrLf)
        frm.PreLoad()
        If frm.bShowDialog Then frm.ShowDialog()
        txtLog.AppendText(frm.txtLog.Text)
        txtLog.AppendText("Import complete at " & Format(Now(), "HH:mm:ss") & vbCrLf)
    End Sub

    Private Sub btnNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNone.Click
        For Each oItem As ListViewItem In lvMessages.Items
            oItem.Checked = False
        Next
    End Sub

    Private Sub btnAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAll.Click
        For Each oItem As ListViewItem In lvMessages.Items
            oItem.Checked = True
        Next
    End Sub

    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadImportMessages(lvMessages)
        ' The last path is restored from the per-user registry and written back in
        ' _HandleDestroyed, so a path typed but never imported is still remembered.
        txtFileName.Text = RegistryFunctions.GetUserRegistryValue("UHMI\Editor\GenericImport", "File", "", False)
    End Sub

    Private Sub _HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        ' Saved when the window goes away rather than after an import, so cancelling the form
        ' still stores the current path.
        RegistryFunctions.SetUserRegistryValue("UHMI\Editor\GenericImport", "File", txtFileName.Text)
    End Sub
End Class
