' Edits the EventClasses rows that belong to the current server in a grid bound through a DataSet
' and a SqlDataAdapter. On load it checks whether the table exists. If it does, it builds the grid
' columns, then the adapter's update, delete and insert commands, and then fills the data. If not,
' it hides the grid and shows a button that creates the table and adds EventClassMask columns to
' Variables and CustomEvents. Edits are written back when a row finishes validation or when a row
' is deleted, and column widths persist in per-user registry values keyed by column index.
Imports System.Data.SqlClient
Imports FendaToCommon

Imports UHMIEditor.UHMIEditorGlobal

Public Class frmEventClasses

  Private oSqlDataAdapter As SqlDataAdapter
  Private oDataSet As New DataSet
  ''' <summary>
  ''' Set by the ListChanged handler and cleared after each write-back, so RowValidated calls Update
  ''' only when the DataSet actually held changes.
  ''' </summary>
  Private bUpdatePending As Boolean = False

  Private Sub SetupGrid()

    ' Columns are added by hand so only these five appear, each bound by DataPropertyName to the
    ' table column of the same name.
    oDataGridView.AutoGenerateColumns = False

    Dim oColumn As DataGridViewTextBoxColumn

    '  ***  Id   ***
    oColumn = New DataGridViewTextBoxColumn()
    ' Id comes from the identity column and ServerId is filled in for new rows, so neither is
    ' editable in the grid.
    oColumn.ReadOnly = True
    oColumn.Visible = True
    oColumn.Name = "Id"
    oColumn.HeaderText = "Id"
    oColumn.DataPropertyName = "Id"
    oDataGridView.Columns.Add(oColumn)

    '  ***  ServerId   ***
    oColumn = New DataGridViewTextBoxColumn()
    oColumn.ReadOnly = True
    oColumn.Visible = True
    oColumn.Name = "ServerId"
    oColumn.HeaderText = "ServerId"
    oColumn.DataPropertyName = "ServerId"
    oDataGridView.Columns.Add(oColumn)

    '  ***  Name   ***
    oColumn = New DataGridViewTextBoxColumn()
    oColumn.Name = "Name"
    oColumn.HeaderText = "Name"
    oColumn.DataPropertyName = "Name"
    oDataGridView.Columns.Add(oColumn)

    '  ***  BitNumber   ***
    oColumn = New DataGridViewTextBoxColumn()
    oColumn.ValueType = GetType(Integer)
    oColumn.Name = "BitNumber"
    oColumn.HeaderText = "BitNumber"
    oColumn.DataPropertyName = "BitNumber"
    oDataGridView.Columns.Add(oColumn)

    '  ***  Flags   ***
    oColumn = New DataGridViewTextBoxColumn()
    oColumn.ValueType = GetType(Integer)
    oColumn.Name = "Flags"
    oColumn.HeaderText = "Flags"
    oColumn.DataPropertyName = "Flags"
    oDataGridView.Columns.Add(oColumn)

    Dim n As Integer

    ' Saved widths are keyed by column index, e.g. "dgvEventClasses3" for BitNumber, so reordering
    ' or adding columns pairs stored widths with the wrong columns; the current width is the
    ' default when nothing is stored.
    For n = 0 To oDataGridView.Columns.Count - 1
      oDataGridView.Columns(n).Width = CInt(GetUserRegistryValue("UHMI\Editor\EventClasses", "dgvEventClasses" & CStr(n), oDataGridView.Columns(n).Width, False))
    Next n

  End Sub

  Private Sub LoadData()

    Dim sSQL As String
    Dim oSqlCB As SqlCommandBuilder

    oSqlCB = New SqlCommandBuilder(oSqlDataAdapter)

    '*** Build update command ***
    sSQL = "Update EventClasses " & _
           "Set Name=@Name," & _
           "BitNumber=@BitNumber," & _
           "Flags=@Flags " & _
           "Where Id=@Id"

    ' All three commands share the select command's connection, so the adapter must be created
    ' before this runs.
    oSqlDataAdapter.UpdateCommand = New SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)

    ' Size 0 with a source column name makes the adapter take each value from that column of the
    ' row being written.
    oSqlDataAdapter.UpdateCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
    oSqlDataAdapter.UpdateCommand.Parameters.Add("@BitNumber", SqlDbType.Int, 0, "BitNumber")
    oSqlDataAdapter.UpdateCommand.Parameters.Add("@Flags", SqlDbType.Int, 0, "Flags")
    oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

    '*** Build delete command ***
    sSQL = "Delete EventClasses Where Id=@Id"
    oSqlDataAdapter.DeleteCommand = New SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
    oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

    '*** Build insert command ***
    sSQL = "Insert EventClasses (ServerId,Name,BitNumber,Flags)" & _
           " Values (@ServerId,@Name,@BitNumber,@Flags)" & _
           "; Select @Id=SCOPE_IDENTITY();"

    oSqlDataAdapter.InsertCommand = New SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
    oSqlDataAdapter.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
    oSqlDataAdapter.InsertCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
    oSqlDataAdapter.InsertCommand.Parameters.Add("@BitNumber", SqlDbType.Int, 0, "BitNumber")
    oSqlDataAdapter.InsertCommand.Parameters.Add("@Flags", SqlDbType.Int, 0, "Flags")
    ' SCOPE_IDENTITY sets this output parameter, and because it maps to "Id" the adapter copies
    ' the new key back into the inserted row.
    Dim oParm As SqlParameter = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
    oParm.Direction = ParameterDirection.Output

    ' The select built in _Load limits the filled rows to those whose ServerId equals gnServerId.
    oSqlDataAdapter.Fill(oDataSet, "EventClasses")

    oBindingSource.DataSource = oDataSet
    oBindingSource.DataMember = "EventClasses"
    oDataGridView.DataSource = oBindingSource

  End Sub

  Private Sub _HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
    Dim n As Integer

    For n = 0 To oDataGridView.Columns.Count - 1
      ' Writes widths under the same value names SetupGrid reads them from.
      SetUserRegistryValue("UHMI\Editor\EventClasses", "dgvEventClasses" & CStr(n), oDataGridView.Columns(n).Width)
    Next n
  End Sub

  Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    If EventClassesAvailable() Then
      ' SetupGrid must run before LoadData binds the data, so the hand-made columns exist before
      ' the grid receives its source.
      oSqlDataAdapter = New SqlDataAdapter("Select * From EventClasses Where ServerId=" & CStr(gnServerId), gsConnectionString)
      SetupGrid()
      LoadData()
    Else
      oDataGridView.Visible = False
      btnCreateTable.Visible = True
      lblNoTable.Visible = True
    End If
  End Sub

  Private Sub _DefaultValuesNeeded(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.DefaultValuesNeeded
    ' Without this, new rows would be inserted with no ServerId and would not appear in the
    ' filtered load.
    e.Row.Cells("ServerId").Value = gnServerId ' Enter the ServerId for new rows.
  End Sub

  Private Sub oBS_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBindingSource.ListChanged
    ' ListChanged also fires for changes that do not touch the data, so the flag is raised only
    ' when the DataSet holds real changes.
    If oDataSet.HasChanges Then
      bUpdatePending = True
    End If
  End Sub

  Private Sub _RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles oDataGridView.RowValidated
    If bUpdatePending Then
      ' Update sends an insert, update or delete for each changed row; AcceptChanges then marks
      ' the rows unchanged so they are not sent again.
      oSqlDataAdapter.Update(oDataSet, "EventClasses")
      oDataSet.AcceptChanges()
      bUpdatePending = False
    End If
  End Sub

  Private Sub _Resize(sender As System.Object, e As EventArgs) Handles MyBase.Resize
    ' Keeps equal left and right margins and a 10-pixel gap at the bottom.
    oDataGridView.Width = Me.Width - 2 * oDataGridView.Left
    oDataGridView.Height = Me.Height - oDataGridView.Top - 10
  End Sub

  Private Sub _UserDeletedRow(ByVal sender As Object, ByVal e As DataGridViewRowEventArgs) Handles oDataGridView.UserDeletedRow
    ' Deletions are written at once rather than waiting for RowValidated, and clearing the flag
    ' keeps the next validation from calling Update again.
    oSqlDataAdapter.Update(oDataSet, "EventClasses")
    oDataSet.AcceptChanges()
    bUpdatePending = False
  End Sub

  Private Sub btnCreateTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateTable.Click
    Dim sSQL As String

    ' #####  Tables #####

    sSQL = ""

    ' ### Create the Table ###
    sSQL &= "IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[EventClasses]') AND type in (N'U')) CREATE TABLE [dbo].[EventClasses](" & _
          "[Id] [int] IDENTITY(1,1) NOT NULL," & _
          "[ServerId] [int] NULL," & _
          "[Name] [varchar](50) COLLATE SQL_Latin1_General_CP1_CI_AS NULL," & _
          "[BitNumber] [int] NULL," & _
          "[Flags] [int] NULL," & _
         " CONSTRAINT [PK_EventClasses] PRIMARY KEY CLUSTERED " & _
      "(" & _
        "[Id] ASC" & _
      ") WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]" & _
     ") ON [PRIMARY]; "

    ' Each statement is guarded by an existence check, so pressing the button again leaves the
    ' schema as it is.
    sSQL += "If Not Exists (Select Column_Name From INFORMATION_SCHEMA.columns Where Table_Name = 'Variables' And Column_Name = 'EventClassMask') Alter Table Variables ADD EventClassMask int NULL; "
    sSQL += "If Not Exists (Select Column_Name From INFORMATION_SCHEMA.columns Where Table_Name = 'CustomEvents' And Column_Name = 'EventClassMask') Alter Table CustomEvents ADD EventClassMask int NULL; "

    Try

      ADOSupport.ExecuteSQL(sSQL, gsConnectionString)

      goNonMdiMain.OnEventClasses(Nothing, Nothing) ' Reshow screen.

    Catch ex As Exception
      ' If any statement in the batch fails, the error is shown and the form stays in its no-table
      ' state.
      MsgBox(ex.ToString)
    End Try

  End Sub
End Class
