' Shows the rows of the "Variables" table in oDataSet whose Resolve flag is True, and lets the
' user set each one's KeepInDB and WriteToFile flags, either per cell or with the bulk buttons.
' The grid is bound to the DataSet through oBSTags, so every checkbox change goes straight into
' the table rows. Rows flagged NullDataType cannot be marked WriteToFile; both the write-all
' button and the cell edit handler enforce this. Column widths are read from the user registry on
' Load and saved back when the window handle is destroyed.
Imports System.Data.OleDb
Imports FendaToCommon

Public Class frmResolveVariables
    ''' <summary>
    ''' Must be assigned before the form loads, because SetupPLCTagsGrid binds to its "Variables"
    ''' table. That table needs the columns Resolve, KeepInDB, WriteToFile, Name, Description and
    ''' NullDataType.
    ''' </summary>
    Public oDataSet As DataSet

    Private Sub SetupPLCTagsGrid()

        ' With auto-generation off, only the six columns defined below appear, each bound by its
        ' DataPropertyName.
        dgvTags.AutoGenerateColumns = False

        Dim oCol As DataGridViewTextBoxColumn

        Dim oColCheckBox As DataGridViewCheckBoxColumn

        ' Resolve is bound but hidden. A DBNull value in any of these check columns shows as
        ' indeterminate.
        oColCheckBox = New DataGridViewCheckBoxColumn()
        oColCheckBox.FalseValue = False
        oColCheckBox.TrueValue = True
        oColCheckBox.IndeterminateValue = Convert.DBNull
        oColCheckBox.HeaderText = "Resolve"
        oColCheckBox.Name = "Resolve"
        oColCheckBox.DataPropertyName = "Resolve"
        oColCheckBox.Visible = False
        dgvTags.Columns.Add(oColCheckBox)

        oColCheckBox = New DataGridViewCheckBoxColumn()
        oColCheckBox.SortMode = DataGridViewColumnSortMode.Automatic
        oColCheckBox.FalseValue = False
        oColCheckBox.TrueValue = True
        oColCheckBox.IndeterminateValue = Convert.DBNull
        oColCheckBox.HeaderText = "Keep In Database"
        oColCheckBox.Name = "KeepInDB"
        oColCheckBox.DataPropertyName = "KeepInDB"
        dgvTags.Columns.Add(oColCheckBox)

        oColCheckBox = New DataGridViewCheckBoxColumn()
        oColCheckBox.SortMode = DataGridViewColumnSortMode.Automatic
        oColCheckBox.FalseValue = False
        oColCheckBox.TrueValue = True
        oColCheckBox.IndeterminateValue = Convert.DBNull
        oColCheckBox.HeaderText = "Write To File"
        oColCheckBox.Name = "WriteToFile"
        oColCheckBox.DataPropertyName = "WriteToFile"
        dgvTags.Columns.Add(oColCheckBox)

        ' Name and Description are read-only, so only the two flag columns can be edited in the
        ' grid.
        oCol = New DataGridViewTextBoxColumn()
        oCol.ReadOnly = True
        oCol.Name = "Name"
        oCol.HeaderText = "Name"
        oCol.DataPropertyName = "Name"
        dgvTags.Columns.Add(oCol)

        oCol = New DataGridViewTextBoxColumn()
        oCol.ReadOnly = True
        oCol.Name = "Description"
        oCol.HeaderText = "Description"
        oCol.DataPropertyName = "Description"
        dgvTags.Columns.Add(oCol)

        ' Hidden, but the button handlers and CellBeginEdit read it by column name to block
        ' writes.
        oCol = New DataGridViewTextBoxColumn()
        oCol.Visible = False
        oCol.Name = "NullDataType"
        oCol.HeaderText = "Null Data Type"
        oCol.DataPropertyName = "NullDataType"
        dgvTags.Columns.Add(oCol)

        Dim nCol As Integer

        ' Widths are stored by index, under the keys "dgvTags0" to "dgvTags5". Changing the order
        ' of the Columns.Add calls above would hand saved widths to the wrong columns. When no
        ' value is stored, the column keeps its current width.
        For nCol = 0 To dgvTags.Columns.Count - 1
            dgvTags.Columns.Item(nCol).Width = GetUserRegistryValue("UHMI\Editor\Variables", "dgvTags" & nCol, dgvTags.Columns.Item(nCol).Width, False)
        Next

        oBSTags.DataSource = oDataSet
        oBSTags.DataMember = "Variables"
        dgvTags.DataSource = oBSTags
        ' The filter hides rows whose Resolve is not True. The bulk buttons loop over
        ' dgvTags.Rows, so they never touch the hidden rows.
        oBSTags.Filter = "[Resolve]=True"

    End Sub

    Private Sub frmResolveVariables_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        Dim nCol As Integer

        For nCol = 0 To dgvTags.Columns.Count - 1
            ' Uses the same index-based keys that SetupPLCTagsGrid reads on the next load.
            SetUserRegistryValue("UHMI\Editor\Variables", "dgvTags" & nCol, dgvTags.Columns.Item(nCol).Width)
        Next
    End Sub

    Private Sub frmResolveVariables_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetupPLCTagsGrid()
    End Sub

    Private Sub frmResolveVariables_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Gives the grid a right margin equal to its left offset.
        dgvTags.Width = Me.Width - (2 * dgvTags.Left)
    End Sub

    Private Sub btnKeepAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeepAll.Click
        Dim oRow As DataGridViewRow

        For Each oRow In dgvTags.Rows
            oRow.Cells("KeepInDB").Value = True
        Next
    End Sub

    Private Sub btnKeepNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeepNone.Click
        Dim oRow As DataGridViewRow

        For Each oRow In dgvTags.Rows
            oRow.Cells("KeepInDB").Value = False
        Next
    End Sub

    Private Sub btnWriteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWriteAll.Click
        Dim bHasNoWrites As Boolean = False
        Dim sNoWrites As String = ""
        Dim oRow As DataGridViewRow

        ' Rows with a null data type are skipped and their names collected. For example, null tags
        ' A and B give "A,B", shown in one message after the loop, while every other visible row
        ' is set to WriteToFile True.
        For Each oRow In dgvTags.Rows
            If oRow.Cells("NullDataType").Value Then
                If sNoWrites <> "" Then
                    sNoWrites = sNoWrites & ","
                End If
                sNoWrites = sNoWrites & oRow.Cells("Name").Value
                bHasNoWrites = True
            Else
                oRow.Cells("WriteToFile").Value = True
            End If
        Next

        If bHasNoWrites Then
            MsgBox("The following tags have a null datatype and therefore cannot be written to the L5K file." & vbCrLf & sNoWrites)
        End If

    End Sub

    Private Sub btnWriteNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWriteNone.Click
        Dim oRow As DataGridViewRow

        For Each oRow In dgvTags.Rows
            ' Unlike write-all, this clears every visible row, including rows with a null data
            ' type.
            oRow.Cells("WriteToFile").Value = False
        Next
    End Sub


    Private Sub dgvTags_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvTags.CellBeginEdit
        If dgvTags.Columns(e.ColumnIndex).Name = "WriteToFile" Then
            If dgvTags.Rows(e.RowIndex).Cells("NullDataType").Value Then
                ' Only a change from False to True is cancelled. Unchecking a value that is
                ' already True on a null-data-type row is still allowed.
                If Not dgvTags.Rows(e.RowIndex).Cells(e.ColumnIndex).Value Then
                    MsgBox("This tag has a null data type and therefore cannot be written to the L5K file.")
                    e.Cancel = True
                End If
            End If
        End If

    End Sub
End Class
