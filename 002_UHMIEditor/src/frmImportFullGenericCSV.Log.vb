Imports System.Data.SqlClient
Imports FendaToCommon

''' <summary>
''' The log of the full import and the database calls that write to it.
''' </summary>
Partial Public Class frmImportFullGenericCSV
    Inherits System.Windows.Forms.Form

    Private Sub btnOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click
        Dim dlgOpen As New OpenFileDialog
        dlgOpen.Title = "File to import"
        dlgOpen.Filter = "CSV files (*.CSV)|*.csv|All files (*.*)|*.*"
        dlgOpen.RestoreDirectory = True
        If dlgOpen.ShowDialog() = DialogResult.OK Then
            txtFileName.Text = dlgOpen.FileName
        End If
    End Sub

    ''' <summary>
    ''' Appends a line to txtLog. An error line is counted and its start kept for the Next/Previous
    ''' Error buttons.
    ''' </summary>
    Private Sub Log(ByVal sText As String, ByVal bError As Boolean)
        If bError Then
            oErrorOffsets.Add(oErrorOffsets.Count, txtLog.TextLength)
            txtErrorCount.Text = CStr(oErrorOffsets.Count)
        End If
        txtLog.AppendText(sText & vbCrLf)
    End Sub

    Private Sub ExecuteSQLLog(ByVal sSQL As String, ByVal sConnectionString As String)
        Try
            ADOSupport.ExecuteSQL(sSQL, sConnectionString)
        Catch ex As Exception
            Log("Error: " & ex.Message & vbCrLf & "  " & sSQL, True)
        End Try
    End Sub

    ''' <summary>Logs a failure and passes it on to the caller.</summary>
    Private Function ExecuteSQLWithReturnLog(ByVal sSQL As String, ByVal sConnectionString As String, ByVal nTimeout As Integer) As SqlDataReader
        Try
            Return ADOSupport.ExecuteSQLWithReturn(sSQL, sConnectionString, nTimeout)
        Catch ex As Exception
            Log("Error: " & ex.Message & vbCrLf & "  " & sSQL, True)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Id of the group at the end of a "A\B\C" path below the root, each missing level inserted
    ''' with the next sort order. "" is the root, 0; a failure is logged and gives 0.
    ''' </summary>
    Private Function InsertFullGroup(ByVal sGroup As String) As Integer
        Dim nParent As Integer = 0
        If sGroup = "" Then Return 0
        Try
            Using oConnection As New SqlConnection(gsConnectionString)
                oConnection.Open()
                For Each sName As String In Split(sGroup, "\")
                    Dim oCommand As New SqlCommand("Select Id From Variables Where Type = 1 And Name = @Name And Parent = @Parent And ServerId = @ServerId", oConnection)
                    oCommand.Parameters.AddWithValue("@Name", sName)
                    oCommand.Parameters.AddWithValue("@Parent", nParent)
                    oCommand.Parameters.AddWithValue("@ServerId", gnServerId)
                    Dim oId As Object = oCommand.ExecuteScalar()
                    If oId Is Nothing Then
                        Log("Inserting Group '" & sName & "'", False)
                        oCommand.CommandText = "Select IsNull(Max(SortOrder), 0) + 1 From Variables Where ServerId = @ServerId"
                        oCommand.Parameters.AddWithValue("@SortOrder", oCommand.ExecuteScalar())
                        oCommand.CommandText = "Insert Variables (ServerId, Type, Parent, DataTypeId, Name, Unresolved, SortOrder) Values (@ServerId, 1, @Parent, 1, @Name, 0, @SortOrder); Select SCOPE_IDENTITY()"
                        oId = oCommand.ExecuteScalar()
                    End If
                    nParent = CInt(oId)
                Next
            End Using
        Catch ex As Exception
            Log("Error: group '" & sGroup & "': " & ex.Message, True)
            Return 0
        End Try
        Return nParent
    End Function

    ''' <summary>True for a color name or serialized color that DeSerializeColor understands.</summary>
    Private Function IsColor(ByVal sColor As String) As Boolean
        Try
            Return Not CommonGlobal.DeSerializeColor(sColor).IsEmpty
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
