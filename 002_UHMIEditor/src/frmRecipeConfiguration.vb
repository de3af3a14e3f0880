' Edits one server's recipe setup: a grid of SimpleRecipeElement rows and a single
' SimpleRecipeGeneral settings record, both tied to gnServerId. On load the form makes sure
' SimpleRecipeGeneral has a SIGMAFormatString column, reads the general record into the text
' boxes, builds the grid columns by hand, and then sets up the adapter commands and fills the
' dataset. Grid edits set bUpdatePending through the binding source, and the adapter writes them
' back when a row is validated or deleted. General settings are written only by the save button.
' Column widths are restored from the user registry and saved back to it by column index.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports FendaToCommon

Public Class frmRecipeConfiguration
    ''' <summary>
    ''' The select text is built when the form object is created, so it uses the value gnServerId
    ''' has at that moment. Its connection is reused by the update, delete and insert commands that
    ''' LoadData attaches.
    ''' </summary>
    Dim oSqlDataAdapter As New SqlClient.SqlDataAdapter("Select * From SimpleRecipeElement Where ServerId=" & gnServerId & " Order By SortOrder", gsConnectionString)
    Dim oDataSet As New DataSet
    ''' <summary>
    ''' Holds a single table, FieldNames, which feeds the DatabaseFieldName combo column; rows are
    ''' added in SetupGrid and by the add-column button.
    ''' </summary>
    Dim oDSFieldNames As New DataSet
    ''' <summary>
    ''' Highest N among the DN columns found in SimpleRecipeData, or 0 if none were found; the add
    ''' button creates column N+1.
    ''' </summary>
    Dim nMaxDataColumns As Integer = 0
    ''' <summary>
    ''' -1 means no SimpleRecipeGeneral row has been read or inserted for this server, which makes
    ''' the save button insert instead of update.
    ''' </summary>
    Dim nGeneralId As Integer = -1

    ''' <summary>
    ''' Set when the bound list reports a change while the dataset holds changes; cleared after each
    ''' write-back.
    ''' </summary>
    Dim bUpdatePending As Boolean = False


    ''' <summary>
    ''' Returns True when the name, ignoring case, is "d" followed by a whole number from 1 to 150,
    ''' and sets nIndex to that number. "D12" gives 12, while "D0", "D151", "D012" and "Data" return
    ''' False and leave nIndex unchanged, because the test compares against the exact text "d" &amp;
    ''' i.
    ''' </summary>
    Private Function ValidFieldName(ByVal sIn As String, ByRef nIndex As Integer) As Boolean
        sIn = LCase(sIn)
        If Strings.Left(sIn, 1) = "d" Then
            For i As Integer = 1 To 150 'Arbitrary MAX
                If sIn = "d" & i Then
                    nIndex = i
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Builds every grid column by hand, with auto-generation off, in a fixed order. Each
    ''' DataPropertyName binds a column to the SimpleRecipeElement field of the same name once
    ''' LoadData sets the data source, so this must run before LoadData. Saved widths are keyed by
    ''' column index, so changing the column order moves saved widths onto other columns.
    ''' </summary>
    Private Sub SetupGrid()
        oDataGridView.AutoGenerateColumns = False
        Dim oDataGridViewColumn As DataGridViewTextBoxColumn

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.ReadOnly = True 'Access is Autoincrement
        oDataGridViewColumn.Visible = True
        oDataGridViewColumn.Name = "Id"
        oDataGridViewColumn.HeaderText = "Id"
        oDataGridViewColumn.DataPropertyName = "Id" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.ReadOnly = True 'Set Calculated in DefaultValueNeeded Event
        oDataGridViewColumn.Visible = True
        oDataGridViewColumn.Name = "ServerId"
        oDataGridViewColumn.HeaderText = "ServerId"
        oDataGridViewColumn.DataPropertyName = "ServerId" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.Name = "Label" 'User Friendly Label for Browse Portion
        oDataGridViewColumn.HeaderText = "Label"
        oDataGridViewColumn.DataPropertyName = "Label" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.Name = "Rvar_Name"
        oDataGridViewColumn.HeaderText = "Rvar_Name (Recipe Download Value)"
        oDataGridViewColumn.DataPropertyName = "Rvar_Name" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.Name = "Svar_Name"
        oDataGridViewColumn.HeaderText = "Svar_Name (Setpoint Download Value)"
        oDataGridViewColumn.DataPropertyName = "Svar_Name" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.Name = "Fvar_Name"
        oDataGridViewColumn.HeaderText = "Fvar_Name (Feedback Value)"
        oDataGridViewColumn.DataPropertyName = "Fvar_Name" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.Name = "Tvar_Name"
        oDataGridViewColumn.HeaderText = "Tvar_Name (Setpoint Download Bit)"
        oDataGridViewColumn.DataPropertyName = "Tvar_Name" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.ValueType = GetType(Double) 'Only Numbers
        oDataGridViewColumn.Name = "HighLimit"
        oDataGridViewColumn.HeaderText = "High Limit"
        oDataGridViewColumn.DataPropertyName = "HighLimit" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.ValueType = GetType(Double) 'Only Numbers
        oDataGridViewColumn.Name = "LowLimit"
        oDataGridViewColumn.HeaderText = "Low Limit"
        oDataGridViewColumn.DataPropertyName = "LowLimit" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.Name = "DefaultValue"
        oDataGridViewColumn.HeaderText = "Default Value"
        oDataGridViewColumn.DataPropertyName = "DefaultValue" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.Name = "FormatString"
        oDataGridViewColumn.HeaderText = "Format String"
        oDataGridViewColumn.DataPropertyName = "FormatString" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.Name = "Units"
        oDataGridViewColumn.HeaderText = "Units"
        oDataGridViewColumn.DataPropertyName = "Units" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)


        'Field Names

        Dim oDataReader As SqlDataReader = Nothing
        Dim oDataTable As DataTable
        Dim oComboBoxColumn As DataGridViewComboBoxColumn


        'Get FieldNames

        Dim oFNDT As New DataTable("FieldNames")
        ' One-column table of allowed field names; adding it to oDSFieldNames lets the combo
        ' column bind to it by table name.
        oFNDT.Columns.Add("Name", GetType(System.String))
        oDSFieldNames.Tables.Add(oFNDT)

        Try
            ' Only the column layout is needed, so one row is enough. GetSchemaTable returns one
            ' row per column of SimpleRecipeData, with the column name in item 0.
            oDataReader = FendaToCommon.ADOSupport.ExecuteSQLWithReturn("Select Top 1 * From SimpleRecipeData", gsConnectionString, 30)
            oDataTable = oDataReader.GetSchemaTable

            For Each oDataRow As DataRow In oDataTable.Rows
                Dim sName As String = CType(oDataRow.Item(0), String)
                Dim nIndex As Integer = 0
                ' Only names that pass ValidFieldName become combo choices. For example, columns
                ' Id, D1, D2 and D7 give the choices D1, D2 and D7 and set nMaxDataColumns to 7,
                ' gaps included.
                If ValidFieldName(sName, nIndex) Then
                    Dim oRow As DataRow
                    oRow = oDSFieldNames.Tables("FieldNames").NewRow
                    oRow.Item("Name") = sName
                    oDSFieldNames.Tables("FieldNames").Rows.Add(oRow)
                    If nMaxDataColumns < nIndex Then
                        nMaxDataColumns = nIndex
                    End If
                End If
            Next
        Catch ex As Exception
            ' If the field names cannot be read, the add button is turned off, because
            ' nMaxDataColumns was not taken from the real table and the next D number cannot be
            ' worked out.
            btnAddDataColumn.Enabled = False
            MsgBox("Error trying to read field names from Table SimpleRecipeData:" & ex.ToString)
        Finally
            ' Runs whether or not reading succeeded, so the reader is closed on both paths.
            If Not oDataReader Is Nothing AndAlso oDataReader.IsClosed = False Then oDataReader.Close()
        End Try

        lblMaxDataColumns.Text = nMaxDataColumns



        ' Both DisplayMember and ValueMember are Name, so the value stored in DatabaseFieldName is
        ' the column name itself, such as "D3".
        oComboBoxColumn = New DataGridViewComboBoxColumn
        oComboBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
        oComboBoxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        oComboBoxColumn.DataSource = oDSFieldNames.Tables("FieldNames")
        oComboBoxColumn.DisplayMember = "Name"
        oComboBoxColumn.ValueMember = "Name"

        oComboBoxColumn.Name = "DatabaseFieldName"
        oComboBoxColumn.HeaderText = "Database Field Name"
        oComboBoxColumn.DataPropertyName = "DatabaseFieldName"
        oDataGridView.Columns.Add(oComboBoxColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.ValueType = GetType(Double) 'Only Numbers
        oDataGridViewColumn.Name = "SortOrder"
        oDataGridViewColumn.HeaderText = "Sort Order"
        oDataGridViewColumn.DataPropertyName = "SortOrder" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.ValueType = GetType(Integer) 'Only Numbers
        oDataGridViewColumn.Name = "DataType"
        oDataGridViewColumn.HeaderText = "Data Type (N/A)"
        oDataGridViewColumn.DataPropertyName = "DataType" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)

        oDataGridViewColumn = New DataGridViewTextBoxColumn
        oDataGridViewColumn.ValueType = GetType(Integer) 'Only Numbers
        oDataGridViewColumn.Name = "DisplayType"
        oDataGridViewColumn.HeaderText = "Display Type (3=Read Only Text)"
        oDataGridViewColumn.DataPropertyName = "DisplayType" 'Needed to associate with database column
        oDataGridView.Columns.Add(oDataGridViewColumn)


        ' Reads the keys dgvRecipeConfiguration0, 1 and so on, passing the current width as the
        ' default, so a column with no saved key keeps its designed width; _HandleDestroyed writes
        ' the same keys.
        For i As Integer = 0 To oDataGridView.Columns.Count - 1
            oDataGridView.Columns(i).Width = CInt(GetUserRegistryValue("UHMI\Editor\RecipeConfiguration", "dgvRecipeConfiguration" & i, oDataGridView.Columns(i).Width, False))
        Next

    End Sub

    ''' <summary>
    ''' Gives the adapter explicit update, delete and insert commands, fills the SimpleRecipeElement
    ''' table and binds the grid to it through oBindingSource. Each parameter's source column maps
    ''' it to the DataTable column of the same name, and Update reads row values from there.
    ''' </summary>
    Private Sub LoadData()

        ' The three commands are assigned below, and a command builder only generates commands the
        ' adapter does not already have, so the assigned ones are what Update runs.
        Dim oSqlCommandBuilder As New System.Data.SqlClient.SqlCommandBuilder(oSqlDataAdapter)
        Dim sCommandText As String

        'UpdateCommand
        sCommandText = "Update SimpleRecipeElement Set Label=@Label,Rvar_Name=@Rvar_Name,Svar_Name=@Svar_Name,Fvar_Name=@Fvar_Name,Tvar_Name=@Tvar_Name,DataType=@DataType,HighLimit=@HighLimit,LowLimit=@LowLimit,"
        sCommandText = sCommandText & "DefaultValue=@DefaultValue,DisplayType=@DisplayType,FormatString=@FormatString,Units=@Units,DatabaseFieldName=@DatabaseFieldName,SortOrder=@SortOrder Where Id=@Id"
        ' Writes every editable column by Id. ServerId is not in the Set list, so an existing row
        ' cannot be moved to another server from the grid.
        oSqlDataAdapter.UpdateCommand = New System.Data.SqlClient.SqlCommand(sCommandText, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Label", SqlDbType.VarChar, 0, "Label")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Rvar_Name", SqlDbType.VarChar, 0, "Rvar_Name")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Svar_Name", SqlDbType.VarChar, 0, "Svar_Name")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Fvar_Name", SqlDbType.VarChar, 0, "Fvar_Name")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Tvar_Name", SqlDbType.VarChar, 0, "Tvar_Name")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@DataType", SqlDbType.Int, 0, "DataType")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@HighLimit", SqlDbType.Float, 0, "HighLimit")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@LowLimit", SqlDbType.Float, 0, "LowLimit")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@DefaultValue", SqlDbType.VarChar, 0, "DefaultValue")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@DisplayType", SqlDbType.Int, 0, "DisplayType")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@FormatString", SqlDbType.VarChar, 0, "FormatString")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Units", SqlDbType.VarChar, 0, "Units")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@DatabaseFieldName", SqlDbType.VarChar, 0, "DatabaseFieldName")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@SortOrder", SqlDbType.Float, 0, "SortOrder")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        'DeleteCommand 
        sCommandText = "Delete SimpleRecipeElement Where Id=@Id"
        ' Deletes by Id alone; the row's other values are not checked.
        oSqlDataAdapter.DeleteCommand = New System.Data.SqlClient.SqlCommand(sCommandText, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        'InsertCommand
        sCommandText = "Insert SimpleRecipeElement (ServerId,Label,Rvar_Name,Svar_Name,Fvar_Name,Tvar_Name,DataType,HighLimit,LowLimit,DefaultValue,DisplayType,FormatString,Units,DatabaseFieldName,SortOrder)"
        sCommandText = sCommandText & " Values (@ServerId,@Label,@Rvar_Name,@Svar_Name,@Fvar_Name,@Tvar_Name,@DataType,@HighLimit,@LowLimit,@DefaultValue,@DisplayType,@FormatString,@Units,@DatabaseFieldName,@SortOrder)"
        ' SCOPE_IDENTITY returns the identity made by this insert. Putting it into the output
        ' parameter @Id, which maps to the Id column, lets Update copy the new key into the
        ' DataTable row. The read-only Id cell then shows it, and later updates or deletes of that
        ' row find it.
        sCommandText = sCommandText & "; Select @Id=SCOPE_IDENTITY();"
        oSqlDataAdapter.InsertCommand = New System.Data.SqlClient.SqlCommand(sCommandText, oSqlDataAdapter.SelectCommand.Connection)
        ' New rows get ServerId from _DefaultValuesNeeded, so inserted rows belong to gnServerId.
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Label", SqlDbType.VarChar, 0, "Label")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Rvar_Name", SqlDbType.VarChar, 0, "Rvar_Name")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Svar_Name", SqlDbType.VarChar, 0, "Svar_Name")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Fvar_Name", SqlDbType.VarChar, 0, "Fvar_Name")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Tvar_Name", SqlDbType.VarChar, 0, "Tvar_Name")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@DataType", SqlDbType.Int, 0, "DataType")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@HighLimit", SqlDbType.Float, 0, "HighLimit")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@LowLimit", SqlDbType.Float, 0, "LowLimit")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@DefaultValue", SqlDbType.VarChar, 0, "DefaultValue")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@DisplayType", SqlDbType.Int, 0, "DisplayType")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@FormatString", SqlDbType.VarChar, 0, "FormatString")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Units", SqlDbType.VarChar, 0, "Units")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@DatabaseFieldName", SqlDbType.VarChar, 0, "DatabaseFieldName")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@SortOrder", SqlDbType.Float, 0, "SortOrder")
        ' Set the Size and SourceColumn properties for the output parameter Id.
        Dim oParameter As SqlParameter = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        ' Specify that this is an output parameter.
        oParameter.Direction = ParameterDirection.Output

        'Fill DataSet
        oSqlDataAdapter.Fill(oDataSet, "SimpleRecipeElement")

        'Load Grid
        oBindingSource.DataSource = oDataSet
        oBindingSource.DataMember = "SimpleRecipeElement"

        ' The grid is bound last, so the columns built in SetupGrid are filled by their
        ' DataPropertyName.
        oDataGridView.DataSource = oBindingSource

    End Sub

    ''' <summary>
    ''' Stores each column's width under the same index keys SetupGrid reads, when the window handle
    ''' goes away, so the next opening restores them.
    ''' </summary>
    Private Sub _HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        For i As Integer = 0 To oDataGridView.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\RecipeConfiguration", "dgvRecipeConfiguration" & i, oDataGridView.Columns(i).Width)
        Next
    End Sub

    ''' <summary>
    ''' Loads this server's general record into the text boxes and the checkbox and keeps its Id in
    ''' nGeneralId. If there is no row, the loop body never runs: the controls keep their designer
    ''' values and nGeneralId stays -1. Errors are only logged, which also leaves nGeneralId at -1.
    ''' </summary>
    Private Sub LoadGeneralInfo()

        Dim oDataReader As SqlDataReader = Nothing

        Try
            oDataReader = FendaToCommon.ADOSupport.ExecuteSQLWithReturn("Select Top 1 * From SimpleRecipeGeneral Where ServerId = " & gnServerId, gsConnectionString, 30)

            While oDataReader.Read
                nGeneralId = FendaToCommon.ADOSupport.GetCleanIDValue(oDataReader("Id"))
                txtAutoMAXDownloadBit.Text = FendaToCommon.ADOSupport.GetCleanValue(oDataReader("AMXDownload"))
                txtCaptureButtonLabel.Text = FendaToCommon.ADOSupport.GetCleanValue(oDataReader("CaptureButton"))
                txtDownloadButtonLabel.Text = FendaToCommon.ADOSupport.GetCleanValue(oDataReader("DownloadButton"))
                txtLoadNextButtonLabel.Text = FendaToCommon.ADOSupport.GetCleanValue(oDataReader("NextButton"))
                ' The FeedbackLabel column is shown in txtSetpointColumnLabel; the save button
                ' writes that box back to the same column.
                txtSetpointColumnLabel.Text = FendaToCommon.ADOSupport.GetCleanValue(oDataReader("FeedbackLabel"))
                txtReferenceColumnLabel.Text = FendaToCommon.ADOSupport.GetCleanValue(oDataReader("ReferenceLabel"))
                txtNextColumnLabel.Text = FendaToCommon.ADOSupport.GetCleanValue(oDataReader("NextLabel"))
                txtRecipeManagerTitle.Text = FendaToCommon.ADOSupport.GetCleanValue(oDataReader("MgrTitle"))
                txtRecipeEditorTitle.Text = FendaToCommon.ADOSupport.GetCleanValue(oDataReader("DisplayTitle"))
                txtAutoMAXHandshakeBit.Text = FendaToCommon.ADOSupport.GetCleanValue(oDataReader("AMXHand"))
                ' This column exists only because FixGeneralTable runs first in _Load; reading a
                ' column name the reader lacks would throw and land in the log.
                chkSigmaFormatString.Checked = FendaToCommon.ADOSupport.GetCleanBitValue(oDataReader("SIGMAFormatString"))
            End While

        Catch ex As Exception
            LogToFile(ex.ToString)
        Finally
            If Not oDataReader Is Nothing AndAlso oDataReader.IsClosed = False Then oDataReader.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Adds SIGMAFormatString as a nullable bit column if it is missing, then sets every null value
    ''' to 1, so rows that existed before the column appear checked. It runs on every load; once the
    ''' column exists and has no nulls, both statements change nothing. The null update runs only if
    ''' the first statement did not throw.
    ''' </summary>
    Private Sub FixGeneralTable()
        Dim sSQL As String = "If Not Exists (Select Column_Name From INFORMATION_SCHEMA.columns Where Table_Name = 'SimpleRecipeGeneral' And Column_Name = 'SIGMAFormatString') Alter Table SimpleRecipeGeneral ADD SIGMAFormatString bit NULL; "
        Try
            FendaToCommon.ADOSupport.ExecuteSQL(sSQL, gsConnectionString)
            Try
                sSQL = "Update SimpleRecipeGeneral Set SIGMAFormatString = 1 Where SIGMAFormatString Is Null"
                FendaToCommon.ADOSupport.ExecuteSQL(sSQL, gsConnectionString)
            Catch ex As Exception
                MsgBox("Error trying to update SIGMAFormatString in Table SimpleRecipeGeneral:" & ex.ToString)
            End Try
        Catch ex As Exception
            MsgBox("Error trying to add column SIGMAFormatString to Table SimpleRecipeGeneral:" & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters: the column must exist before LoadGeneralInfo reads it, and the grid columns
    ''' must exist before LoadData binds the data.
    ''' </summary>
    Private Sub _Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FixGeneralTable()
        LoadGeneralInfo()
        SetupGrid()
        LoadData()

    End Sub

    ''' <summary>
    ''' Fills the cells of a row the user starts adding. ServerId ties the row to this server, and
    ''' the other values give a usable starting point: DisplayType 2, format "0", limits -1000 to
    ''' 1000, default value 0.
    ''' </summary>
    Private Sub _DefaultValuesNeeded(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.DefaultValuesNeeded
        e.Row.Cells("ServerId").Value = gnServerId
        e.Row.Cells("FormatString").Value = "0" 'Display 0 Decimal
        e.Row.Cells("DisplayType").Value = 2 'Text Input
        e.Row.Cells("DataType").Value = 32 'Current
        e.Row.Cells("HighLimit").Value = 1000
        e.Row.Cells("LowLimit").Value = -1000
        e.Row.Cells("DefaultValue").Value = 0
    End Sub

    ''' <summary>
    ''' ListChanged fires for edits, additions and deletions in the bound list. The flag is set only
    ''' when the dataset really has pending changes, so a plain list reset does not trigger a write.
    ''' </summary>
    Private Sub oBS_ListChanged(sender As Object, e As ListChangedEventArgs) Handles oBindingSource.ListChanged
        If oDataSet.HasChanges() Then
            bUpdatePending = True
        End If
    End Sub

    ''' <summary>
    ''' Writes pending changes when the user leaves a row, so changes are saved per row with no save
    ''' button. The first visible row is recorded first and put back if the write changed it, so the
    ''' view does not jump.
    ''' </summary>
    Private Sub _RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles oDataGridView.RowValidated
        If bUpdatePending Then
            Dim nScrollRow As Integer = oDataGridView.FirstDisplayedScrollingRowIndex

            oSqlDataAdapter.Update(oDataSet, "SimpleRecipeElement")
            ' Marks every row unchanged so the next Update sends nothing already written.
            oDataSet.AcceptChanges()
            bUpdatePending = False

            If oDataGridView.FirstDisplayedScrollingRowIndex <> nScrollRow Then
                oDataGridView.FirstDisplayedScrollingRowIndex = nScrollRow
            End If
        End If
    End Sub

    Private Sub _Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' Stretches the grid to the form width with equal margins on both sides, and to 10 pixels
        ' above the bottom edge. For example, a form 800 wide with the grid's Left at 12 gives a
        ' width of 776.
        oDataGridView.Width = Me.Width - 2 * oDataGridView.Left
        oDataGridView.Height = Me.Height - oDataGridView.Top - 10
    End Sub

    ''' <summary>
    ''' A deleted row is written at once instead of waiting for RowValidated, and the flag is
    ''' cleared because the dataset then holds no pending changes.
    ''' </summary>
    Private Sub _UserDeletedRow(sender As Object, e As DataGridViewRowEventArgs) Handles oDataGridView.UserDeletedRow
        oSqlDataAdapter.Update(oDataSet, "SimpleRecipeElement")
        oDataSet.AcceptChanges()
        bUpdatePending = False
    End Sub

    ''' <summary>
    ''' Raises nMaxDataColumns by one and adds "D" plus that number to the combo choices, then adds
    ''' the same name to SimpleRecipeData as a nullable varchar(50) column if it does not exist.
    ''' With D1 to D7 found, a click adds D8. The counter and the combo choice change before the SQL
    ''' runs, so they remain even if the SQL fails.
    ''' </summary>
    Private Sub btnAddDataColumn_Click(sender As Object, e As EventArgs) Handles btnAddDataColumn.Click
        nMaxDataColumns += 1
        lblMaxDataColumns.Text = nMaxDataColumns

        Dim oRow As DataRow
        oRow = oDSFieldNames.Tables("FieldNames").NewRow
        oRow.Item("Name") = "D" & nMaxDataColumns
        oDSFieldNames.Tables("FieldNames").Rows.Add(oRow)

        Dim sSQL As String = "If Not Exists (Select Column_Name From INFORMATION_SCHEMA.columns Where Table_Name = 'SimpleRecipeData' And Column_Name = '" & oRow.Item("Name") & "') Alter Table SimpleRecipeData ADD " & oRow.Item("Name") & " varchar(50) NULL; "
        Try
            FendaToCommon.ADOSupport.ExecuteSQL(sSQL, gsConnectionString)
        Catch ex As Exception
            MsgBox("Error trying to add column " & oRow.Item("Name") & " to Table SimpleRecipeData:" & ex.ToString)
        End Try
    End Sub

    'Doubles single quotes so the text can be placed inside a SQL string literal
    Private Function SqlText(ByVal sIn As String) As String
        ' For example, it's becomes it''s, which SQL Server reads back as it's inside quotes.
        Return Replace(sIn, "'", "''")
    End Function

    ''' <summary>
    ''' Writes the text boxes and the checkbox to SimpleRecipeGeneral. It inserts a row for
    ''' gnServerId when nGeneralId is -1 and otherwise updates the row with that Id.
    ''' </summary>
    Private Sub btnSaveGeneral_Click(sender As Object, e As EventArgs) Handles btnSaveGeneral.Click
        Dim sSQL As String = ""

        Try
            If nGeneralId = -1 Then
                'Insert
                Dim oDataReader As SqlDataReader = Nothing

                Try
                    sSQL = "Insert SimpleRecipeGeneral (ServerId,AMXDownload,CaptureButton,DownloadButton,NextButton,FeedbackLabel,ReferenceLabel,NextLabel,MgrTitle,DisplayTitle,AMXHand,SIGMAFormatString) Values ( "
                    sSQL = sSQL & gnServerId & ","
                    sSQL = sSQL & "'" & SqlText(txtAutoMAXDownloadBit.Text) & "',"
                    sSQL = sSQL & "'" & SqlText(txtCaptureButtonLabel.Text) & "',"
                    sSQL = sSQL & "'" & SqlText(txtDownloadButtonLabel.Text) & "',"
                    sSQL = sSQL & "'" & SqlText(txtLoadNextButtonLabel.Text) & "',"
                    sSQL = sSQL & "'" & SqlText(txtSetpointColumnLabel.Text) & "',"
                    sSQL = sSQL & "'" & SqlText(txtReferenceColumnLabel.Text) & "',"
                    sSQL = sSQL & "'" & SqlText(txtNextColumnLabel.Text) & "',"
                    sSQL = sSQL & "'" & SqlText(txtRecipeManagerTitle.Text) & "',"
                    sSQL = sSQL & "'" & SqlText(txtRecipeEditorTitle.Text) & "',"
                    sSQL = sSQL & "'" & SqlText(txtAutoMAXHandshakeBit.Text) & "',"
                    ' The checkbox is written as the bit value 1 or 0.
                    sSQL = sSQL & IIf(chkSigmaFormatString.Checked, "1", "0")
                    ' The follow-up select returns the new identity as a column named Id, read
                    ' below so that later clicks update this row instead of inserting another.
                    sSQL = sSQL & "); Select Id=SCOPE_IDENTITY()"

                    oDataReader = FendaToCommon.ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)
                    If oDataReader.Read Then
                        ' If no row comes back, nGeneralId stays -1 and the next save inserts
                        ' again.
                        nGeneralId = CInt(oDataReader("Id"))
                    End If
                    MsgBox("General Information Insert Successful.")
                Catch ex As Exception
                    ' Insert errors are shown here and the reader is still closed; the outer
                    ' handler only catches errors from the update branch or from outside this
                    ' block.
                    MsgBox(ex.ToString)
                Finally
                    If Not oDataReader Is Nothing AndAlso oDataReader.IsClosed = False Then oDataReader.Close()
                End Try

            Else
                'Update
                sSQL = "Update SimpleRecipeGeneral Set "
                sSQL = sSQL & "AMXDownload='" & SqlText(txtAutoMAXDownloadBit.Text) & "',"
                sSQL = sSQL & "CaptureButton='" & SqlText(txtCaptureButtonLabel.Text) & "',"
                sSQL = sSQL & "DownloadButton='" & SqlText(txtDownloadButtonLabel.Text) & "',"
                sSQL = sSQL & "NextButton='" & SqlText(txtLoadNextButtonLabel.Text) & "',"
                sSQL = sSQL & "FeedbackLabel='" & SqlText(txtSetpointColumnLabel.Text) & "',"
                sSQL = sSQL & "ReferenceLabel='" & SqlText(txtReferenceColumnLabel.Text) & "',"
                sSQL = sSQL & "NextLabel='" & SqlText(txtNextColumnLabel.Text) & "',"
                sSQL = sSQL & "MgrTitle='" & SqlText(txtRecipeManagerTitle.Text) & "',"
                sSQL = sSQL & "DisplayTitle='" & SqlText(txtRecipeEditorTitle.Text) & "',"
                sSQL = sSQL & "AMXHand='" & SqlText(txtAutoMAXHandshakeBit.Text) & "',"
                sSQL = sSQL & "SIGMAFormatString=" & IIf(chkSigmaFormatString.Checked, "1", "0")
                ' nGeneralId comes from LoadGeneralInfo or from an earlier insert in this session.
                sSQL = sSQL & " Where Id = " & nGeneralId

                FendaToCommon.ADOSupport.ExecuteSQL(sSQL, gsConnectionString)
                MsgBox("General Information Update Successful.")
            End If
        Catch ex As Exception
            MsgBox("Error trying to save General Information:" & ex.ToString)
        End Try


    End Sub
End Class
