Imports FendaToCommon
Imports UHMIEditor.VariableImport

''' <summary>
''' Imports the tags of the checked EthernetIP messages from an RSLogix tag export: frmImport
''' asks for the file and its format, then frmImportOldResults pre-scans and loads it and shows
''' what was added, updated and left unresolved.
''' </summary>
Public Class frmImportEthernetIP

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        If lvMessages.CheckedItems.Count = 0 Then
            MsgBox("Check the messages whose tags are to be imported.")
            Exit Sub
        End If

        Dim frmFile As New frmImport
        If frmFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        If frmFile.sFileName = "" OrElse Not IO.File.Exists(frmFile.sFileName) Then
            MsgBox("Import file '" & frmFile.sFileName & "' does not exist.")
            Exit Sub
        End If

        Dim frm As New frmImportOldResults
        frm.nServerId = gnServerId
        frm.sFileName = frmFile.sFileName
        frm.lblLine = lblLine
        frm.lblRow = lblRow
        ' Writable tags are written by the UHMI, so they get the output flag.
        For Each oItem As ListViewItem In lvMessages.CheckedItems
            Dim oInfo As New ImportMessageInfo
            oInfo.nId = oItem.SubItems(2).Text
            oInfo.sTagName = oItem.Text
            oInfo.nMessageType = MessageTypeEnum.MicroLogixMessageId
            oInfo.bRead = Not frmFile.bWritable
            frm.oImportMessageList.Add(oInfo)
        Next

        txtLog.AppendText("Import file '" & frmFile.sFileName & "' started at " & Format(Now(), "HH:mm:ss") & vbCrLf)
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
        LoadImportMessages(lvMessages, MessageTypeEnum.eEthernetIP)
    End Sub
End Class
