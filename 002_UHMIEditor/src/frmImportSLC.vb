Imports FendaToCommon
Imports UHMIEditor.VariableImport
''' <summary>
''' Imports the tags of SLC racks into the checked SLC messages. The SIGMA system folder gives the
''' SIGMA tables (VariableDB.Sigmas) and the system's description (VariableDB.SigmaSystemInfo); the
''' chosen SIGMA gives its PC-Link cards (VariableDB.ListPcLinks), and the card's network is the
''' network each message takes its rack variables from (VariableImport.FindMatchingPCLinkVariables,
''' which asks for the folder of SLC source files). The SIGMA and SLC files are read through the
''' Visual FoxPro OLE DB provider; its errors reach this screen, which shows them.
''' </summary>
Public Class frmImportSLC

    Private Sub Log(ByVal sLine As String)
        txtLog.AppendText(sLine + vbCrLf)
    End Sub

    Private Sub ShowError(ByVal ex As Exception)
        Log(ex.Message)
        MsgBox(ex.Message)
    End Sub

    Private Sub btnOpenFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFolder.Click
        Dim oFolderBrowserDialog As New FolderBrowserDialog
        oFolderBrowserDialog.SelectedPath = txtFolder.Text
        If oFolderBrowserDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

        txtFolder.Text = oFolderBrowserDialog.SelectedPath
        lblDescription.Text = ""
        lblVerify.Text = ""
        cboPcLink.Items.Clear()
        VariableDB.Sigmas(txtFolder.Text, cboSigma)
        Log(cboSigma.Items.Count & " SIGMA(s) in " & txtFolder.Text)
        Try
            VariableDB.SigmaSystemInfo(txtFolder.Text, lblDescription, lblVerify)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub cboSigma_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSigma.SelectedIndexChanged
        cboPcLink.Items.Clear()
        If cboSigma.SelectedIndex < 0 Then Exit Sub
        Try
            VariableDB.ListPcLinks(txtFolder.Text, cboSigma.Text, cboPcLink)
            If cboPcLink.Items.Count > 0 Then cboPcLink.SelectedIndex = 0
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        ' With no card chosen ("<None>" or an empty list) the messages take no network, and no
        ' rack variable matches them.
        Dim oPcLink As PcLinkCard = TryCast(cboPcLink.SelectedItem, PcLinkCard)
        Dim sNetwork As String = If(oPcLink Is Nothing OrElse oPcLink.Slot < 0, "", oPcLink.Network)

        Dim oImportMessageInfoList As New List(Of ImportMessageInfo)
        For Each oItem As ListViewItem In lvMessages.CheckedItems
            Dim oImportMessageInfo As New ImportMessageInfo
            ' SubItems(2) is the hidden Id column filled by LoadImportMessages.
            oImportMessageInfo.nId = oItem.SubItems(2).Text
            oImportMessageInfo.nMessageType = MessageTypeEnum.SLCMessageId
            oImportMessageInfo.sTagName = oItem.Text
            oImportMessageInfo.sNetwork = sNetwork
            oImportMessageInfoList.Add(oImportMessageInfo)
        Next

        Log("Import from " & cboSigma.Text & " " & cboPcLink.Text & " started at " + Format(Now(), "HH:mm:ss"))
        VariableImport.oVariables.Clear()
        VariableImport.oVariablesByLowerCaseTagName.Clear()
        Try
            VariableImport.FindMatchingPCLinkVariables(oImportMessageInfoList)
        Catch ex As Exception
            ShowError(ex)
            Exit Sub
        End Try
        Log(VariableImport.oVariables.Count & " variable(s) found.")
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
        LoadImportMessages(lvMessages, MessageTypeEnum.SLCMessageId)
    End Sub
End Class
