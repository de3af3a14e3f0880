' Shows the Controllers rows for the current server in an editable grid and writes each edit back
' to SQL Server. On Load, the grid columns are built and widths restored from the user registry;
' then the adapter's commands are set up and the table is filled and bound. ListChanged marks that
' the DataSet holds changes, and RowValidated pushes them through the adapter once the user leaves
' a row. Column widths are saved again when the form's handle is destroyed.
Imports FendaToCommon.RegistryFunctions

Public Class frmControllers
    ''' <summary>
    ''' The filter value is joined in when the form object is constructed, so gnServerId must
    ''' already hold the wanted server before the form is created. Select * also supplies the key
    ''' columns that the command builder needs.
    ''' </summary>
    Private oSqlDataAdapterControllers As New SqlClient.SqlDataAdapter("Select * From Controllers Where ServerId=" & gnServerId, gsConnectionString)
    Private dsControllers As New DataSet
    ''' <summary>
    ''' Set by ListChanged and cleared by RowValidated after a successful save. It keeps a save from
    ''' running on every row exit when nothing has changed.
    ''' </summary>
    Private bControllersUpdatePending As Boolean = False

    Private Sub SetupGrid()
        ' With auto-generation off, only the columns built below appear, each bound through
        ' DataPropertyName. Any other columns returned by Select * stay hidden.
        dgvControllers.AutoGenerateColumns = False

        ' Id and ServerId are read-only: Id comes back from the database on insert, and ServerId
        ' is fixed by DefaultValuesNeeded.
        Dim oColumn As New System.Windows.Forms.DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Name = "Id"
        oColumn.HeaderText = "Id"
        oColumn.DataPropertyName = "Id"
        dgvControllers.Columns.Add(oColumn)

        oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Name = "ServerId"
        oColumn.HeaderText = "ServerId"
        oColumn.DataPropertyName = "ServerId"
        dgvControllers.Columns.Add(oColumn)

        oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        oColumn.Name = "Name"
        oColumn.HeaderText = "Name"
        oColumn.DataPropertyName = "Name"
        dgvControllers.Columns.Add(oColumn)

        oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        oColumn.Name = "PortName"
        oColumn.HeaderText = "Port Name"
        oColumn.DataPropertyName = "PortName"
        dgvControllers.Columns.Add(oColumn)

        oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        oColumn.Name = "PortDescription"
        oColumn.HeaderText = "Port Description"
        oColumn.DataPropertyName = "PortDescription"
        dgvControllers.Columns.Add(oColumn)

        oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        oColumn.Name = "IPAddress"
        oColumn.HeaderText = "UHMI IP Address"
        oColumn.DataPropertyName = "IPAddress"
        dgvControllers.Columns.Add(oColumn)

        oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        oColumn.Name = "PLCControllerName"
        oColumn.HeaderText = "PLC Controller Name"
        oColumn.DataPropertyName = "PLCControllerName"
        dgvControllers.Columns.Add(oColumn)

        oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        oColumn.Name = "PLCModuleName"
        oColumn.HeaderText = "PLC Module Name"
        oColumn.DataPropertyName = "PLCModuleName"
        dgvControllers.Columns.Add(oColumn)

        oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        oColumn.Name = "PLCModuleDescription"
        oColumn.HeaderText = "PLC Module Description"
        oColumn.DataPropertyName = "PLCModuleDescription"
        dgvControllers.Columns.Add(oColumn)

        oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        oColumn.Name = "PLCModuleIPAddress"
        oColumn.HeaderText = "PLC Module IP Address"
        oColumn.DataPropertyName = "PLCModuleIPAddress"
        dgvControllers.Columns.Add(oColumn)

        oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        oColumn.Name = "PLCModuleSlot"
        oColumn.HeaderText = "PLC Module Slot"
        oColumn.DataPropertyName = "PLCModuleSlot"
        dgvControllers.Columns.Add(oColumn)

        oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        oColumn.Name = "PLCMoveProgram"
        oColumn.HeaderText = "PLC Move Program"
        oColumn.DataPropertyName = "PLCMoveProgram"
        dgvControllers.Columns.Add(oColumn)

        oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        oColumn.Name = "PLCMoveRoutine"
        oColumn.HeaderText = "PLC Move Routine"
        oColumn.DataPropertyName = "PLCMoveRoutine"
        dgvControllers.Columns.Add(oColumn)

        ' Widths are stored per column index, not per name, so this order of Columns.Add is part
        ' of the saved layout. Inserting or reordering a column would give it another column's
        ' saved width. The current width is the fallback when no value is stored.
        For i As Integer = 0 To dgvControllers.Columns.Count - 1
            dgvControllers.Columns(i).Width = CInt(GetUserRegistryValue("UHMI\Editor\Controllers", "dgvControllers" & i, dgvControllers.Columns(i).Width, False))
        Next
    End Sub
    Private Sub LoadControllers()
        Dim oSqlParameter As SqlClient.SqlParameter
        ' The builder derives its update and delete statements from the select command. The insert
        ' is written by hand so the new identity can be read back.
        Dim opCmdBuilder As New SqlClient.SqlCommandBuilder(oSqlDataAdapterControllers)

        oSqlDataAdapterControllers.UpdateCommand = opCmdBuilder.GetUpdateCommand
        oSqlDataAdapterControllers.DeleteCommand = opCmdBuilder.GetDeleteCommand
        ' Id is left out of the insert column list. SCOPE_IDENTITY returns the identity made by
        ' this insert, and that value is assigned to the @Id output parameter.
        oSqlDataAdapterControllers.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [Controllers] ([ServerId], [Name], [PortName], [PortDescription], [IPAddress], [PLCControllerName], [PLCModuleName], [PLCModuleDescription], [PLCModuleIPAddress], [PLCModuleSlot], [PLCMoveProgram], [PLCMoveRoutine]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12); Select @Id=SCOPE_IDENTITY();", oSqlDataAdapterControllers.SelectCommand.Connection)
        ' Each parameter is mapped to a DataTable column through its source column, so the adapter
        ' fills @p1 to @p12 from the row being inserted.
        oSqlDataAdapterControllers.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapterControllers.InsertCommand.Parameters.Add("@p2", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapterControllers.InsertCommand.Parameters.Add("@p3", SqlDbType.VarChar, 0, "PortName")
        oSqlDataAdapterControllers.InsertCommand.Parameters.Add("@p4", SqlDbType.VarChar, 0, "PortDescription")
        oSqlDataAdapterControllers.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "IPAddress")
        oSqlDataAdapterControllers.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "PLCControllerName")
        oSqlDataAdapterControllers.InsertCommand.Parameters.Add("@p7", SqlDbType.VarChar, 0, "PLCModuleName")
        oSqlDataAdapterControllers.InsertCommand.Parameters.Add("@p8", SqlDbType.VarChar, 0, "PLCModuleDescription")
        oSqlDataAdapterControllers.InsertCommand.Parameters.Add("@p9", SqlDbType.VarChar, 0, "PLCModuleIPAddress")
        oSqlDataAdapterControllers.InsertCommand.Parameters.Add("@p10", SqlDbType.VarChar, 0, "PLCModuleSlot")
        oSqlDataAdapterControllers.InsertCommand.Parameters.Add("@p11", SqlDbType.VarChar, 0, "PLCMoveProgram")
        oSqlDataAdapterControllers.InsertCommand.Parameters.Add("@p12", SqlDbType.VarChar, 0, "PLCMoveRoutine")
        ' Because this output parameter maps to "Id", the adapter copies the new identity into the
        ' inserted DataRow. The grid then shows the real Id without a reload.
        oSqlParameter = oSqlDataAdapterControllers.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oSqlParameter.Direction = System.Data.ParameterDirection.Output

        ' The fill must run after the commands are set up and after SetupGrid, so the bound grid
        ' finds its predefined columns.
        oSqlDataAdapterControllers.Fill(dsControllers, "Controllers")
        oBSControllers.DataSource = dsControllers
        oBSControllers.DataMember = "Controllers"
        dgvControllers.DataSource = oBSControllers
    End Sub
    ''' <summary>
    ''' The widths are saved under the same key and index scheme that SetupGrid reads, so they are
    ''' restored the next time the form opens.
    ''' </summary>
    Private Sub frmControllers_HandleDestroyed(sender As Object, e As System.EventArgs) Handles Me.HandleDestroyed
        For i As Integer = 0 To dgvControllers.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\Controllers", "dgvControllers" & i, dgvControllers.Columns(i).Width)
        Next
    End Sub
    Private Sub frmControllers_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' SetupGrid must run before LoadControllers: binding a data source first would bind to a
        ' grid with no columns defined.
        SetupGrid()
        LoadControllers()
    End Sub
    ''' <summary>
    ''' Fills the new-row template with starting values. ServerId is set to gnServerId so a new row
    ''' matches this form's select filter; the other values are editable text.
    ''' </summary>
    Private Sub dgvControllers_DefaultValuesNeeded(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvControllers.DefaultValuesNeeded
        e.Row.Cells("ServerId").Value = gnServerId
        e.Row.Cells("Name").Value = "HMIServer_Controller"
        e.Row.Cells("PortName").Value = "HMIServer"
        e.Row.Cells("PortDescription").Value = "Ethernet Interface To HMI Server"
        e.Row.Cells("IPAddress").Value = "192.168.0.20"
        e.Row.Cells("PLCControllerName").Value = "<NameOfLogixController>"
        e.Row.Cells("PLCModuleName").Value = "ENET_IO_HMI"
        e.Row.Cells("PLCModuleDescription").Value = "I/O and HMI Ethernet Network"
        e.Row.Cells("PLCModuleIPAddress").Value = "192.168.0.1"
        e.Row.Cells("PLCModuleSlot").Value = "2"
        e.Row.Cells("PLCMoveProgram").Value = "UHMIMove"
        e.Row.Cells("PLCMoveRoutine").Value = "UHMIMove"
    End Sub

    Private Sub oBSControllers_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles oBSControllers.ListChanged
        ' ListChanged also fires for changes that leave no pending edits, such as a reset.
        ' Checking HasChanges keeps the flag tied to rows that actually changed.
        If dsControllers.HasChanges Then
            bControllersUpdatePending = True
        End If
    End Sub
    Private Sub dgvControllers_RowValidated(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvControllers.RowValidated
        If bControllersUpdatePending Then
            ' Every pending insert, update and delete in the table goes out in one call, not just
            ' the row being left. If Update throws, the flag stays set, and the next validated row
            ' tries again.
            oSqlDataAdapterControllers.Update(dsControllers, "Controllers")
            dsControllers.AcceptChanges()
            bControllersUpdatePending = False
        End If
    End Sub

    Private Sub frmControllers_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        ' Keeps the grid's right margin equal to its left margin. For example, a form 800 wide
        ' with the grid at Left 12 gives a grid 800 - 24 = 776 wide.
        dgvControllers.Width = Me.Width - 2 * dgvControllers.Left
    End Sub
End Class
