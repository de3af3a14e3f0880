''' <summary>
''' Edits the three linked tables behind user-defined drive diagnostic screens: screens, the words
''' on each screen, and the layout entries of each word. Each table has its own adapter, dataset,
''' binding source and grid. Entering a screen row filters the words grid to that screen and clears
''' the layout grid; entering a word row filters the layout grid to that word. New rows take their
''' parent id from the current selection. List changes raise a pending flag, and the next
''' RowValidated of that grid writes the table back to the database, so edits are saved row by row
''' rather than on close. Grid column widths and splitter positions are kept per user in the
''' registry.
''' </summary>
Public Class frmUserDefinedDriveDiagnostics
 ''' <summary>
 ''' Each adapter reads the whole table once on load. The words and layout queries are ordered so
 ''' new rows appended by the grid follow the stored sort or index order.
 ''' </summary>
 Private oSqlDataAdapterScreens As New SqlClient.SqlDataAdapter("Select * From UserDefinedDriveDiagnosticsScreens", UHMIEditorGlobal.gsConnectionString)
 Private dsScreens As New DataSet
 Private oSqlDataAdapterWords As New SqlClient.SqlDataAdapter("Select * From UserDefinedDriveDiagnosticsScreenWords Order By SortOrder", UHMIEditorGlobal.gsConnectionString)
 Private dsWords As New DataSet
 Private oSqlDataAdapterWordLayout As New SqlClient.SqlDataAdapter("Select * From UserDefinedDriveDiagnosticsWordLayout Order By [Index]", UHMIEditorGlobal.gsConnectionString)
 Private dsWordLayout As New DataSet

 ''' <summary>
 ''' Ids of the selected screen and word, and the selected word's type; -1 means nothing is
 ''' selected. These feed both the child grid filters and the defaults given to new child rows.
 ''' </summary>
 Private nCurrentScreen As Integer = -1
 Private nCurrentWord As Integer = -1
 Private nCurrentWordType As Integer = -1
 ''' <summary>
 ''' Controls whether the id and foreign-key columns are shown in all three grids; those columns
 ''' stay read-only either way.
 ''' </summary>
 Private bDebug As Boolean = True
 ''' <summary>
 ''' Holds "NULL" when the entered screen row has no name; btnPreview_Click rejects that value.
 ''' </summary>
 Private sScreenName As String

 ''' <summary>
 ''' Set by the ListChanged handlers whenever a dataset holds unsaved changes, and cleared once the
 ''' matching RowValidated handler or a cascade delete has pushed them to the database.
 ''' </summary>
 Private bScreensUpdatePending As Boolean = False
 Private bWordsUpdatePending As Boolean = False
 Private bWordLayoutUpdatePending As Boolean = False
 Private nCounter As Integer = 0
 ''' <summary>
 ''' Make each splitter restore from the registry only on its first paint, so later paints do not
 ''' undo the user's dragging.
 ''' </summary>
 Private bInit1 As Boolean = False
 Private bInit2 As Boolean = False

  Private Sub SetupScreens()
    ' Columns are built by hand and bound through DataPropertyName, so this must run before
    ' LoadScreens sets the DataSource.
    dgvScreens.AutoGenerateColumns = False
    Dim oColumn As DataGridViewTextBoxColumn
    oColumn = New DataGridViewTextBoxColumn
    oColumn.ReadOnly = True
    oColumn.Visible = bDebug
    oColumn.Name = "Id"
    oColumn.HeaderText = "Id"
    oColumn.DataPropertyName = "Id"
    dgvScreens.Columns.Add(oColumn)
    oColumn = New DataGridViewTextBoxColumn
    oColumn.Name = "Name"
    oColumn.HeaderText = "Name"
    oColumn.DataPropertyName = "Name"
    dgvScreens.Columns.Add(oColumn)
    For nIndex As Integer = 0 To dgvScreens.Columns.Count - 1
      ' Each width is stored under the grid name plus its column position, e.g. "dgvScreens1" for
      ' Name. The width just set is passed as the default, so a missing key leaves it unchanged.
      ' Reordering columns would apply old widths to the wrong columns.
      dgvScreens.Columns(nIndex).Width = CInt(FendaToCommon.RegistryFunctions.GetUserRegistryValue("UHMI\Editor\UserDefinedDriveDiagnostics", "dgvScreens" & CStr(nIndex), dgvScreens.Columns(nIndex).Width, False))
    Next
  End Sub

  Private Sub LoadScreens()
    Dim oSqlCommandBuilder As New SqlClient.SqlCommandBuilder(oSqlDataAdapterScreens)
    Dim oSqlParameter As SqlClient.SqlParameter
    ' The update and delete commands are taken from the builder before the insert command is
    ' replaced. The custom insert appends SCOPE_IDENTITY into the output @Id mapped to the Id
    ' column, so a row saved through Update gets its database id back in the DataTable.
    oSqlDataAdapterScreens.UpdateCommand = oSqlCommandBuilder.GetUpdateCommand()
    oSqlDataAdapterScreens.DeleteCommand = oSqlCommandBuilder.GetDeleteCommand()
    oSqlDataAdapterScreens.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [UserDefinedDriveDiagnosticsScreens] ([Name]) VALUES (@p1); Select @Id=SCOPE_IDENTITY();", oSqlDataAdapterScreens.SelectCommand.Connection)
    oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p1", SqlDbType.VarChar, 0, "Name")
    oSqlParameter = oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
    oSqlParameter.Direction = ParameterDirection.Output
    ' The table name "Screens" must match the DataMember below and the name passed to Update in
    ' the RowValidated and delete handlers.
    oSqlDataAdapterScreens.Fill(dsScreens, "Screens")
    oBSScreens.DataSource = dsScreens
    oBSScreens.DataMember = "Screens"
    dgvScreens.DataSource = oBSScreens
  End Sub

  Private Sub SetupWords()
    dgvWords.AutoGenerateColumns = False
    Dim oColumn As DataGridViewTextBoxColumn
    oColumn = New DataGridViewTextBoxColumn
    oColumn.ReadOnly = True
    oColumn.Visible = bDebug
    oColumn.Name = "Id"
    oColumn.HeaderText = "Id"
    oColumn.DataPropertyName = "Id"
    dgvWords.Columns.Add(oColumn)
    oColumn = New DataGridViewTextBoxColumn
    oColumn.ReadOnly = True
    oColumn.Visible = bDebug
    oColumn.Name = "UserDefinedDriveDiagnosticsScreenID"
    oColumn.HeaderText = "UserDefinedDriveDiagnosticsScreenID"
    oColumn.DataPropertyName = "UserDefinedDriveDiagnosticsScreenID"
    dgvWords.Columns.Add(oColumn)
    oColumn = New DataGridViewTextBoxColumn
    oColumn.Name = "Name"
    oColumn.HeaderText = "Name"
    oColumn.DataPropertyName = "Name"
    dgvWords.Columns.Add(oColumn)
    Dim oComboBoxColumn As DataGridViewComboBoxColumn
    Dim oCheckBoxColumn As DataGridViewCheckBoxColumn
    ' Define a new DataTable and DataSet
    Dim newDataSet As New DataSet()
    Dim newDataTable As New DataTable("Type")
    newDataTable.Columns.Add("Name", GetType(String))
    newDataTable.Columns.Add("Id", GetType(Integer))
    newDataSet.Tables.Add(newDataTable)
    ' Add values to the DataTable as rows
    Dim newDataRow As DataRow = newDataSet.Tables("Type").NewRow
    newDataRow.Item("Name") = "Bit"
    newDataRow.Item("Id") = FendaToCommon.CommonGlobal.UserDefinedWordType.Bit
    newDataSet.Tables("Type").Rows.Add(newDataRow)
    newDataRow = newDataSet.Tables("Type").NewRow
    newDataRow.Item("Name") = "16 Bit Word"
    newDataRow.Item("Id") = FendaToCommon.CommonGlobal.UserDefinedWordType.Word16Bit
    newDataSet.Tables("Type").Rows.Add(newDataRow)
    newDataRow = newDataSet.Tables("Type").NewRow
    newDataRow.Item("Name") = "32 Bit Word"
    newDataRow.Item("Id") = FendaToCommon.CommonGlobal.UserDefinedWordType.Word32Bit
    newDataSet.Tables("Type").Rows.Add(newDataRow)
    newDataRow = newDataSet.Tables("Type").NewRow
    newDataRow.Item("Name") = "Integer Code"
    newDataRow.Item("Id") = FendaToCommon.CommonGlobal.UserDefinedWordType.IntegerCode
    newDataSet.Tables("Type").Rows.Add(newDataRow)
    oComboBoxColumn = New DataGridViewComboBoxColumn
    oComboBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
    oComboBoxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
    oComboBoxColumn.DataSource = newDataSet.Tables("Type")
    oComboBoxColumn.DisplayMember = "Name"
    oComboBoxColumn.ValueMember = "Id"
    oComboBoxColumn.Name = "Type"
    oComboBoxColumn.HeaderText = "Type"
    oComboBoxColumn.DataPropertyName = "Type"
    dgvWords.Columns.Add(oComboBoxColumn)
    oColumn = New DataGridViewTextBoxColumn
    oColumn.Name = "ClientLabel"
    oColumn.HeaderText = "Client Label"
    oColumn.DataPropertyName = "ClientLabel"
    dgvWords.Columns.Add(oColumn)
    oCheckBoxColumn = New DataGridViewCheckBoxColumn
    oCheckBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
    ' The stored column is a bit, so the check box maps to 0 and 1. An indeterminate state is also
    ' written as 1.
    oCheckBoxColumn.FalseValue = 0
    oCheckBoxColumn.TrueValue = 1
    oCheckBoxColumn.IndeterminateValue = 1
    oCheckBoxColumn.Name = "FillInEmptyValues"
    oCheckBoxColumn.HeaderText = "Fill In Empty Values"
    oCheckBoxColumn.DataPropertyName = "FillInEmptyValues"
    dgvWords.Columns.Add(oCheckBoxColumn)
    oCheckBoxColumn = New DataGridViewCheckBoxColumn
    oCheckBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
    oCheckBoxColumn.FalseValue = 0
    oCheckBoxColumn.TrueValue = 1
    oCheckBoxColumn.IndeterminateValue = 1
    oCheckBoxColumn.Name = "Visible"
    oCheckBoxColumn.HeaderText = "Visible"
    oCheckBoxColumn.DataPropertyName = "Visible"
    dgvWords.Columns.Add(oCheckBoxColumn)
    oColumn = New DataGridViewTextBoxColumn
    ' Typing the column as Double matches the float parameter the insert command uses for
    ' SortOrder, so fractional orders such as 2.5 can be entered.
    oColumn.ValueType = GetType(Double)
    oColumn.Name = "SortOrder"
    oColumn.HeaderText = "SortOrder"
    oColumn.DataPropertyName = "SortOrder"
    dgvWords.Columns.Add(oColumn)
    For nIndex As Integer = 0 To dgvWords.Columns.Count - 1
      dgvWords.Columns(nIndex).Width = CInt(FendaToCommon.RegistryFunctions.GetUserRegistryValue("UHMI\Editor\UserDefinedDriveDiagnostics", "dgvWords" & CStr(nIndex), dgvWords.Columns(nIndex).Width, False))
    Next
  End Sub

  Private Sub LoadWords()
    Dim oSqlCommandBuilder As New SqlClient.SqlCommandBuilder(oSqlDataAdapterWords)
    Dim oSqlParameter As SqlClient.SqlParameter
    oSqlDataAdapterWords.UpdateCommand = oSqlCommandBuilder.GetUpdateCommand()
    oSqlDataAdapterWords.DeleteCommand = oSqlCommandBuilder.GetDeleteCommand()
    ' Same identity-returning insert as for screens. A word row gets its Id on save, and layout
    ' rows then reference that Id through nCurrentWord.
    oSqlDataAdapterWords.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [UserDefinedDriveDiagnosticsScreenWords] ([UserDefinedDriveDiagnosticsScreenID], [Name], [Type], [ClientLabel], [FillInEmptyValues], [Visible], [SortOrder]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7); Select @Id=SCOPE_IDENTITY();", oSqlDataAdapterWords.SelectCommand.Connection)
    oSqlDataAdapterWords.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "UserDefinedDriveDiagnosticsScreenID")
    oSqlDataAdapterWords.InsertCommand.Parameters.Add("@p2", SqlDbType.VarChar, 0, "Name")
    oSqlDataAdapterWords.InsertCommand.Parameters.Add("@p3", SqlDbType.Int, 0, "Type")
    oSqlDataAdapterWords.InsertCommand.Parameters.Add("@p4", SqlDbType.VarChar, 0, "ClientLabel")
    oSqlDataAdapterWords.InsertCommand.Parameters.Add("@p5", SqlDbType.Bit, 0, "FillInEmptyValues")
    oSqlDataAdapterWords.InsertCommand.Parameters.Add("@p6", SqlDbType.Bit, 0, "Visible")
    oSqlDataAdapterWords.InsertCommand.Parameters.Add("@p7", SqlDbType.Float, 0, "SortOrder")
    oSqlParameter = oSqlDataAdapterWords.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
    oSqlParameter.Direction = ParameterDirection.Output
    oSqlDataAdapterWords.Fill(dsWords, "Words")
    oBSWords.DataSource = dsWords
    oBSWords.DataMember = "Words"
    dgvWords.DataSource = oBSWords
  End Sub

  Private Sub SetupWordLayout()
    dgvWordLayout.AutoGenerateColumns = False
    Dim oColumn As DataGridViewTextBoxColumn
    oColumn = New DataGridViewTextBoxColumn
    oColumn.ReadOnly = True
    oColumn.Visible = bDebug
    oColumn.Name = "Id"
    oColumn.HeaderText = "Id"
    oColumn.DataPropertyName = "Id"
    dgvWordLayout.Columns.Add(oColumn)
    oColumn = New DataGridViewTextBoxColumn
    oColumn.ReadOnly = True
    oColumn.Visible = bDebug
    oColumn.Name = "UserDefinedDriveDiagnosticsScreenWordID"
    oColumn.HeaderText = "UserDefinedDriveDiagnosticsScreenWordID"
    oColumn.DataPropertyName = "UserDefinedDriveDiagnosticsScreenWordID"
    dgvWordLayout.Columns.Add(oColumn)
    oColumn = New DataGridViewTextBoxColumn
    oColumn.Name = "Index"
    oColumn.HeaderText = "Index"
    oColumn.DataPropertyName = "Index"
    dgvWordLayout.Columns.Add(oColumn)
    oColumn = New DataGridViewTextBoxColumn
    oColumn.Name = "ClientLabel"
    oColumn.HeaderText = "Client Label / Text"
    oColumn.DataPropertyName = "ClientLabel"
    dgvWordLayout.Columns.Add(oColumn)

    ' The color columns hold color names as strings, e.g. "Lime" or "Control", which is the form
    ' dgvWordLayout_DefaultValuesNeeded writes.
    Dim oColorColumn As DataGridViewColorStringColumn
    oColorColumn = New DataGridViewColorStringColumn
    oColorColumn.ValueType = GetType(String)
    oColorColumn.Name = "SetColor"
    oColorColumn.HeaderText = "Set Color"
    oColorColumn.DataPropertyName = "SetColor"
    dgvWordLayout.Columns.Add(oColorColumn)
    oColorColumn = New DataGridViewColorStringColumn
    oColorColumn.ValueType = GetType(String)
    oColorColumn.Name = "ClearColor"
    oColorColumn.HeaderText = "Clear Color"
    oColorColumn.DataPropertyName = "ClearColor"
    dgvWordLayout.Columns.Add(oColorColumn)
    For nIndex As Integer = 0 To dgvWordLayout.Columns.Count - 1
      dgvWordLayout.Columns(nIndex).Width = CInt(FendaToCommon.RegistryFunctions.GetUserRegistryValue("UHMI\Editor\UserDefinedDriveDiagnostics", "dgvWordLayout" & CStr(nIndex), dgvWordLayout.Columns(nIndex).Width, False))
    Next

  End Sub


  Private Sub LoadWordLayout()
    Dim oSqlCommandBuilder As New SqlClient.SqlCommandBuilder(oSqlDataAdapterWordLayout)
    Dim oSqlParameter As SqlClient.SqlParameter
    oSqlDataAdapterWordLayout.UpdateCommand = oSqlCommandBuilder.GetUpdateCommand()
    oSqlDataAdapterWordLayout.DeleteCommand = oSqlCommandBuilder.GetDeleteCommand()
    ' Index is bracketed because it is a reserved word in SQL; the select query and the filter
    ' strings use the same brackets.
    oSqlDataAdapterWordLayout.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [UserDefinedDriveDiagnosticsWordLayout] ([UserDefinedDriveDiagnosticsScreenWordID], [Index], [SetColor], [ClearColor], [ClientLabel]) VALUES (@p1, @p2, @p3, @p4, @p5); Select @Id=SCOPE_IDENTITY();", oSqlDataAdapterWordLayout.SelectCommand.Connection)
    oSqlDataAdapterWordLayout.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "UserDefinedDriveDiagnosticsScreenWordID")
    oSqlDataAdapterWordLayout.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "Index")
    oSqlDataAdapterWordLayout.InsertCommand.Parameters.Add("@p3", SqlDbType.VarChar, 0, "SetColor")
    oSqlDataAdapterWordLayout.InsertCommand.Parameters.Add("@p4", SqlDbType.VarChar, 0, "ClearColor")
    oSqlDataAdapterWordLayout.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "ClientLabel")
    oSqlParameter = oSqlDataAdapterWordLayout.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
    oSqlParameter.Direction = ParameterDirection.Output
    oSqlDataAdapterWordLayout.Fill(dsWordLayout, "WordLayout")
    oBSWordLayout.DataSource = dsWordLayout
    oBSWordLayout.DataMember = "WordLayout"
    dgvWordLayout.DataSource = oBSWordLayout
  End Sub

  ''' <summary>
  ''' Saves widths with the same key scheme SetupScreens, SetupWords and SetupWordLayout read.
  ''' Splitter positions are stored as fractions of the container height, e.g. a distance of 150 in
  ''' a 600-pixel container is saved as 0.25. The Height &gt; 0 checks avoid dividing by zero when
  ''' the container has collapsed.
  ''' </summary>
  Private Sub frmUserDefinedDriveDiagnostics_HandleDestroyed(sender As Object, e As EventArgs) Handles MyBase.HandleDestroyed
    For nIndex As Integer = 0 To dgvScreens.Columns.Count - 1
      FendaToCommon.RegistryFunctions.SetUserRegistryValue("UHMI\Editor\UserDefinedDriveDiagnostics", "dgvScreens" & CStr(nIndex), dgvScreens.Columns(nIndex).Width)
    Next
    For nIndex As Integer = 0 To dgvWords.Columns.Count - 1
      FendaToCommon.RegistryFunctions.SetUserRegistryValue("UHMI\Editor\UserDefinedDriveDiagnostics", "dgvWords" & CStr(nIndex), dgvWords.Columns(nIndex).Width)
    Next
    For nIndex As Integer = 0 To dgvWordLayout.Columns.Count - 1
      FendaToCommon.RegistryFunctions.SetUserRegistryValue("UHMI\Editor\UserDefinedDriveDiagnostics", "dgvWordLayout" & CStr(nIndex), dgvWordLayout.Columns(nIndex).Width)
    Next
    If SplitContainer1.Height > 0 Then FendaToCommon.RegistryFunctions.SetUserRegistryValue("UHMI\Editor\UserDefinedDriveDiagnostics", "SplitterDistance1", SplitContainer1.SplitterDistance / SplitContainer1.Height)
    If SplitContainer2.Height > 0 Then FendaToCommon.RegistryFunctions.SetUserRegistryValue("UHMI\Editor\UserDefinedDriveDiagnostics", "SplitterDistance2", SplitContainer2.SplitterDistance / SplitContainer2.Height)
  End Sub

  Private Sub frmUserDefinedDriveDiagnostics_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ' Runs before any adapter Fill, and each Setup call comes before its Load call so the
    ' hand-built columns exist when binding happens.
    UHMIEditorGlobal.UpdateUserDefinedDriveDiagnosticsDatabase()
    SetupScreens()
    LoadScreens()
    SetupWords()
    LoadWords()
    SetupWordLayout()
    LoadWordLayout()
  End Sub

  Private Sub dgvScreens_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvScreens.CellEnter
    Dim sFilter As String = ""
    ' A DBNull Id means the row has not been saved yet, for example the grid's new row, so it
    ' cannot act as a filter parent.
    If Not IsDBNull(dgvScreens.Rows(e.RowIndex).Cells("Id").Value) Then
      nCurrentScreen = CInt(dgvScreens.Rows(e.RowIndex).Cells("Id").Value)
      ' Filtering the words source on the screen id shows only that screen's words. The layout
      ' filter is reset to word id -1 because the old word belongs to the previous screen.
      sFilter = "[UserDefinedDriveDiagnosticsScreenID]=" & nCurrentScreen
      oBSWords.Filter = sFilter
      ' Stores "NULL" for an unnamed screen so both the label and the preview guard see a fixed
      ' text.
      sScreenName = IIf(IsDBNull(dgvScreens.Rows(e.RowIndex).Cells("Name").Value), "NULL", dgvScreens.Rows(e.RowIndex).Cells("Name").Value)
      lblWords.Text = "Words in " & sScreenName
      nCurrentWord = -1
      nCurrentWordType = -1
      sFilter = "[UserDefinedDriveDiagnosticsScreenWordID]=" & nCurrentWord
      oBSWordLayout.Filter = sFilter
      lblWordLayout.Text = "Word Layout in <Not Selected>"
    Else
      nCurrentScreen = -1
      ' Filtering on -1 limits the words grid to rows whose screen id is -1, which is also the
      ' screen id dgvWords_DefaultValuesNeeded gives new words while nothing is selected.
      sFilter = "[UserDefinedDriveDiagnosticsScreenID]=" & nCurrentScreen
      oBSWords.Filter = sFilter
      lblWords.Text = "Words in <Not Selected>"
      nCurrentWord = -1
      nCurrentWordType = -1
      sFilter = "[UserDefinedDriveDiagnosticsScreenWordID]=" & nCurrentWord
      oBSWordLayout.Filter = sFilter
      lblWordLayout.Text = "Word Layout in <Not Selected>"
    End If
  End Sub

  Private Sub dgvWords_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvWords.CellEnter
    Dim sFilter As String = ""
    If Not IsDBNull(dgvWords.Rows(e.RowIndex).Cells("Id").Value) Then
      nCurrentWord = CInt(dgvWords.Rows(e.RowIndex).Cells("Id").Value)
      ' A word without a type gets -1, so dgvWordLayout_DefaultValuesNeeded falls back to the
      ' "Lime" set color for its new layout rows.
      If IsDBNull(dgvWords.Rows(e.RowIndex).Cells("Type").Value) Then
        nCurrentWordType = -1
      Else
        nCurrentWordType = CInt(dgvWords.Rows(e.RowIndex).Cells("Type").Value)
      End If
      sFilter = "[UserDefinedDriveDiagnosticsScreenWordID]=" & nCurrentWord
      oBSWordLayout.Filter = sFilter
      ' Only the header captions change here. The bound SetColor and ClearColor columns are the
      ' same for every type; for an IntegerCode word they are shown as foreground and background.
      If Not IsDBNull(dgvWords.Rows(e.RowIndex).Cells("Type").Value) And dgvWordLayout.Columns.Count > 0 Then
        If dgvWords.Rows(e.RowIndex).Cells("Type").Value = FendaToCommon.CommonGlobal.UserDefinedWordType.IntegerCode Then
          'set background color and foreground color
          dgvWordLayout.Columns("ClearColor").HeaderText = "Background Color"
          dgvWordLayout.Columns("SetColor").HeaderText = "Foreground Color"
        Else
          ' Set ClearColor and SetColor back to defaults
          dgvWordLayout.Columns("ClearColor").HeaderText = "Clear Color"
          dgvWordLayout.Columns("SetColor").HeaderText = "Set Color"
        End If
      End If
      lblWordLayout.Text = "Word Layout in " & IIf(IsDBNull(dgvWords.Rows(e.RowIndex).Cells("Name").Value), "NULL", dgvWords.Rows(e.RowIndex).Cells("Name").Value)
    Else
      nCurrentWord = -1
      nCurrentWordType = -1
      sFilter = "[UserDefinedDriveDiagnosticsScreenWordID]=" & nCurrentWord
      oBSWordLayout.Filter = sFilter
      lblWordLayout.Text = "Word Layout in <Not Selected>"
    End If
  End Sub

  Private Sub dgvWordLayout_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvWordLayout.CellEnter
    ' Starting edit mode on entry to a color cell opens its editor right away, without a second
    ' click or key press.
    Dim sColumnName As String = dgvWordLayout.Columns(e.ColumnIndex).Name
    Select Case sColumnName
      Case "SetColor", "ClearColor"
        dgvWordLayout.BeginEdit(True)
    End Select
  End Sub

  Private Sub dgvScreens_DefaultValuesNeeded(sender As Object, e As DataGridViewRowEventArgs) Handles dgvScreens.DefaultValuesNeeded
    Exit Sub
  End Sub

  ''' <summary>
  ''' Scans every visible words row and returns the running value plus one. Each SortOrder is passed
  ''' through CInt, so 2.5 becomes 2 (VB rounds halves to even) and 3.7 becomes 4. An empty cell
  ''' converts to 0, and if no rows are scanned the result is 0.
  ''' </summary>
  Private Function GetNextSortOrder() As Single
    Dim nMaxSortOrder As Single = -1
    For Each oRow As DataGridViewRow In dgvWords.Rows
      nMaxSortOrder = FendaToCommon.CommonGlobal.Max(CInt(nMaxSortOrder), CInt(oRow.Cells("SortOrder").Value))
    Next
    Return nMaxSortOrder + 1
  End Function

  Private Sub dgvWords_DefaultValuesNeeded(sender As Object, e As DataGridViewRowEventArgs) Handles dgvWords.DefaultValuesNeeded
    ' A new word inherits the screen chosen in dgvScreens_CellEnter, which keeps it inside the
    ' current words filter. New words are visible by default and placed after the existing sort
    ' orders.
    e.Row.Cells("UserDefinedDriveDiagnosticsScreenID").Value = nCurrentScreen
    e.Row.Cells("Visible").Value = 1
    e.Row.Cells("SortOrder").Value = GetNextSortOrder()
  End Sub

  Private Sub dgvScreens_SelectionChanged(sender As Object, e As EventArgs) Handles dgvScreens.SelectionChanged
    Exit Sub
  End Sub

  Private Sub oBSScreens_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles oBSScreens.ListChanged
    ' Only raises the flag. The write is deferred to dgvScreens_RowValidated so that a row being
    ' typed into is not saved on every keystroke.
    If dsScreens.HasChanges Then bScreensUpdatePending = True
  End Sub

  Private Sub dgvScreens_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgvScreens.RowValidated
    If bScreensUpdatePending Then
      ' Update sends inserts, updates and deletes for the whole table, not just the validated row.
      ' AcceptChanges then marks everything as unchanged so the next HasChanges test starts clean.
      oSqlDataAdapterScreens.Update(dsScreens, "Screens")
      dsScreens.AcceptChanges()
      bScreensUpdatePending = False
    End If
  End Sub

  Private Sub oBSWords_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles oBSWords.ListChanged
    If dsWords.HasChanges Then bWordsUpdatePending = True
  End Sub

  Private Sub dgvWords_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgvWords.RowValidated
    If bWordsUpdatePending Then
      oSqlDataAdapterWords.Update(dsWords, "Words")
      dsWords.AcceptChanges()
      bWordsUpdatePending = False
    End If
  End Sub

  Private Sub oBSWordLayout_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles oBSWordLayout.ListChanged
    If dsWordLayout.HasChanges Then bWordLayoutUpdatePending = True
  End Sub

  ''' <summary>
  ''' Having a handler at all stops the grid from showing its default error dialog. With
  ''' ThrowException left false, conversion and commit errors in these grids are dropped without any
  ''' message.
  ''' </summary>
  Private Sub dgvWordLayout_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvWordLayout.DataError
  End Sub

  Private Sub dgvScreens_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvScreens.DataError
  End Sub

  Private Sub dgvWords_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvWords.DataError
  End Sub

  ''' <summary>
  ''' Rows whose Index cell is Nothing are skipped, which covers the grid's placeholder new row. For
  ''' indexes 0, 1 and 4 the next index is 5, and an empty list gives 0.
  ''' </summary>
  Private Function GetNextIndex() As Integer
    Dim nMaxIndex As Integer = -1
    For Each oRow As DataGridViewRow In dgvWordLayout.Rows
      If Not oRow.Cells("Index").Value Is Nothing Then
        nMaxIndex = FendaToCommon.CommonGlobal.Max(nMaxIndex, CInt(oRow.Cells("Index").Value))
      End If
    Next
    Return nMaxIndex + 1
  End Function

  Private Sub dgvWordLayout_DefaultValuesNeeded(sender As Object, e As DataGridViewRowEventArgs) Handles dgvWordLayout.DefaultValuesNeeded
    ' A new layout row takes the word chosen in dgvWords_CellEnter. An IntegerCode word starts
    ' with the "ControlText" foreground color; any other type starts with "Lime" as its set color.
    ' All new rows clear to "Control".
    e.Row.Cells("UserDefinedDriveDiagnosticsScreenWordID").Value = nCurrentWord
    e.Row.Cells("Index").Value = GetNextIndex()
    If nCurrentWordType = FendaToCommon.CommonGlobal.UserDefinedWordType.IntegerCode Then
      e.Row.Cells("SetColor").Value = "ControlText"
    Else
      e.Row.Cells("SetColor").Value = "Lime"
    End If
    e.Row.Cells("ClearColor").Value = "Control"
  End Sub

  Private Sub dgvWordLayout_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgvWordLayout.RowValidated
    ' The scroll position is captured before the save and put back if the save moved it, so the
    ' user stays on the same part of the list after each row is written.
    Dim nFirstDisplayedScrollingIndex As Integer = dgvWordLayout.FirstDisplayedScrollingRowIndex
    ' Writes a running count of RowValidated calls to the console; it has no effect on saving.
    Console.WriteLine("dgvWordLayout_RowValidated," & nCounter)
    nCounter += 1
    If bWordLayoutUpdatePending Then
      oSqlDataAdapterWordLayout.Update(dsWordLayout, "WordLayout")
      dsWordLayout.AcceptChanges()
      bWordLayoutUpdatePending = False
      If dgvWordLayout.FirstDisplayedScrollingRowIndex <> nFirstDisplayedScrollingIndex Then
        dgvWordLayout.FirstDisplayedScrollingRowIndex = nFirstDisplayedScrollingIndex
      End If
    End If
  End Sub

  Private Sub SplitContainer1_Paint(sender As Object, e As PaintEventArgs) Handles SplitContainer1.Paint
    If Not bInit1 Then
      ' Multiplies the stored fraction by the current height, so 0.25 in an 800-pixel container
      ' gives 200. The default is the present fraction, so a missing key keeps the designer's
      ' position.
      SplitContainer1.SplitterDistance = SplitContainer1.Height * FendaToCommon.RegistryFunctions.GetUserRegistryValue("UHMI\Editor\UserDefinedDriveDiagnostics", "SplitterDistance1", SplitContainer1.SplitterDistance / SplitContainer1.Height, False)
      bInit1 = True
    End If
  End Sub

  Private Sub SplitContainer2_Paint(sender As Object, e As PaintEventArgs) Handles SplitContainer2.Paint
    If Not bInit2 Then
      SplitContainer2.SplitterDistance = SplitContainer2.Height * FendaToCommon.RegistryFunctions.GetUserRegistryValue("UHMI\Editor\UserDefinedDriveDiagnostics", "SplitterDistance2", SplitContainer2.SplitterDistance / SplitContainer2.Height, False)
      bInit2 = True
    End If
  End Sub

  Private nCount As Integer = 0
  Private Sub btnPreview_Click(sender As Object, e As EventArgs) Handles btnPreview.Click
    ' Requires a saved screen to be selected and named. Before any screen has been entered
    ' sScreenName is Nothing, and VB's string = treats that as equal to "".
    If nCurrentScreen = -1 Or sScreenName = "NULL" Or sScreenName = "" Then
      MsgBox("Problem with screen name.  Select the screen the try again.")
      Exit Sub
    End If
    Dim oDriveDiagnosticsInfo As New FendaToCommon.DriveDiagnosticsInfoClass
    Dim oDriveInfo As New FendaToCommon.DriveInfoClass

    oDriveDiagnosticsInfo.SectionName = "Preview"
    oDriveInfo.sUserDefinedScreenName = sScreenName
    oDriveDiagnosticsInfo.DriveInfo = oDriveInfo
    ' The shared screen cache is cleared, and the screen is reloaded by name through the
    ' connection string, so the preview shows what is stored in the database rather than the
    ' grids' unsaved edits. Any earlier preview window is closed before the new one replaces it.
    UHMIControls.DriveOverviewSupport.oUserDefinedScreens.Clear()
    UHMIControls.DriveOverviewSupport.LoadUserDefinedScreen(sScreenName, UHMIEditorGlobal.gsConnectionString)
    If UHMIControls.DriveOverviewSupport.oUserDefinedPreview IsNot Nothing Then UHMIControls.DriveOverviewSupport.oUserDefinedPreview.Close()
    UHMIControls.DriveOverviewSupport.oUserDefinedPreview = New UHMIControls.frmUserDefined(oDriveDiagnosticsInfo, True, chkHideDebug.Checked)
    UHMIControls.DriveOverviewSupport.oUserDefinedPreview.Show()
  End Sub

  ''' <summary>
  ''' Cascades by hand before the grid removes the screen. Each word of the screen has its layout
  ''' rows deleted first, then the word itself. The layout table is then saved before the words
  ''' table, so child rows leave the database before their parents. The screen row is left to the
  ''' grid's own delete, which is saved through the pending flag on RowValidated.
  ''' </summary>
  Private Sub dgvScreens_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles dgvScreens.UserDeletingRow
    Dim nScreenId As Integer = CInt(e.Row.Cells("Id").Value)
    For Each oRow As DataRow In dsWords.Tables("Words").Rows
      If oRow.Item("UserDefinedDriveDiagnosticsScreenID") = nScreenId Then
        Dim nWordId As Integer = CInt(oRow.Item("Id"))
        For Each oLayoutRow As DataRow In dsWordLayout.Tables("WordLayout").Rows
          ' The Deleted check avoids reading a field of a row already marked deleted, which
          ' DataRow would reject.
          If oLayoutRow.RowState <> DataRowState.Deleted AndAlso oLayoutRow.Item("UserDefinedDriveDiagnosticsScreenWordID") = nWordId Then
            oLayoutRow.Delete()
          End If
        Next
        oRow.Delete()
      End If
    Next
    oSqlDataAdapterWordLayout.Update(dsWordLayout, "WordLayout")
    dsWordLayout.AcceptChanges()
    bWordLayoutUpdatePending = False
    oSqlDataAdapterWords.Update(dsWords, "Words")
    dsWords.AcceptChanges()
    bWordsUpdatePending = False
  End Sub

  Private Sub dgvWords_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles dgvWords.UserDeletingRow
    ' Deletes and saves only the layout rows that belong to the word. The word row itself goes
    ' through the normal pending-flag save after the grid removes it.
    Dim nWordID As Integer = CInt(e.Row.Cells("Id").Value)
    For Each oLayoutRow As DataRow In dsWordLayout.Tables("WordLayout").Rows
      If oLayoutRow.Item("UserDefinedDriveDiagnosticsScreenWordID") = nWordID Then
        oLayoutRow.Delete()
      End If
    Next
    oSqlDataAdapterWordLayout.Update(dsWordLayout, "WordLayout")
    dsWordLayout.AcceptChanges()
    bWordLayoutUpdatePending = False
  End Sub

  Private Sub dgvWordLayout_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles dgvWordLayout.UserDeletingRow
  End Sub

  Private Sub dgvScreens_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvScreens.CellValueChanged
    Exit Sub
  End Sub

  Private Sub dgvScreens_RowValidating(sender As Object, e As DataGridViewCellCancelEventArgs) Handles dgvScreens.RowValidating
    Exit Sub
  End Sub

  Private Sub dgvScreens_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgvScreens.CellValidating
    ' Column 1 is Name, following the order in SetupScreens. A rename is also written to
    ' OverviewDriveInfo rows for this server's overview columns that referred to the old name, so
    ' sections keep pointing at the screen. This runs when the cell is validated, before the
    ' screen row itself is saved.
    If e.ColumnIndex = 1 Then    ' Screen Name change
      Dim oCurrValue As Object = dgvScreens.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
      Dim oNewValue As Object = e.FormattedValue
      Try
        ' Any failure, including CStr on a DBNull current value or a database error, lands in the
        ' Catch. The user sees a message there, but the edit is not cancelled.
        Dim sCurrValue As String = CStr(oCurrValue)
        Dim sNewValue As String = CStr(oNewValue)
        If sCurrValue <> sNewValue Then
          Dim sSQL As String = "Update OverviewDriveInfo Set UserDefinedDriveDiagnosticsScreenName = @NewName Where UserDefinedDriveDiagnosticsScreenName = @CurrName And ColumnId in (Select Id From OverviewColumns Where ServerId = @ServerId)"
          Using oConnection As New SqlClient.SqlConnection(UHMIEditorGlobal.gsConnectionString)
            Using oCommand As New SqlClient.SqlCommand(sSQL, oConnection)
              oCommand.Parameters.AddWithValue("@NewName", If(sNewValue, ""))
              oCommand.Parameters.AddWithValue("@CurrName", If(sCurrValue, ""))
              oCommand.Parameters.AddWithValue("@ServerId", UHMIEditorGlobal.gnServerId)
              oConnection.Open()
              oCommand.ExecuteNonQuery()
            End Using
          End Using
          MsgBox("Screen name updated for sections that use it.")
        End If
      Catch ex As Exception
        MsgBox("There was an error trying to update the screen name for individual sections.  You should probably go check the status column for each section to verify the correct drive diagnostic screen is selected there.")
      End Try
    End If
  End Sub

End Class
