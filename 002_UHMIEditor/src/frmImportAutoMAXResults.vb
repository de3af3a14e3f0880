' Lists the variables and messages still flagged UnResolved for the message ids the caller
' supplies, and lets the user delete them or mark them resolved. The caller fills sMessageIds
' before the form is shown, and the Shown handler then fills both list boxes from the Messages and
' Variables tables. The "all" buttons act on unresolved rows tied to those ids, or to the current
' server for messages. The "selected" buttons build a quoted name list from the list box selection
' and match rows by gnServerId and name. A successful statement sets DialogResult to OK, while a
' failure shows the exception and leaves the form open.
Imports FendaToCommon.ADOSupport
Imports System.Data.SqlClient

Public Class frmImportAutoMAXResults
    '**** Unresolved messages that need to be shown. *****************
    Public sMessageIds As String = ""

    ''' <summary>
    ''' Adds the Name column of each unresolved message whose Id is in sMessageIds to
    ''' lstUnresolvedMessages, in reader order, and closes the reader after the last row.
    ''' </summary>
    Private Sub DisplayUnresolvedMessages()
        Dim sSQL As String
        Dim drData As SqlDataReader

        If sMessageIds = "" Then Return

        sSQL = "Select * From Messages Where UnResolved = 1 And Id In (" & sMessageIds & ")"
        drData = ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)
        Do While drData.Read()
            lstUnresolvedMessages.Items().Add(GetCleanValue(drData("Name")))
        Loop
        drData.Close()

    End Sub '**** End of DisplayUnresolvedMessages *********************************

    ''' <summary>
    ''' Fills lstUnresolvedVariables with the names of unresolved variables whose MessageId is in
    ''' sMessageIds; these names are what the "selected" variable buttons later match on.
    ''' </summary>
    Private Sub DisplayUnresolved()
        Dim sSQL As String
        Dim drData As SqlDataReader

        If sMessageIds = "" Then Return

        sSQL = "Select * From Variables Where UnResolved=1 And MessageId In (" & sMessageIds & ")"
        drData = ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)
        Do While drData.Read()
            lstUnresolvedVariables.Items().Add(GetCleanValue(drData("Name")))
        Loop
        drData.Close()

    End Sub '**** End of DisplayUnresolved() *****************************

    Private Sub frmImportAutoMAXResults_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Removes every unresolved variable belonging to the listed messages, whatever is selected in
    ''' the list.
    ''' </summary>
    Private Sub btnDeleteAllUnresolved_Click(sender As Object, e As EventArgs) Handles btnDeleteAllUnresolved.Click
        Dim sSQL As String

        If sMessageIds = "" Then Return

        sSQL = "Delete Variables Where Unresolved=1 And MessageId In (" & sMessageIds & ")"
        Try
            ExecuteSQL(sSQL, gsConnectionString)
        Catch ex As Exception
            MsgBox(ex.ToString())
            Return
        End Try

        ' OK is set only after the statement succeeds, because the catch path returns first, so a
        ' failed statement never reports OK.
        DialogResult = DialogResult.OK

    End Sub '**** End of btnDeleteAllUnresolved_Click() ***********************************************************

    Private Sub btnDeleteSelectedUnresolved_Click(sender As Object, e As EventArgs) Handles btnDeleteSelectedUnresolved.Click
        Dim sSQL As String
        Dim sItem As String
        Dim sNames As String = ""

        ' With no selection there is nothing to build an In list from, so the handler returns and
        ' the form stays open.
        If lstUnresolvedVariables.SelectedItems Is Nothing OrElse lstUnresolvedVariables.SelectedItems.Count = 0 Then Return

        ' Builds a quoted, comma-separated list and doubles embedded apostrophes, so selecting A
        ' and B'x gives 'A','B''x'.
        For Each sItem In lstUnresolvedVariables.SelectedItems
            If sNames <> "" Then sNames = sNames & ","
            sNames = sNames & "'" & sItem.Replace("'", "''") & "'"
        Next

        ' The scope here is server and name rather than sMessageIds, so a same-named unresolved
        ' variable on this server under another message is deleted too.
        sSQL = "Delete Variables Where ServerId=" & gnServerId & " And UnResolved=1 And Name In ("
        sSQL = sSQL & sNames
        sSQL = sSQL & ")"

        Try
            ExecuteSQL(sSQL, gsConnectionString)
        Catch ex As Exception
            MsgBox(ex.ToString())
            Return
        End Try

        DialogResult = DialogResult.OK

    End Sub '**** End of btnDeleteSelectedUnresolved_Click() **************************************************************************

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click

    End Sub '**** End of btnOk_Click() **********************************************************

    ''' <summary>
    ''' Clears the UnResolved flag for all variables of the listed messages instead of deleting
    ''' them; rows that are already resolved are left as they are.
    ''' </summary>
    Private Sub btnMarkAllResolved_Click(sender As Object, e As EventArgs) Handles btnMarkAllResolved.Click
        Dim sSQL As String

        If sMessageIds = "" Then Return

        sSQL = "Update Variables Set Unresolved=0 Where Unresolved=1 And MessageId In (" & sMessageIds & ")"
        Try
            ExecuteSQL(sSQL, gsConnectionString)
        Catch ex As Exception
            MsgBox(ex.ToString())
            Return
        End Try

        DialogResult = DialogResult.OK

    End Sub '**** End of btnMarkAllResolved_Click() *************************************************************

    Private Sub btnMarkSelectedResolved_Click(sender As Object, e As EventArgs) Handles btnMarkSelectedResolved.Click
        Dim sSQL As String
        Dim sItem As String
        Dim sNames As String = ""

        If lstUnresolvedVariables.SelectedItems Is Nothing OrElse lstUnresolvedVariables.SelectedItems.Count = 0 Then Return

        ' Uses the same quoting as the delete-selected handler, and the resulting list limits the
        ' update to the chosen names on this server.
        For Each sItem In lstUnresolvedVariables.SelectedItems
            If sNames <> "" Then sNames = sNames & ","
            sNames = sNames & "'" & sItem.Replace("'", "''") & "'"
        Next

        sSQL = "Update Variables Set Unresolved=0 Where ServerId=" & gnServerId & " And Unresolved=1 And Name In ("
        sSQL = sSQL & sNames
        sSQL = sSQL & ")"

        Try
            ExecuteSQL(sSQL, gsConnectionString)
        Catch ex As Exception
            MsgBox(ex.ToString())
            Return
        End Try

        DialogResult = DialogResult.OK

    End Sub '**** End of btnMarkSelectedResolved_Click() **************************************************************************

    Private Sub frmImportAutoMAXResults_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' Fills both lists when the form is first displayed, with variables listed before
        ' messages.
        DisplayUnresolved()
        DisplayUnresolvedMessages()

    End Sub '**** End of frmImportAutoMAXResults_Shown ********************************************

    Private Sub btnDeleteSelectedUnresolvedMessages_Click(sender As Object, e As EventArgs) Handles btnDeleteSelectedUnresolvedMessages.Click
        Dim sSQL As String
        Dim sItem As String
        Dim sNames As String = ""

        If lstUnresolvedMessages.SelectedItems Is Nothing OrElse lstUnresolvedMessages.SelectedItems.Count = 0 Then Return

        For Each sItem In lstUnresolvedMessages.SelectedItems
            If sNames <> "" Then sNames = sNames & ","
            sNames = sNames & "'" & sItem.Replace("'", "''") & "'"
        Next

        ' This matches by name and server, with the same UnResolved filter the variable actions
        ' use.
        sSQL = "Delete Messages Where ServerId=" & gnServerId & " And UnResolved = 1 And Name In ("
        sSQL = sSQL & sNames
        sSQL = sSQL & ")"

        Try
            ExecuteSQL(sSQL, gsConnectionString)
        Catch ex As Exception
            MsgBox(ex.ToString())
            Return
        End Try

        DialogResult = DialogResult.OK

    End Sub '**** End of btnDeleteSelectedUnresolvedMessages_Click *****************************************************************

    ''' <summary>
    ''' Unlike the variable "all" actions, this one ignores sMessageIds and has no empty check, so
    ''' it deletes every unresolved message for gnServerId.
    ''' </summary>
    Private Sub btnDeleteAllUnresolvedMessages_Click(sender As Object, e As EventArgs) Handles btnDeleteAllUnresolvedMessages.Click
        Dim sSQL As String

        sSQL = "Delete Messages Where UnResolved = 1 And ServerId = " & gnServerId
        Try
            ExecuteSQL(sSQL, gsConnectionString)
        Catch ex As Exception
            MsgBox(ex.ToString())
            Return
        End Try

        DialogResult = DialogResult.OK

    End Sub ''**** End of btnDeleteAllUnresolvedMessages_Click ************************************************
End Class
