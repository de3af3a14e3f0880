Imports System.Data.SqlClient
Imports FendaToCommon

''' <summary>
''' Labels of the status register boxes for each status type, and dropping variables from the tag
''' tree onto the boxes and the statuses grid.
''' </summary>
Partial Public Class frmOverviewTags
    Inherits System.Windows.Forms.Form

#Region "Status registers"
    ''' <summary>Shows one register box per label, in order, and hides the rest; a Nothing label hides its box.</summary>
    Private Sub ShowStatusRegisters(ByVal sLabels As List(Of String))
        For nIndex As Integer = 1 To 30
            Dim bVisible As Boolean = nIndex <= sLabels.Count AndAlso sLabels(nIndex - 1) IsNot Nothing
            gbStatusRegisters.Controls("lblRegister" & nIndex).Visible = bVisible
            gbStatusRegisters.Controls("txtRegister" & nIndex).Visible = bVisible
            If bVisible Then gbStatusRegisters.Controls("lblRegister" & nIndex).Text = sLabels(nIndex - 1)
        Next
    End Sub

    ''' <summary>
    ''' Shows the numbered register boxes that a status type's save code (UpdateColumnVSection)
    ''' stores, each under a plain "Register n" label, and hides the others.
    ''' </summary>
    Private Sub ShowNumberedRegisters(ByVal ParamArray nRegisters() As Integer)
        Dim sLabels As New List(Of String)
        For nIndex As Integer = 1 To 30
            sLabels.Add(If(Array.IndexOf(nRegisters, nIndex) >= 0, "Register " & nIndex, Nothing))
        Next
        ShowStatusRegisters(sLabels)
    End Sub

    ''' <summary>Register1..nCount, as most types store them.</summary>
    Private Sub ShowFirstRegisters(ByVal nCount As Integer)
        ShowNumberedRegisters(Enumerable.Range(1, nCount).ToArray())
    End Sub

    ''' <summary>A type that matches no save branch stores no registers (FaultType 1).</summary>
    Private Sub SetStatusRegistersUnknown()
        ShowNumberedRegisters()
    End Sub

    ''' <summary>The one register holding the bit the pushbutton sets.</summary>
    Private Sub SetStatusRegistersSetBitPB()
        ShowFirstRegisters(1)
    End Sub

    Private Sub SetStatusRegistersACS800Standard()
        ShowFirstRegisters(8)
    End Sub
    Private Sub SetStatusRegistersACS800Supply()
        ShowFirstRegisters(3)
    End Sub
    Private Sub SetStatusRegistersACS800Systems()
        ShowFirstRegisters(6)
    End Sub
    Private Sub SetStatusRegistersACS800SystemsWithControlAndStatusWords()
        ShowFirstRegisters(10)
    End Sub
    Private Sub SetStatusRegistersDCS800()
        ShowFirstRegisters(7)
    End Sub
    Private Sub SetStatusRegistersFP3000()
        ShowFirstRegisters(8)
    End Sub
    Private Sub SetStatusRegistersGEVaconLV7000Drive()
        ShowFirstRegisters(3)
    End Sub
    Private Sub SetStatusRegistersGEVaconLV7000Source()
        ShowFirstRegisters(7)
    End Sub
    Private Sub SetStatusRegistersGPP4CardSet()
        ShowFirstRegisters(19)
    End Sub
    Private Sub SetStatusRegistersGV3000()
        ' Register8 is not stored for this type.
        ShowNumberedRegisters(1, 2, 3, 4, 5, 6, 7, 9, 10)
    End Sub
    Private Sub SetStatusRegistersPowerFlex700DC()
        ShowFirstRegisters(6)
    End Sub
    Private Sub SetStatusRegistersPowerFlex700S()
        ShowFirstRegisters(6)
    End Sub
    Private Sub SetStatusRegistersPowerFlex700SII()
        ShowFirstRegisters(6)
    End Sub
    Private Sub SetStatusRegistersPowerFlex700VC()
        ShowFirstRegisters(6)
    End Sub
    Private Sub SetStatusRegistersPowerFlex755()
        ShowFirstRegisters(5)
    End Sub
    Private Sub SetStatusRegistersPowerFlexDigitalDC()
        ShowFirstRegisters(13)
    End Sub
    Private Sub SetStatusRegistersSA3000()
        ShowFirstRegisters(7)
    End Sub
    Private Sub SetStatusRegistersSA3000Parallel1()
        ShowFirstRegisters(6)
    End Sub
    Private Sub SetStatusRegistersSA3000Parallel2()
        ShowFirstRegisters(7)
    End Sub
    Private Sub SetStatusRegistersSA3000Parallel3()
        ShowFirstRegisters(8)
    End Sub
    Private Sub SetStatusRegistersSB3000Parallel1()
        ShowFirstRegisters(6)
    End Sub
    Private Sub SetStatusRegistersSB3000Parallel2()
        ShowFirstRegisters(7)
    End Sub
    Private Sub SetStatusRegistersSB3000Parallel3()
        ShowFirstRegisters(8)
    End Sub
    Private Sub SetStatusRegistersSD3000()
        ShowFirstRegisters(6)
    End Sub
    Private Sub SetStatusRegistersSD3000Plus()
        ShowFirstRegisters(6)
    End Sub
    Private Sub SetStatusRegistersSD3000R()
        ShowFirstRegisters(6)
    End Sub
    Private Sub SetStatusRegistersSD3000RPlus()
        ShowFirstRegisters(6)
    End Sub
    Private Sub SetStatusRegistersSIGMACustom()
        ShowFirstRegisters(8)
    End Sub
    Private Sub SetStatusRegistersdotNetCustom()
        ShowFirstRegisters(3)
    End Sub

    ''' <summary>
    ''' One register per word of a user defined drive diagnostics screen, labelled with the word's
    ''' name; sets the screen's WordCount. False when no such screen is loaded.
    ''' </summary>
    Private Function SetStatusRegistersUserDefined(ByVal nId As Integer) As Boolean
        For Each oInfo As UserDefinedDriveInfo In oUserDefinedDriveInfo.Values
            If oInfo.Id = nId Then
                Dim sLabels As New List(Of String)
                Try
                    Using oConnection As New SqlConnection(gsConnectionString)
                        Dim oCommand As New SqlCommand("Select Name From UserDefinedDriveDiagnosticsScreenWords Where UserDefinedDriveDiagnosticsScreenID = @Id Order By SortOrder", oConnection)
                        oCommand.Parameters.AddWithValue("@Id", nId)
                        oConnection.Open()
                        Using oReader As SqlDataReader = oCommand.ExecuteReader()
                            Do While oReader.Read And sLabels.Count < 30
                                sLabels.Add(ADOSupport.GetCleanValue(oReader("Name")))
                            Loop
                        End Using
                    End Using
                Catch ex As Exception
                    MsgBox(ex.ToString)
                    Return False
                End Try
                oInfo.WordCount = sLabels.Count
                ShowStatusRegisters(sLabels)
                Return True
            End If
        Next
        Return False
    End Function
#End Region

#Region "Dropping tags"
    Private Sub txt_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
        If e.Data.GetDataPresent(GetType(TreeNode)) Then e.Effect = DragDropEffects.Copy Else e.Effect = DragDropEffects.None
    End Sub

    ''' <summary>The dropped variable's name (not the description shown after " - ") replaces the box's selection.</summary>
    Private Sub txt_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        Dim oNode As TreeNode = e.Data.GetData(GetType(TreeNode))
        Dim oTextBox As TextBox = sender
        If oNode Is Nothing Then Exit Sub
        oTextBox.SelectedText = Split(oNode.Text, " - ")(0)
        oTextBox.Focus()
    End Sub

    Private Sub oDGV_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
        txt_DragOver(sender, e)
    End Sub

    ''' <summary>The dropped variable's name, without its description, goes into the editable cell under the pointer.</summary>
    Private Sub oDGV_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        Dim oNode As TreeNode = e.Data.GetData(GetType(TreeNode))
        Dim oDGV As DataGridView = sender
        If oNode Is Nothing Then Exit Sub
        Dim oPoint As Point = oDGV.PointToClient(New Point(e.X, e.Y))
        Dim oHit As DataGridView.HitTestInfo = oDGV.HitTest(oPoint.X, oPoint.Y)
        If oHit.RowIndex < 0 OrElse oHit.ColumnIndex < 0 Then Exit Sub
        If oDGV.Columns(oHit.ColumnIndex).ReadOnly Then Exit Sub
        oDGV.CurrentCell = oDGV(oHit.ColumnIndex, oHit.RowIndex)
        oDGV.BeginEdit(True)
        oDGV.CurrentCell.Value = Split(oNode.Text, " - ")(0)
        oDGV.EndEdit()
    End Sub
#End Region

End Class
