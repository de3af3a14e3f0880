' Edits rows of the Messages database table, with one data grid for each message interface defined
' in Interfaces.xml next to the executable, and packs each interface's extra fields into the row's
' binary Info column. On load the form first probes whether Messages has an Enabled column.
' LoadInterfaces then builds, for each XML interface node, a SqlDataAdapter with hand-built
' insert, update and delete commands, a DataSet, a tagged BindingSource and a hidden grid, and
' unpacks Info into added columns; the combo box shows one grid at a time. Edits are flagged
' through the binding source's ListChanged event, repacked into Info and written back when a row
' is validated, while deletes are written right after confirmation. The two-argument constructor
' runs the form as a dialog that pre-adds a new Output message row with generated names and saves
' Output changes on OK.
Imports FendaToCommon
Imports FendaToCommon.CommonGlobal
Imports FendaToCommon.ADOSupport
Imports FendaToCommon.RegistryFunctions
Imports System.ComponentModel
Imports System.Text
Imports System.Xml
Imports System.Data.SqlClient

Public Class frmMessages
    ''' <summary>
    ''' Binding source that carries the interface id in Tag, so the shared ListChanged handler can
    ''' find which entry of oInterfaces raised the event; LoadInterfaces sets Tag to the interface's
    ''' numeric id.
    ''' </summary>
    Private Class BindingSourcePlusTag
        Inherits BindingSource
        Public Tag As String
    End Class

    ''' <summary>
    ''' Everything built for one interface node of the XML: its grid, binding source, a DataSet
    ''' holding one table named after the id, the adapter that saves that table, and the item nodes
    ''' that describe the Info layout. bUpdatePending is raised by oGeneric_ListChanged and cleared
    ''' after each adapter Update.
    ''' </summary>
    Private Class InterfaceClass
        Public dgvGrid As DataGridView
        Public oBindingSource As BindingSourcePlusTag
        Public oDataSet As DataSet
        Public oSqlDataAdapter As SqlClient.SqlDataAdapter
        ''' <summary>
        ''' Ordered item nodes whose order and Bytes attributes fix each field's offset inside the
        ''' Info blob; unpacking in LoadInterfaces and packing in dgvGeneric_RowValidated and
        ''' ValidateRow all walk this same sequence, so they stay consistent only while it is
        ''' unchanged.
        ''' </summary>
        Public oXMLItemList As XmlNodeList
        Public bUpdatePending As Boolean = False

        ''' <summary>
        ''' Value of the node's Type attribute; it serves as the dictionary key, the RecordType
        ''' filter in the select, the DataTable name (as a string) and the Tag of both grid and
        ''' binding source.
        ''' </summary>
        Public nId As Integer
        Public sName As String
    End Class

    ''' <summary>
    ''' Set once by ProbeEnabledColumn before LoadInterfaces runs; it decides whether Enabled
    ''' appears in the select, insert and update statements, the grid columns and the default
    ''' values, so it must be set before any of those are built.
    ''' </summary>
    Dim m_bIncludesEnabled As Boolean = False
    ''' <summary>
    ''' Full path of Interfaces.xml, filled in by LoadInterfaces and reused in its error message.
    ''' </summary>
    Dim sInterfaceXML As String = ""
    ''' <summary>
    ''' Keyed by interface id; iterating it drives column width persistence, grid sizing and grid
    ''' visibility.
    ''' </summary>
    Dim oInterfaces As New Dictionary(Of Integer, InterfaceClass)
    Dim nCounter As Integer = 0

    ''' <summary>
    ''' Scans a schema table as returned by GetSchemaTable, where each row describes one result
    ''' column and its first field is the column name, comparing names case-insensitively. For
    ''' example, schema rows Id, Name and ENABLED give True for "Enabled". Returns False when no row
    ''' matches or when any exception occurs, such as a null table.
    ''' </summary>
    Private Function IncludesColumn(ByVal oDT As DataTable, ByVal sColumnName As String) As Boolean
        ' Start out assuming that the columnname is not there
        '
        IncludesColumn = False
        Try
            ' Get a list of column names from the query
            '
            For Each oDataRow As DataRow In oDT.Rows

                ' If an row has indeed a column name that we're looking for ...
                '
                If LCase(oDataRow(0)) = LCase(sColumnName) Then

                    ' ... then don't look any further
                    '
                    Return True
                End If
            Next
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Reads only the schema of a one-row select over Messages to learn whether an Enabled column
    ''' exists, closing the reader as soon as the schema is taken. Any failure, including a failed
    ''' query, leaves m_bIncludesEnabled False, so the form falls back to the column set without
    ''' Enabled.
    ''' </summary>
    Private Sub ProbeEnabledColumn()
        Try
            ' We're going to do a temporary query for the table so we can see if the stored proc returns the Enabled column.
            ' We could have spent a lot of time figuring this out the first time, but this only costs a little performance.
            '
            Dim oReader As SqlClient.SqlDataReader = ADOSupport.ExecuteSQLWithReturn("Select Top 1 * From Messages", gsConnectionString, 30)

            ' The schema table describes the result columns even when Messages has no rows, so an
            ' empty table still reports Enabled correctly.
            Dim oDT As DataTable = oReader.GetSchemaTable
            oReader.Close()

            ' Do we have the enabled column?
            '
            m_bIncludesEnabled = IncludesColumn(oDT, "Enabled")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds the fixed columns that every interface grid shares, each bound by DataPropertyName to a
    ''' field of the select in LoadInterfaces. Column order matters beyond display: frmMessages_Load
    ''' and frmMessages_HandleDestroyed store widths by column index, so inserting or reordering
    ''' columns here shifts which saved width applies to which column.
    ''' </summary>
    Private Sub SetupGridCommon(ByVal dgvControl As DataGridView)
        ' Create the columns that we need
        '
        Dim dgvColumn As DataGridViewTextBoxColumn

        ' Id
        '
        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
        ' Id comes from the identity value returned through the insert command's output parameter,
        ' so it is not edited in the grid.
        dgvColumn.ReadOnly = True
        dgvColumn.Visible = True
        dgvColumn.Name = "Id"
        dgvColumn.HeaderText = "Id"
        dgvColumn.DataPropertyName = "Id"
        dgvControl.Columns.Add(dgvColumn)

        ' ServerId
        '
        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
        dgvColumn.ReadOnly = True
        ' ServerId and RecordType are filled from gnServerId and the grid's Tag by the
        ' default-value code rather than typed by the user; ServerId is hidden and RecordType is
        ' shown read-only.
        dgvColumn.Visible = False
        dgvColumn.Name = "ServerId"
        dgvColumn.HeaderText = "ServerId"
        dgvColumn.DataPropertyName = "ServerId"
        dgvControl.Columns.Add(dgvColumn)

        ' Record Type
        '
        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
        dgvColumn.ReadOnly = True
        dgvColumn.Visible = True
        dgvColumn.Name = "RecordType"
        dgvColumn.HeaderText = "Record Type"
        dgvColumn.DataPropertyName = "RecordType"
        dgvControl.Columns.Add(dgvColumn)

        ' Name
        '
        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
        dgvColumn.Name = "Name"
        dgvColumn.HeaderText = "Name"
        dgvColumn.DataPropertyName = "Name"
        dgvControl.Columns.Add(dgvColumn)

        ' Enabled?
        '
        If m_bIncludesEnabled Then
            ' The Enabled column exists only when the probe found it. Unchecked maps to 0 and
            ' checked to 1, and the indeterminate state also maps to 1, in line with the select's
            ' IsNull(Enabled, 1), which treats a missing value as enabled.
            Dim dgvCheckBoxColumn As New DataGridViewCheckBoxColumn
            dgvCheckBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
            dgvCheckBoxColumn.FalseValue = 0
            dgvCheckBoxColumn.TrueValue = 1
            dgvCheckBoxColumn.IndeterminateValue = 1
            dgvCheckBoxColumn.HeaderText = "Enabled"
            dgvCheckBoxColumn.Name = "Enabled"
            dgvCheckBoxColumn.DataPropertyName = "Enabled"
            dgvControl.Columns.Add(dgvCheckBoxColumn)
        End If

        ' Description
        '
        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
        dgvColumn.Name = "Description"
        dgvColumn.HeaderText = "Description"
        dgvColumn.DataPropertyName = "Description"
        dgvControl.Columns.Add(dgvColumn)

        ' PLC Data Type
        '
        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
        dgvColumn.Name = "PLCDataTypeName"
        dgvColumn.HeaderText = "PLC Data Type"
        dgvColumn.DataPropertyName = "PLCDataTypeName"
        ' Hidden but still bound, so the value generated in dialog mode is kept in the row and
        ' saved.
        dgvColumn.Visible = False
        dgvControl.Columns.Add(dgvColumn)

        ' Inputs Data Size (Bytes)
        '
        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
        dgvColumn.Name = "InputSize"
        dgvColumn.HeaderText = "Input Buffer Size (bytes)"
        dgvColumn.DataPropertyName = "InputSize"
        dgvControl.Columns.Add(dgvColumn)

        ' Output Data Size (Bytes)
        '
        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
        dgvColumn.Name = "OutputSize"
        dgvColumn.HeaderText = "Output Buffer Size (bytes)"
        dgvColumn.DataPropertyName = "OutputSize"
        dgvControl.Columns.Add(dgvColumn)

        ' Input Rate (Ms)
        '
        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
        dgvColumn.Name = "InputRateMs"
        dgvColumn.HeaderText = "Input Rate (RPI) (Ms)"
        dgvColumn.DataPropertyName = "InputRateMs"
        dgvControl.Columns.Add(dgvColumn)

        ' Output Rate (Ms)
        '
        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
        dgvColumn.Name = "OutputRateMs"
        dgvColumn.HeaderText = "Output Rate (RPI) (Ms)"
        dgvColumn.DataPropertyName = "OutputRateMs"
        dgvControl.Columns.Add(dgvColumn)

        ' Input Status Size
        '
        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
        dgvColumn.Name = "InputStatusSize"
        dgvColumn.HeaderText = "Input Status Buffer Size (bytes)"
        dgvColumn.DataPropertyName = "InputStatusSize"
        dgvControl.Columns.Add(dgvColumn)

        ' Output Status Size
        '
        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
        dgvColumn.Name = "OutputStatusSize"
        dgvColumn.HeaderText = "Output Status Buffer Size (bytes)"
        dgvColumn.DataPropertyName = "OutputStatusSize"
        dgvControl.Columns.Add(dgvColumn)

        ' Config Size
        '
        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
        dgvColumn.Name = "ConfigSize"
        dgvColumn.HeaderText = "Config Buffer Size (bytes)"
        dgvColumn.DataPropertyName = "ConfigSize"
        dgvControl.Columns.Add(dgvColumn)

    End Sub

    ''' <summary>
    ''' Saves every grid's column widths under a key built from the interface id and column index;
    ''' for example interface 3, column 5 becomes dgvMessages_3_5, which frmMessages_Load reads
    ''' back. Form position and size are stored only in dialog mode, matching what Load restores.
    ''' </summary>
    Private Sub frmMessages_HandleDestroyed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        Dim x As KeyValuePair(Of Integer, InterfaceClass)
        For Each x In oInterfaces
            For c = 0 To x.Value.dgvGrid.Columns.Count - 1
                SetUserRegistryValue("UHMI\Editor\Messages", "dgvMessages_" & x.Key & "_" & c, x.Value.dgvGrid.Columns(c).Width)
            Next
        Next

        ' Only save these for the dialog.
        '
        If bDialog Then
            SetUserRegistryValue("UHMI\Editor\Messages", "Top", Me.Top)
            SetUserRegistryValue("UHMI\Editor\Messages", "Left", Me.Left)
            SetUserRegistryValue("UHMI\Editor\Messages", "Height", Me.Height)
            SetUserRegistryValue("UHMI\Editor\Messages", "Width", Me.Width)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the adapter's update, delete and insert commands with explicit SQL against
    ''' Messages. Each parameter is tied to the DataTable column of the same name through its source
    ''' column, so DataAdapter.Update reads values from each changed row. All commands share the
    ''' select command's connection. Update and delete find rows by Id alone, and ServerId and
    ''' RecordType are written only on insert.
    ''' </summary>
    Private Sub SetupAdapterCommands(ByVal oSDA As SqlClient.SqlDataAdapter)
        Dim oPrm As SqlParameter
        Dim sCmd As String

        ' Add tweaked Update command since there is a stored procedure problem
        '
        If m_bIncludesEnabled Then
            sCmd = "Update Messages Set Enabled=@Enabled,Name=@Name,Description=@Description,PLCDataTypeName=@PLCDataTypeName,ControllerId=@ControllerId,InputSize=@InputSize,OutputSize=@OutputSize,InputRateMs=@InputRateMs,OutputRateMs=@OutputRateMs,InputStatusSize=@InputStatusSize,OutputStatusSize=@OutputStatusSize,ConfigSize=@ConfigSize,Info=@Info Where Id=@Id"
            oSDA.UpdateCommand = New SqlClient.SqlCommand(sCmd, oSDA.SelectCommand.Connection)
            oSDA.UpdateCommand.Parameters.Add("@Enabled", SqlDbType.Bit, 0, "Enabled")
            oSDA.UpdateCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
            oSDA.UpdateCommand.Parameters.Add("@Description", SqlDbType.VarChar, 0, "Description")
            oSDA.UpdateCommand.Parameters.Add("@PLCDataTypeName", SqlDbType.VarChar, 0, "PLCDataTypeName")
            oSDA.UpdateCommand.Parameters.Add("@ControllerId", SqlDbType.Int, 0, "ControllerId")
            oSDA.UpdateCommand.Parameters.Add("@InputSize", SqlDbType.Int, 0, "InputSize")
            oSDA.UpdateCommand.Parameters.Add("@OutputSize", SqlDbType.Int, 0, "OutputSize")
            oSDA.UpdateCommand.Parameters.Add("@InputRateMs", SqlDbType.Real, 0, "InputRateMs")
            oSDA.UpdateCommand.Parameters.Add("@OutputRateMs", SqlDbType.Real, 0, "OutputRateMs")
            oSDA.UpdateCommand.Parameters.Add("@InputStatusSize", SqlDbType.Int, 0, "InputStatusSize")
            oSDA.UpdateCommand.Parameters.Add("@OutputStatusSize", SqlDbType.Int, 0, "OutputStatusSize")
            oSDA.UpdateCommand.Parameters.Add("@ConfigSize", SqlDbType.Int, 0, "ConfigSize")
            ' @Info carries the packed byte array built by dgvGeneric_RowValidated or ValidateRow.
            oSDA.UpdateCommand.Parameters.Add("@Info", SqlDbType.VarBinary, 0, "Info")
            oSDA.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        Else
            sCmd = "Update Messages Set Name=@Name,Description=@Description,PLCDataTypeName=@PLCDataTypeName,ControllerId=@ControllerId,InputSize=@InputSize,OutputSize=@OutputSize,InputRateMs=@InputRateMs,OutputRateMs=@OutputRateMs,InputStatusSize=@InputStatusSize,OutputStatusSize=@OutputStatusSize,ConfigSize=@ConfigSize,Info=@Info Where Id=@Id"
            oSDA.UpdateCommand = New SqlClient.SqlCommand(sCmd, oSDA.SelectCommand.Connection)
            oSDA.UpdateCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
            oSDA.UpdateCommand.Parameters.Add("@Description", SqlDbType.VarChar, 0, "Description")
            oSDA.UpdateCommand.Parameters.Add("@PLCDataTypeName", SqlDbType.VarChar, 0, "PLCDataTypeName")
            oSDA.UpdateCommand.Parameters.Add("@ControllerId", SqlDbType.Int, 0, "ControllerId")
            oSDA.UpdateCommand.Parameters.Add("@InputSize", SqlDbType.Int, 0, "InputSize")
            oSDA.UpdateCommand.Parameters.Add("@OutputSize", SqlDbType.Int, 0, "OutputSize")
            oSDA.UpdateCommand.Parameters.Add("@InputRateMs", SqlDbType.Real, 0, "InputRateMs")
            oSDA.UpdateCommand.Parameters.Add("@OutputRateMs", SqlDbType.Real, 0, "OutputRateMs")
            oSDA.UpdateCommand.Parameters.Add("@InputStatusSize", SqlDbType.Int, 0, "InputStatusSize")
            oSDA.UpdateCommand.Parameters.Add("@OutputStatusSize", SqlDbType.Int, 0, "OutputStatusSize")
            oSDA.UpdateCommand.Parameters.Add("@ConfigSize", SqlDbType.Int, 0, "ConfigSize")
            oSDA.UpdateCommand.Parameters.Add("@Info", SqlDbType.VarBinary, 0, "Info")
            oSDA.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        End If

        ' Add tweaked Delete command
        '
        sCmd = "Delete Messages Where Id=@Id"
        oSDA.DeleteCommand = New SqlClient.SqlCommand(sCmd, oSDA.SelectCommand.Connection)
        oSDA.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        ' Add tweaked insert command
        '
        If m_bIncludesEnabled Then
            sCmd = "Insert Messages (Enabled,ServerId,RecordType,Name,Description,PLCDataTypeName,ControllerId,InputSize,OutputSize,InputRateMs,OutputRateMs,InputStatusSize,OutputStatusSize,ConfigSize,Info) Values (@Enabled,@ServerId,@RecordType,@Name,@Description,@PLCDataTypeName,@ControllerId,@InputSize,@OutputSize,@InputRateMs,@OutputRateMs,@InputStatusSize,@OutputStatusSize,@ConfigSize,@Info)"
            ' Select @Id=SCOPE_IDENTITY() returns the identity generated by this insert in the
            ' same scope. Because @Id is marked Output and mapped to the Id source column, the
            ' adapter writes the new key back into the inserted DataRow, so later updates and
            ' deletes of that row can find it by Id.
            sCmd &= "; Select @Id=SCOPE_IDENTITY();"
            oSDA.InsertCommand = New SqlClient.SqlCommand(sCmd, oSDA.SelectCommand.Connection)
            oSDA.InsertCommand.Parameters.Add("@Enabled", SqlDbType.Bit, 0, "Enabled")
            oSDA.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
            oSDA.InsertCommand.Parameters.Add("@RecordType", SqlDbType.Int, 0, "RecordType")
            oSDA.InsertCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
            oSDA.InsertCommand.Parameters.Add("@Description", SqlDbType.VarChar, 0, "Description")
            oSDA.InsertCommand.Parameters.Add("@PLCDataTypeName", SqlDbType.VarChar, 0, "PLCDataTypeName")
            oSDA.InsertCommand.Parameters.Add("@ControllerId", SqlDbType.Int, 0, "ControllerId")
            oSDA.InsertCommand.Parameters.Add("@InputSize", SqlDbType.Int, 0, "InputSize")
            oSDA.InsertCommand.Parameters.Add("@OutputSize", SqlDbType.Int, 0, "OutputSize")
            oSDA.InsertCommand.Parameters.Add("@InputRateMs", SqlDbType.Real, 0, "InputRateMs")
            oSDA.InsertCommand.Parameters.Add("@OutputRateMs", SqlDbType.Real, 0, "OutputRateMs")
            oSDA.InsertCommand.Parameters.Add("@InputStatusSize", SqlDbType.Int, 0, "InputStatusSize")
            oSDA.InsertCommand.Parameters.Add("@OutputStatusSize", SqlDbType.Int, 0, "OutputStatusSize")
            oSDA.InsertCommand.Parameters.Add("@ConfigSize", SqlDbType.Int, 0, "ConfigSize")
            oSDA.InsertCommand.Parameters.Add("@Info", SqlDbType.VarBinary, 0, "Info")
            oPrm = oSDA.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
            oPrm.Direction = ParameterDirection.Output
        Else
            sCmd = "Insert Messages (ServerId,RecordType,Name,Description,PLCDataTypeName,ControllerId,InputSize,OutputSize,InputRateMs,OutputRateMs,InputStatusSize,OutputStatusSize,ConfigSize,Info) Values (@ServerId,@RecordType,@Name,@Description,@PLCDataTypeName,@ControllerId,@InputSize,@OutputSize,@InputRateMs,@OutputRateMs,@InputStatusSize,@OutputStatusSize,@ConfigSize,@Info)"
            sCmd &= "; Select @Id=SCOPE_IDENTITY();"
            oSDA.InsertCommand = New SqlClient.SqlCommand(sCmd, oSDA.SelectCommand.Connection)
            oSDA.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
            oSDA.InsertCommand.Parameters.Add("@RecordType", SqlDbType.Int, 0, "RecordType")
            oSDA.InsertCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
            oSDA.InsertCommand.Parameters.Add("@Description", SqlDbType.VarChar, 0, "Description")
            oSDA.InsertCommand.Parameters.Add("@PLCDataTypeName", SqlDbType.VarChar, 0, "PLCDataTypeName")
            oSDA.InsertCommand.Parameters.Add("@ControllerId", SqlDbType.Int, 0, "ControllerId")
            oSDA.InsertCommand.Parameters.Add("@InputSize", SqlDbType.Int, 0, "InputSize")
            oSDA.InsertCommand.Parameters.Add("@OutputSize", SqlDbType.Int, 0, "OutputSize")
            oSDA.InsertCommand.Parameters.Add("@InputRateMs", SqlDbType.Real, 0, "InputRateMs")
            oSDA.InsertCommand.Parameters.Add("@OutputRateMs", SqlDbType.Real, 0, "OutputRateMs")
            oSDA.InsertCommand.Parameters.Add("@InputStatusSize", SqlDbType.Int, 0, "InputStatusSize")
            oSDA.InsertCommand.Parameters.Add("@OutputStatusSize", SqlDbType.Int, 0, "OutputStatusSize")
            oSDA.InsertCommand.Parameters.Add("@ConfigSize", SqlDbType.Int, 0, "ConfigSize")
            oSDA.InsertCommand.Parameters.Add("@Info", SqlDbType.VarBinary, 0, "Info")
            oPrm = oSDA.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
            oPrm.Direction = ParameterDirection.Output
        End If
    End Sub

    ''' <summary>
    ''' Decodes one field of the row's Info byte array at nOffset according to the item node's Type,
    ''' and returns it as a String that the caller stores into the typed column. Numeric types use
    ''' BitConverter, which reads in the machine's byte order, the same order GetBytes uses when
    ''' packing on save. A Type that matches no case returns an empty string, and any exception,
    ''' such as an offset beyond the array, yields "0".
    ''' </summary>
    Private Function ExtractValueFromVarBin(ByVal oDataRow As DataRow, ByVal oXMLNode As Xml.XmlNode, ByVal nOffset As Integer) As Object
        Dim sType As String = oXMLNode.Attributes("Type").Value
        ' Bytes is used only for strings; the numeric cases read the fixed width of their type.
        Dim nBytes As Integer = oXMLNode.Attributes("Bytes").Value
        Dim oResult As String = ""

        Try
            Select Case Trim(UCase(sType))
                ' BYTE reads a single byte whatever the node's Bytes value; the caller still
                ' advances the offset by Bytes.
                Case "BYTE" : oResult = oDataRow("Info")(nOffset)
                Case "SHORT" : oResult = BitConverter.ToInt16(oDataRow("Info"), nOffset)
                Case "USHORT" : oResult = BitConverter.ToUInt16(oDataRow("Info"), nOffset)
                Case "LONG" : oResult = BitConverter.ToInt32(oDataRow("Info"), nOffset)
                Case "SINGLE" : oResult = BitConverter.ToSingle(oDataRow("Info"), nOffset)
                Case "DOUBLE" : oResult = BitConverter.ToDouble(oDataRow("Info"), nOffset)
                Case "STRING"
                    ' Strings are stored one byte at a time.  So get as many as we want and then convert them.
                    '
                    For item = nOffset To nOffset + nBytes - 1
                        If oDataRow("Info")(item) = 0 Then
                            Exit For
                        End If
                        oResult = oResult.ToString & Chr(oDataRow("Info")(item))
                    Next
                    oResult = oResult
            End Select
        Catch ex As Exception
            oResult = "0"
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Builds all per-interface state from Interfaces.xml in the executable's directory. Each child
    ''' of the first Interfaces element is one interface: its Type attribute gives the id and its
    ''' element name the display name. For each one, the Messages rows of that RecordType and the
    ''' current server are loaded, a grid column and a DataTable column are added for every item
    ''' node, each non-null Info blob is decoded into those columns, and the grid is bound, added
    ''' hidden to the form and listed in cboMessageType. Any exception ends the loop and shows a
    ''' message; interfaces loaded so far remain.
    ''' </summary>
    Private Sub LoadInterfaces()
        ' CodeBase is a URI, so it is turned into a local file path before the directory is taken.
        Dim sAppPath As String = System.IO.Path.GetDirectoryName(New System.Uri(System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase).LocalPath)

        ' Save Interface XML to Class
        '
        sInterfaceXML = sAppPath & "\Interfaces.xml"

        ' Clear the combobox
        '
        cboMessageType.Items.Clear()
        Try

            ' Now... walk the tree and build the interfaces list
            '
            Dim msNode As XmlNode
            Dim oInterfacesDoc As New XmlDocument
            oInterfacesDoc.Load(Me.sInterfaceXML)

            ' Get a list of interfaces from the XML file.  This file is used to compute the lengths of the different objects/interfaces.
            '
            Dim oInterfacesList As XmlNodeList = oInterfacesDoc.GetElementsByTagName("Interfaces")

            ' Only the first Interfaces element is used; if there is none, indexing it throws and
            ' the catch reports the error.
            For Each msNode In oInterfacesList(0).ChildNodes

                ' Dimension an interface class to store data about this interface.
                '
                Dim oInterface As New InterfaceClass

                ' To find the correct interface, we match up the Type attribute in the XML with the record types in the Interfaces table.
                '
                oInterface.nId = msNode.Attributes("Type").Value

                ' Keep track of each interface class in a dictionary.
                '
                oInterfaces.Add(oInterface.nId, oInterface)

                ' Record the name
                '
                oInterface.sName = msNode.Name

                ' This needs to be a different XDG for each tab
                '
                Dim dgvGrid As New DataGridView
                Dim oBindingSource As New BindingSourcePlusTag
                Dim oDataSet As New DataSet
                Dim oXMLItemList As XmlNodeList
                Dim sSQL As String = ""

                ' The rows are filtered by this interface's record type and the global server id.
                ' The column list must match the parameters built in SetupAdapterCommands.
                If m_bIncludesEnabled Then
                    sSQL = "Select IsNull(Enabled, 1) As Enabled,Id,RecordType,ServerId,ControllerId,Name,Description,PLCDataTypeName,InputSize,OutputSize,InputRateMs,OutputRateMs,InputStatusSize,OutputStatusSize,ConfigSize,Info From Messages Where RecordType=" & oInterface.nId & " And ServerId=" & gnServerId
                Else
                    sSQL = "Select Id,RecordType,ServerId,ControllerId,Name,Description,PLCDataTypeName,InputSize,OutputSize,InputRateMs,OutputRateMs,InputStatusSize,OutputStatusSize,ConfigSize,Info From Messages Where RecordType=" & oInterface.nId & " And ServerId=" & gnServerId
                End If
                Dim oSDA As New SqlClient.SqlDataAdapter(sSQL, gsConnectionString)

                ' The commands are attached before Fill; Fill itself uses only the select command,
                ' and the others are used later by Update.
                SetupAdapterCommands(oSDA)

                ' The DataTable is named with the id as a string; every later lookup uses
                ' CStr(nId), or the id as DataMember, to reach this same table.
                oSDA.Fill(oDataSet, CStr(oInterface.nId))
                ' All grids share one set of handlers, and each handler finds its interface
                ' through the sender's Tag, which is set further below.
                AddHandler dgvGrid.DefaultValuesNeeded, AddressOf dgvGeneric_DefaultValuesNeeded
                AddHandler dgvGrid.RowValidated, AddressOf dgvGeneric_RowValidated
                AddHandler dgvGrid.UserDeletedRow, AddressOf dgvGeneric_UserDeletedRow
                AddHandler dgvGrid.DataError, AddressOf dgvGeneric_DataError
                AddHandler oBindingSource.ListChanged, AddressOf oGeneric_ListChanged
                AddHandler dgvGrid.UserDeletingRow, AddressOf dgvGeneric_UserDeletingRow

                With oInterface
                    .dgvGrid = dgvGrid
                    .oBindingSource = oBindingSource
                    .oDataSet = oDataSet
                    .oSqlDataAdapter = oSDA
                End With

                ' Grids start hidden, and cboMessageType_SelectedIndexChanged shows only the
                ' selected one. The top of 37 is the same offset frmMessages_Resize subtracts when
                ' sizing the height.
                dgvGrid.Visible = False
                dgvGrid.Top = 37
                dgvGrid.Left = 11
                ' Automatic column generation is off, so only columns created explicitly here and
                ' in SetupGridCommon appear, in the order they are added.
                dgvGrid.AutoGenerateColumns = False
                dgvGrid.MultiSelect = False


                SetupGridCommon(dgvGrid)

                ' PLCController
                '
                If oInterface.nId = MessageTypeEnum.Output Then
                    Dim oDSController As New DataSet
                    Dim oCC As DataGridViewComboBoxColumn

                    oDSController = GetDataSet("Select Distinct C.*,C.Name + ' - ' + C.IPAddress + ' <--> ' + C.PLCModuleIPAddress As NameIP From Controllers C Where C.ServerId=" & gnServerId, "Controllers", gsConnectionString)

                    oCC = New Windows.Forms.DataGridViewComboBoxColumn
                    oCC.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    oCC.DataSource = oDSController.Tables("Controllers")
                    oCC.DisplayMember = "NameIP"
                    oCC.ValueMember = "Id"
                    oCC.Name = "ControllerId"
                    oCC.HeaderText = "Controller"
                    oCC.DataPropertyName = "ControllerId"
                    oCC.Visible = False
                    dgvGrid.Columns.Add(oCC)

                End If

                oXMLItemList = msNode.ChildNodes

                ' Make sure the interface's XMLItemList is set so that we can use it later.
                '
                oInterface.oXMLItemList = oXMLItemList

                ' Now find each node on this interface so we can create a column in the data grid view.
                '
                For Each msNodeItem As XmlNode In oXMLItemList

                    ' For Output, the items captioned Produced Parameters and Consumed Parameters
                    ' get a dropdown limited to three named choices instead of free text; every
                    ' other item gets a text column.
                    If oInterface.nId = MessageTypeEnum.Output And (msNodeItem.Attributes("Caption").Value = "Produced Parameters" Or msNodeItem.Attributes("Caption").Value = "Consumed Parameters") Then

                        ' Connection Parameters
                        Dim dsCP As New DataSet
                        Dim dtCP As New DataTable("Parms")
                        Dim drCPNew As DataRow

                        dtCP.Columns.Add("Name", GetType(String))
                        dtCP.Columns.Add("Id", GetType(Int32))
                        dsCP.Tables.Add(dtCP)

                        ' Each choice stores the integer in Id. The grid writes that number into
                        ' the bound DataTable column, and it is then packed into Info like any
                        ' other field.
                        drCPNew = dsCP.Tables("Parms").NewRow
                        drCPNew("Name") = "Auto"
                        drCPNew("Id") = 0
                        dsCP.Tables("Parms").Rows.Add(drCPNew)

                        drCPNew = dsCP.Tables("Parms").NewRow
                        drCPNew("Name") = "Multicast"
                        drCPNew("Id") = &H2800
                        dsCP.Tables("Parms").Rows.Add(drCPNew)

                        drCPNew = dsCP.Tables("Parms").NewRow
                        drCPNew("Name") = "Unicast"
                        drCPNew("Id") = &H4800
                        dsCP.Tables("Parms").Rows.Add(drCPNew)

                        Dim oCBC As New DataGridViewComboBoxColumn()

                        oCBC.SortMode = DataGridViewColumnSortMode.Automatic
                        oCBC.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                        oCBC.DataSource = dsCP.Tables("Parms")
                        oCBC.DisplayMember = "Name"
                        oCBC.ValueMember = "Id"
                        oCBC.ReadOnly = False
                        ' Show is converted with CType to Boolean, so it must be text such as True
                        ' or False; a value that cannot be parsed throws and ends loading.
                        oCBC.Visible = CType(msNodeItem.Attributes("Show").Value, Boolean)
                        oCBC.Name = msNodeItem.Attributes("Caption").Value
                        oCBC.HeaderText = msNodeItem.Attributes("Caption").Value
                        oCBC.DataPropertyName = (msNodeItem.Attributes("Caption").Value)

                        dgvGrid.Columns.Add(oCBC)

                        ' Make sure this column gets added to the datagrid
                        '
                        Dim oColumn As New DataColumn(msNodeItem.Attributes("Caption").Value)
                        Select Case Trim(UCase(msNodeItem.Attributes("Type").Value))
                            Case "STRING" : oColumn.DataType = Type.GetType("System.String")
                            Case "LONG" : oColumn.DataType = Type.GetType("System.Int32")
                            Case Else : oColumn.DataType = Type.GetType("System.Double")
                        End Select
                        oDataSet.Tables(CStr(oInterface.nId)).Columns.Add(oColumn)
                    Else

                        Dim dgvColumn As DataGridViewTextBoxColumn
                        dgvColumn = New Windows.Forms.DataGridViewTextBoxColumn
                        dgvColumn.ReadOnly = False
                        dgvColumn.Visible = CType(msNodeItem.Attributes("Show").Value, Boolean)
                        dgvColumn.Name = msNodeItem.Attributes("Caption").Value
                        dgvColumn.HeaderText = msNodeItem.Attributes("Caption").Value
                        dgvColumn.DataPropertyName = (msNodeItem.Attributes("Caption").Value)
                        dgvGrid.Columns.Add(dgvColumn)

                        ' Make sure this column gets added to the datagrid
                        '
                        Dim oColumn As New DataColumn(msNodeItem.Attributes("Caption").Value)
                        ' For text columns, every type except STRING, LONG included, is held as
                        ' Double; packing on save converts it back to the item's own type.
                        Select Case Trim(UCase(msNodeItem.Attributes("Type").Value))
                            Case "STRING" : oColumn.DataType = Type.GetType("System.String")
                            Case Else : oColumn.DataType = Type.GetType("System.Double")
                        End Select
                        oDataSet.Tables(CStr(oInterface.nId)).Columns.Add(oColumn)
                    End If
                Next

                ' Add a column for info
                '
                For Each oDataRow As DataRow In oDataSet.Tables(CStr(oInterface.nId)).Rows

                    ' We want to reconstruct the value of the blob.
                    '

                    If Not IsDBNull(oDataRow("Info")) Then

                        ' We're going to loop through all nodes... extracting values and populating
                        ' the columns we just created above.
                        '
                        Dim nOffset As Integer = 0
                        For Each msNodeItem As XmlNode In oXMLItemList

                            ' The value is a string
                            '
                            oDataRow(msNodeItem.Attributes("Caption").Value) = ExtractValueFromVarBin(oDataRow, msNodeItem, nOffset)
                            Dim nBytes As Integer = msNodeItem.Attributes("Bytes").Value
                            nOffset += nBytes

                        Next
                    End If
                Next

                ' Add the datagridview to our tabcontrol
                '
                Dim dgvColumn2 As DataGridViewTextBoxColumn
                ' Info is shown read-only as the last grid column, after all item columns.
                dgvColumn2 = New Windows.Forms.DataGridViewTextBoxColumn
                dgvColumn2.ReadOnly = True
                dgvColumn2.Visible = True
                dgvColumn2.Name = "Info"
                dgvColumn2.HeaderText = "Info"
                dgvColumn2.DataPropertyName = "Info"
                dgvGrid.Columns.Add(dgvColumn2)

                ' Connect the bindingsource to the dataset table
                '
                oBindingSource.Tag = oInterface.nId
                dgvGrid.Tag = oInterface.nId
                oBindingSource.DataSource = oDataSet
                oBindingSource.DataMember = oInterface.nId
                dgvGrid.DataSource = oBindingSource

                ' Add this XDG to our tab page
                '
                Me.Controls.Add(dgvGrid)

                ' Collect the viewnames and interface so we can populate the combobox
                '
                cboMessageType.Items.Add(New ValueIdComboBoxItem(oInterface.nId, oInterface.sName))

            Next
            ' Selecting the first item raises SelectedIndexChanged, which makes that interface's
            ' grid visible.
            If cboMessageType.Items.Count > 0 Then
                cboMessageType.SelectedIndex = 0
            End If
        Catch ex As Exception
            Dim sMsg As String = "Error Reading UHMI Interface Configuration (" & Me.sInterfaceXML & "\Interfaces.xml): " & ex.GetType().ToString() & "; Source: " & ex.Source & vbCr & ex.Message
            MsgBox(sMsg, MsgBoxStyle.Exclamation, "UHMI Configuration Error [LoadInterfaces]")
            Return
        End Try

    End Sub

    ''' <summary>
    ''' Selects the first combo item whose ValueIdComboBoxItem Id equals nId, and leaves the
    ''' selection unchanged when none matches. Every item must be a ValueIdComboBoxItem, or the cast
    ''' throws.
    ''' </summary>
    Public Sub SetSelectedIndex(ByVal cboControl As ComboBox, ByVal nId As Integer)
        Dim x As Integer

        ' Find the corresponding state and select it...
        '
        For x = 0 To cboControl.Items.Count - 1
            If nId = CType(cboControl.Items(x), ValueIdComboBoxItem).Id Then
                cboControl.SelectedIndex = x
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Order matters: the Enabled probe must run before LoadInterfaces because the SQL and columns
    ''' depend on it, and saved widths can be applied only after the grids exist. In dialog mode it
    ''' restores the form bounds, selects the Output grid, and adds a new default row to the Output
    ''' table and selects it.
    ''' </summary>
    Private Sub frmMessages_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' Are we enabled?
        '
        ProbeEnabledColumn()

        ' Load up the interfaces
        '
        LoadInterfaces()

        ' Get the column widths
        '
        For Each x As KeyValuePair(Of Integer, InterfaceClass) In oInterfaces
            For c = 0 To x.Value.dgvGrid.Columns.Count - 1
                ' The current width is passed as the fallback, so a missing registry value leaves
                ' the width unchanged.
                x.Value.dgvGrid.Columns(c).Width = CType(GetUserRegistryValue("UHMI\Editor\Messages", "dgvMessages_" & x.Key & "_" & c, x.Value.dgvGrid.Columns(c).Width, False), Integer)
            Next
        Next

        ' Only save these for the dialog.
        '
        If bDialog Then
            Me.Top = GetUserRegistryValue("UHMI\Editor\Messages", "Top", 5, False)
            Me.Left = GetUserRegistryValue("UHMI\Editor\Messages", "Left", 5, False)
            ' The fallback size is the working area of the screen at point (5,5) minus 10 pixels;
            ' for example, a 1920 by 1040 working area gives 1910 wide and 1030 high at position
            ' 5, 5.
            Me.Height = GetUserRegistryValue("UHMI\Editor\Messages", "Height", Screen.GetWorkingArea(New Point(5, 5)).Height - 10, False)
            Me.Width = GetUserRegistryValue("UHMI\Editor\Messages", "Width", Screen.GetWorkingArea(New Point(5, 5)).Width - 10, False)

            FixLeftTop(Me)

            ' Set Message Type to OUTPUT (2)
            '
            SetSelectedIndex(cboMessageType, MessageTypeEnum.Output)

            For Each MyInterface In oInterfaces

                If MyInterface.Key = MessageTypeEnum.Output Then

                    ' After doing the SetSelectIndex, create a new row for the output message
                    '
                    Dim oRow As DataRow = MyInterface.Value.oDataSet.Tables(CStr(MyInterface.Key)).NewRow()

                    GetDefaultValues(oRow, MessageTypeEnum.Output)

                    MyInterface.Value.oDataSet.Tables(CStr(MyInterface.Key)).Rows.Add(oRow)

                    MyInterface.Value.dgvGrid.ClearSelection()
                    ' The grid index is the table's row count minus one, which relies on the grid
                    ' listing the table's rows in table order.
                    MyInterface.Value.dgvGrid.Rows(MyInterface.Value.oDataSet.Tables(CStr(MyInterface.Key)).Rows.Count - 1).Selected = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Counts Output-type messages on this server in the requested direction: with bWritable it
    ''' counts rows whose OutputSize is above 0, otherwise rows whose InputSize is above 0. It
    ''' numbers generated names; for example, three existing writable messages make the next one
    ''' from_uhmi_4. Once obtained, the reader is closed in the Finally block, even if Read or the
    ''' conversion throws.
    ''' </summary>
    Private Function GetMessageCount(ByVal bWritable As Boolean) As Integer
        Dim oReader As SqlClient.SqlDataReader
        Dim sInSize As String = ""

        If bWritable Then
            sInSize = "OutputSize > 0"
        Else
            sInSize = "InputSize > 0"
        End If

        sInSize = sInSize & " And RecordType = " & MessageTypeEnum.Output & " And ServerId = " & gnServerId

        ' Count the messages of this direction already defined for this server
        '
        oReader = ADOSupport.ExecuteSQLWithReturn("Select Count(*) From Messages Where " & sInSize, gsConnectionString, 30)

        Try
            If oReader.Read Then
                Return oReader(0)
            End If
        Finally
            oReader.Close()
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Fills a new DataRow with the same defaults that dgvGeneric_DefaultValuesNeeded writes into a
    ''' new grid row, so the two must be changed together. oDataGridViewTag is the interface id.
    ''' Outside dialog mode a row gets InputSize 500 and InputRateMs 10 with both output values 0;
    ''' in dialog mode a writable message moves these values to the output side. Item defaults come
    ''' from the XML Default attribute.
    ''' </summary>
    Private Sub GetDefaultValues(ByVal oDataRow As DataRow, ByVal oDataGridViewTag As Object)
        Dim oInterface As InterfaceClass = oInterfaces.Item(oDataGridViewTag)

        oDataRow("ServerId") = gnServerId
        oDataRow("RecordType") = oDataGridViewTag
        oDataRow("InputSize") = IIf(bDialog, IIf(bWritableMessage, 0, 500), 500)
        oDataRow("OutputSize") = IIf(bDialog, IIf(bWritableMessage, 500, 0), 0)
        oDataRow("InputRateMs") = IIf(bDialog, IIf(bWritableMessage, 0, 10), 10)
        oDataRow("OutputRateMs") = IIf(bDialog, IIf(bWritableMessage, 10, 0), 0)
        oDataRow("InputStatusSize") = 0
        oDataRow("OutputStatusSize") = 0
        oDataRow("ConfigSize") = 0
        If m_bIncludesEnabled Then
            oDataRow("Enabled") = 1
        End If

        For Each msNodeItem As XmlNode In oInterface.oXMLItemList
            If Not msNodeItem.Attributes("Default") Is Nothing Then
                Select Case Trim(UCase(msNodeItem.Attributes("Type").Value))
                    Case "STRING"
                        oDataRow(msNodeItem.Attributes("Caption").Value) = msNodeItem.Attributes("Default").Value
                    Case Else
                        ' Val reads the leading numeric part and gives 0 for text that does not
                        ' start with a number; for example, "12abc" becomes 12.
                        oDataRow(msNodeItem.Attributes("Caption").Value) = Val(msNodeItem.Attributes("Default").Value)
                End Select
            End If
        Next

        ' Generated names apply only to the Output interface in dialog mode, and they require the
        ' Output XML to define an item captioned Symbol Name, since that column is written by
        ' caption.
        If bDialog And oDataGridViewTag = MessageTypeEnum.Output Then
            ' The number is one more than the matching messages already stored in the database.
            Dim nCount As Integer = GetMessageCount(bWritableMessage) + 1
            Dim sName As String

            If bWritableMessage Then
                sName = "from_uhmi_" & nCount
            Else
                sName = "to_uhmi_" & nCount
            End If
            oDataRow("Name") = sName
            oDataRow("Symbol Name") = sName & "_tag"
            oDataRow("PLCDataTypeName") = "udt_" & sName
            oDataRow("Description") = "This message was generated by the UHMI Tag Editor."
            ' -1 means no controller was found for the name given to the dialog constructor, so
            ' ControllerId stays unset.
            If Not nDefaultControllerId = -1 Then
                oDataRow("ControllerId") = nDefaultControllerId
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs when the user starts a new row in a grid and writes defaults into the row's cells,
    ''' which reach the DataTable only when the row is committed. Cells are addressed by name, so
    ''' each named column must exist in the grid: Enabled is guarded by m_bIncludesEnabled,
    ''' ControllerId by the Output check, and the Symbol Name cell must come from the Output XML.
    ''' </summary>
    Private Sub dgvGeneric_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs)
        Dim dgvGrid As DataGridView = CType(sender, DataGridView)
        Dim oInterface As InterfaceClass = oInterfaces.Item(CType(dgvGrid.Tag, Integer))

        e.Row.Cells("ServerId").Value = gnServerId
        ' The Tag holds the interface id, which is the RecordType stored for every row of this
        ' grid.
        e.Row.Cells("RecordType").Value = dgvGrid.Tag
        e.Row.Cells("InputSize").Value = IIf(bDialog, IIf(bWritableMessage, 0, 500), 500)
        e.Row.Cells("OutputSize").Value = IIf(bDialog, IIf(bWritableMessage, 500, 0), 0)
        e.Row.Cells("InputRateMs").Value = IIf(bDialog, IIf(bWritableMessage, 0, 10), 10)
        e.Row.Cells("OutputRateMs").Value = IIf(bDialog, IIf(bWritableMessage, 10, 0), 0)
        e.Row.Cells("InputStatusSize").Value = 0
        e.Row.Cells("OutputStatusSize").Value = 0
        e.Row.Cells("ConfigSize").Value = 0
        If m_bIncludesEnabled Then
            e.Row.Cells("Enabled").Value = 1
        End If

        For Each msNodeItem As XmlNode In oInterface.oXMLItemList
            If Not msNodeItem.Attributes("Default") Is Nothing Then
                Select Case Trim(UCase(msNodeItem.Attributes("Type").Value))
                    Case "STRING"
                        e.Row.Cells(msNodeItem.Attributes("Caption").Value).Value = msNodeItem.Attributes("Default").Value
                    Case Else
                        e.Row.Cells(msNodeItem.Attributes("Caption").Value).Value = Val(msNodeItem.Attributes("Default").Value)
                End Select
            End If
        Next

        If bDialog And dgvGrid.Tag = MessageTypeEnum.Output Then
            Dim nCount As Integer = GetMessageCount(bWritableMessage) + 1
            Dim sName As String

            If bWritableMessage Then
                sName = "from_uhmi_" & nCount
            Else
                sName = "to_uhmi_" & nCount
            End If
            e.Row.Cells("Name").Value = sName
            e.Row.Cells("Symbol Name").Value = sName & "_tag"
            e.Row.Cells("PLCDataTypeName").Value = "udt_" & sName
            e.Row.Cells("Description").Value = "This message was generated by the UHMI Tag Editor."
            If Not nDefaultControllerId = -1 Then
                e.Row.Cells("ControllerId").Value = nDefaultControllerId
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compares the lengths first, then byte by byte, returning False at the first difference; it
    ''' stops Info from being reassigned when repacking produced identical bytes. Both arrays must
    ''' be non-null.
    ''' </summary>
    Private Function ByteArraysEqual(ByVal oIn As Byte(), ByVal oIn2 As Byte())
        If oIn.Length <> oIn2.Length Then
            Return False
        End If
        For item = 0 To oIn.Length - 1
            If oIn(item) <> oIn2(item) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Runs after a row has been validated and loses focus. It repacks the row's item cells into a
    ''' fresh Info array laid out by the XML items and stores it only if it differs from the current
    ''' Info. Then, if ListChanged has flagged pending changes, it sends the whole interface table
    ''' through the adapter and accepts the changes. Rows without a bound DataRowView, such as the
    ''' empty new-row placeholder, are skipped.
    ''' </summary>
    Private Sub dgvGeneric_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim dgvGrid As DataGridView = CType(sender, DataGridView)
        Dim oInterface As InterfaceClass = oInterfaces.Item(CType(dgvGrid.Tag, Integer))
        Dim oDataRow As System.Data.DataRow
        Dim oRowView As DataRowView
        Dim oDataGridViewRow As DataGridViewRow = oInterface.dgvGrid.Rows(e.RowIndex)

        ' Extract the row from the DGVRowEventArgs
        '
        oRowView = oDataGridViewRow.DataBoundItem
        If oRowView Is Nothing Then
            Exit Sub
        End If

        oDataRow = oRowView.Row
        If oDataRow Is Nothing Then
            Exit Sub
        End If

        ' Get the info blob sized by walking through all the XML Nodes
        '
        Dim nSize As Integer = 0
        For Each oNode As XmlNode In oInterface.oXMLItemList
            nSize += oNode.Attributes("Bytes").Value
        Next

        ' Create a blank info blob (don't care too much)
        '
        Dim nInfo() As Byte = New Byte(0) {}

        ' Now populate the byte array.
        '
        Dim nOffset As Integer = 0
        If nSize > 0 Then

            ' Dimension our default info
            '
            ReDim nInfo(0 To nSize - 1)

            ' ... determine the size of the info blob
            '
            For Each msNodeItem As XmlNode In oInterface.oXMLItemList

                ' Assign variables for loops and stuff below
                '
                Dim sType As String = msNodeItem.Attributes("Type").Value
                Dim nItemSize As Integer = msNodeItem.Attributes("Bytes").Value

                ' Now create the array
                '
                Select Case Trim(UCase(sType))
                    ' Each numeric case converts the cell through an ADOSupport helper and copies
                    ' nItemSize bytes of BitConverter output at the offset. If Bytes is smaller
                    ' than the value's width, only the first nItemSize bytes are kept; if the
                    ' conversion fails or Bytes exceeds the width, the exception is swallowed and
                    ' those bytes stay 0.
                    Case "BYTE"
                        Try
                            Dim bVal As Byte = ADOSupport.GetCleanByteValue(oDataGridViewRow.Cells(msNodeItem.Attributes("Caption").Value).Value)
                            nInfo(nOffset) = bVal
                        Catch ex As Exception
                        End Try

                    Case "SHORT"
                        Try

                            Dim nVal16 As Int16 = ADOSupport.GetCleanShortValue(oDataGridViewRow.Cells(msNodeItem.Attributes("Caption").Value).Value)
                            Array.Copy(BitConverter.GetBytes(nVal16), 0, nInfo, nOffset, nItemSize)
                        Catch ex As Exception
                        End Try

                    Case "USHORT"
                        Try
                            Dim nVal16 As UInt16 = ADOSupport.GetCleanUShortValue(oDataGridViewRow.Cells(msNodeItem.Attributes("Caption").Value).Value)
                            Array.Copy(BitConverter.GetBytes(nVal16), 0, nInfo, nOffset, nItemSize)
                        Catch ex As Exception
                        End Try

                    Case "LONG"
                        Try
                            Dim nVal32 As Int32 = ADOSupport.GetCleanLongValue(oDataGridViewRow.Cells(msNodeItem.Attributes("Caption").Value).Value)
                            Array.Copy(BitConverter.GetBytes(nVal32), 0, nInfo, nOffset, nItemSize)
                        Catch ex As Exception
                        End Try

                    Case "SINGLE"
                        Try
                            Dim nVal As Single = ADOSupport.GetCleanSingleValue(oDataGridViewRow.Cells(msNodeItem.Attributes("Caption").Value).Value)
                            Array.Copy(BitConverter.GetBytes(nVal), 0, nInfo, nOffset, nItemSize)
                        Catch ex As Exception
                        End Try

                    Case "DOUBLE"
                        Try
                            Dim nVal As Double = ADOSupport.GetCleanDoubleValue(oDataGridViewRow.Cells(msNodeItem.Attributes("Caption").Value).Value)
                            Array.Copy(BitConverter.GetBytes(nVal), 0, nInfo, nOffset, nItemSize)
                        Catch ex As Exception
                        End Try

                    ' Writes one byte per character through Asc for the first nItemSize characters
                    ' and zero-fills the rest; for example, "AB" in a 4-byte field becomes 65 66 0
                    ' 0, and longer text is cut to nItemSize. ExtractValueFromVarBin stops
                    ' decoding at this zero padding.
                    Case "STRING"

                        ' Get the node value
                        '
                        Dim sVal As String = ADOSupport.GetCleanValue(oDataGridViewRow.Cells(msNodeItem.Attributes("Caption").Value).Value)

                        ' ... clean it up
                        ' ... pad the string with blanks or truncate it if necessary
                        '
                        Dim i As Integer
                        For i = 0 To nItemSize - 1
                            If i < Len(sVal) Then
                                nInfo(nOffset + i) = Asc(Mid(sVal, i + 1))
                            Else
                                nInfo(nOffset + i) = 0
                            End If
                        Next

                End Select

                ' Record the new offset.
                '
                nOffset += nItemSize

            Next

            ' Save the info blob if it is different
            ' 
            If IsDBNull(oDataRow.Item("Info")) OrElse Not ByteArraysEqual(oDataRow.Item("Info"), nInfo) Then
                oDataRow.Item("Info") = nInfo
            End If

        End If

        ' Fix the scrollbar weirdness.  Remember the original row count.
        '
        Dim nFirstDisplayedRow As Integer = oInterface.dgvGrid.FirstDisplayedScrollingRowIndex

        ' Only notify the database if necessary
        '
        If oInterface.bUpdatePending Then
            nCounter += 1

            ' Make sure that the interface's data adapter conforms with what the user typed.
            '
            oInterface.oSqlDataAdapter.Update(oInterface.oDataSet, oInterface.nId)

            ' Update has been called... no more pending for this interface.
            '
            oInterface.oDataSet.AcceptChanges()
            oInterface.bUpdatePending = False

            ' If the last scrolling row has changed index, reset it so that the datagridview doesn't do a scroll.
            '
            If oInterface.dgvGrid.FirstDisplayedScrollingRowIndex <> nFirstDisplayedRow Then
                oInterface.dgvGrid.FirstDisplayedScrollingRowIndex = nFirstDisplayedRow
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handling DataError with an empty body suppresses the grid's default error dialog for every
    ''' data error in every interface grid.
    ''' </summary>
    Private Sub dgvGeneric_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs)
        ' It's always throwing this error and makes me look bad.
        '
        ' Should appear: "DataError: Context: Commit, Exception: System.Runtime.InteropServices.COMException (0x80020003): Member not found."
    End Sub

    ''' <summary>
    ''' Counts the Variables rows that reference the message id. It returns 0 when the query fails
    ''' or yields no row, in which case the delete goes ahead without the tag warning.
    ''' </summary>
    Private Function GetTagCountOnMessage(ByVal nId As Integer) As Integer
        Dim oReader As SqlClient.SqlDataReader = Nothing

        Try
            ' Query ... get the number of tags that will be reset on a message delete
            '
            oReader = ADOSupport.ExecuteSQLWithReturn("Select Count(*) From Variables Where MessageId=" & nId, gsConnectionString, 30)

            If oReader.Read Then
                Return oReader(0)
            End If
        Catch ex As Exception

        Finally
            If Not oReader Is Nothing Then
                If Not oReader.IsClosed Then
                    oReader.Close()
                End If
            End If
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Clears MessageId on every Variables row that references the message and reports how many
    ''' rows changed; errors are shown and not rethrown, so the row delete continues either way.
    ''' </summary>
    Private Sub ResetTagsMessageToNull(ByVal nId As Integer)
        Dim sSQL As String
        Dim nVal As Integer

        Try

            ' Construct query
            '
            sSQL = "Update Variables Set MessageId = NULL Where MessageId = " & nId

            ' Update the database
            '
            nVal = ADOSupport.ExecuteSQLWithRowsAffected(sSQL, gsConnectionString)

            ' Tell User
            '
            MsgBox(nVal & " tags reset.")

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every Variables row that references the message and reports the count; errors are
    ''' shown and not rethrown.
    ''' </summary>
    Private Sub DeleteTagsOnMessage(ByVal nId As Integer)
        Dim sSQL As String
        Dim nVal As Integer

        Try

            ' Construct query
            '
            sSQL = "Delete Variables Where MessageId = " & nId

            ' Update the database
            '
            nVal = ADOSupport.ExecuteSQLWithRowsAffected(sSQL, gsConnectionString)

            ' Tell User
            '
            MsgBox(nVal & " tags deleted.")

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Asks for confirmation before a grid row is deleted; setting e.Cancel keeps the row. When
    ''' tags reference the message, a second confirmation is asked and, if accepted, their MessageId
    ''' is cleared first. The database delete itself follows in dgvGeneric_UserDeletedRow. An
    ''' exception is shown without cancelling the delete.
    ''' </summary>
    Private Sub dgvGeneric_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs)
        Dim nId As Integer
        Dim sName As String

        Try
            nId = e.Row.Cells("Id").Value
            sName = e.Row.Cells("Name").Value
            If MsgBox("Are you sure you want to delete message '" & sName & "'?", MsgBoxStyle.YesNo) = vbYes Then
                Dim nCount As Integer = GetTagCountOnMessage(nId)
                If Not nCount = 0 Then

                    ' NOTE: We are going to let the user delete the message even if tags are still assigned.  We will simply "reset" the existing assigned tags to no message assigned.
                    '
                    If MsgBox("There are " & nCount & " tags assigned to that message.  If you delete the message, these tags will have their message cleared.  These tags will NOT load until a new message is assigned.  Are you sure you want to delete this message?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        ' The tags are cleared here, before the message row is removed, because
                        ' the database delete happens afterwards in dgvGeneric_UserDeletedRow.
                        ResetTagsMessageToNull(nId)
                    Else
                        e.Cancel = True
                    End If
                End If
            Else
                e.Cancel = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the deletion to the database at once through the adapter's delete command, which
    ''' matches on Id, and then accepts the changes; any other pending edits in the same table are
    ''' sent in the same call.
    ''' </summary>
    Private Sub dgvGeneric_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs)
        Dim dgvGrid As DataGridView = CType(sender, DataGridView)
        Dim oInterface As InterfaceClass = oInterfaces.Item(CType(dgvGrid.Tag, Integer))

        ' A variation of below... but we separated it out.
        '
        oInterface.oSqlDataAdapter.Update(oInterface.oDataSet, oInterface.nId)

        ' Update has been called... no more pending for this interface.
        '
        oInterface.oDataSet.AcceptChanges()
        oInterface.bUpdatePending = False

    End Sub

    ''' <summary>
    ''' Raised by the binding source for list changes such as committed edits, added rows and
    ''' deleted rows. It raises the flag only when the DataSet really has changes, and
    ''' dgvGeneric_RowValidated or dgvGeneric_UserDeletedRow clears it after saving.
    ''' </summary>
    Private Sub oGeneric_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
        Dim oBindingSource As BindingSourcePlusTag = CType(sender, BindingSourcePlusTag)
        Dim oInterface As InterfaceClass = oInterfaces.Item(CType(oBindingSource.Tag, Integer))
        If oInterface.oDataSet.HasChanges() Then
            oInterface.bUpdatePending = True
        End If
    End Sub

    ''' <summary>
    ''' Grids fill the width minus 22 pixels and the height below their top of 37 minus a 10-pixel
    ''' margin; dialog mode keeps a further strip for the buttons. For example, a 600-high dialog
    ''' with 23-high buttons gives 600-37-10-23-10-50 = 470.
    ''' </summary>
    Private Sub frmMessages_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Figure out the appropriate size for each grid.
        '
        For Each MyInterface In oInterfaces

            MyInterface.Value.dgvGrid.Width = Me.Width - 22
            If bDialog Then
                MyInterface.Value.dgvGrid.Height = Me.Height - 37 - 10 - btnOk.Height - 10 - 50
            Else
                MyInterface.Value.dgvGrid.Height = Me.Height - 37 - 10
            End If

        Next

        If bDialog Then

            btnOk.Visible = True
            btnCancel.Visible = True

            ' The buttons sit 50 pixels above the form's bottom edge, centred with a 10-pixel gap;
            ' for a width of 800, OK's left edge is 395 minus its width and Cancel's is 405.
            btnOk.Top = Me.Height - 50 - btnOk.Height
            btnCancel.Top = Me.Height - 50 - btnOk.Height

            btnOk.Left = ((Me.Width) / 2) - 5 - btnOk.Width
            btnCancel.Left = ((Me.Width) / 2) + 5

        End If

    End Sub

    ''' <summary>
    ''' Shows only the grid whose id matches the selected item and hides all the others;
    ''' SelectedItem is used as a ValueIdComboBoxItem.
    ''' </summary>
    Private Sub cboMessageType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboMessageType.SelectedIndexChanged
        Dim oMessageType As ValueIdComboBoxItem = cboMessageType.SelectedItem

        ' Set the visiblity on all tabs.
        '
        Dim x As KeyValuePair(Of Integer, InterfaceClass)
        For Each x In oInterfaces
            If oMessageType.Id <> x.Key Then
                x.Value.dgvGrid.Visible = False
            Else
                x.Value.dgvGrid.Visible = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Dialog-mode state, set only by the two-argument constructor; bDialog switches the defaults,
    ''' the layout, the saving of form bounds and the OK and Cancel buttons.
    ''' </summary>
    Dim bDialog As Boolean = False
    Dim bWritableMessage As Boolean = False
    ''' <summary>
    ''' -1 means no default controller was found.
    ''' </summary>
    Dim nDefaultControllerId As Integer = -1

    ''' <summary>
    ''' Looks up the first controller on this server whose PLCControllerName equals sName and writes
    ''' its Id into nId; an empty name or no match leaves nId unchanged, so nDefaultControllerId
    ''' stays -1. Single quotes in the name are doubled so that the name stays inside the SQL string
    ''' literal.
    ''' </summary>
    Private Sub GetDefaultController(ByVal sName As String, ByRef nId As Integer)
        If sName = "" Then
            Exit Sub
        End If

        ' Get a list of controller records
        '
        Dim sSQL As String

        ' Construct the query... filter by name
        '
        sSQL = "Select Top 1 * From Controllers Where ServerId = " & gnServerId & " And PLCControllerName ='" & Replace(sName, "'", "''") & "'"
        Dim oReader As SqlClient.SqlDataReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)

        If oReader.Read Then
            nId = oReader("Id")
        End If
        oReader.Close()

    End Sub

    ''' <summary>
    ''' Dialog-mode constructor: the form opens on a new Output message, writable or not as given,
    ''' with the named controller as the default when one is found. The controller lookup runs here,
    ''' before Load, so gsConnectionString and gnServerId must already be set.
    ''' </summary>
    Public Sub New(ByVal bpWritableMessage As Boolean, ByVal sControllerName As String)

        ' This call is required by the Windows Form Designer.
        '
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        '
        bDialog = True
        bWritableMessage = bpWritableMessage
        GetDefaultController(sControllerName, nDefaultControllerId)
    End Sub

    ''' <summary>
    ''' Non-dialog constructor, which leaves bDialog False, so the form edits every interface
    ''' without pre-adding a row.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        '
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Repacks Info for a DataRow using the Output interface's item layout, reading values from the
    ''' DataRow's columns rather than from grid cells; btnOk_Click calls it for each changed row.
    ''' Unlike dgvGeneric_RowValidated, it always assigns Info. The per-type rules are the same:
    ''' numeric failures leave zeros, and strings are truncated or zero-padded.
    ''' </summary>
    Private Sub ValidateRow(ByVal oDataRow As DataRow)
        Dim oInterface As InterfaceClass = oInterfaces.Item(MessageTypeEnum.Output)

        ' Get the info blob sized by walking through all the XML Nodes
        '
        Dim nSize As Integer = 0
        For Each oNode As XmlNode In oInterface.oXMLItemList
            nSize += oNode.Attributes("Bytes").Value
        Next

        ' Create a blank info blob (don't care too much)
        '
        Dim nInfo() As Byte = New Byte(0) {}

        ' Now populate the byte array.
        '
        Dim nOffset As Integer = 0
        If nSize > 0 Then

            ' Dimension our default info
            '
            ReDim nInfo(0 To nSize - 1)

            ' ... determine the size of the info blob
            '
            For Each msNodeItem As XmlNode In oInterface.oXMLItemList

                ' Assign variables for loops and stuff below
                '
                Dim sType As String = msNodeItem.Attributes("Type").Value
                Dim nItemSize As Integer = msNodeItem.Attributes("Bytes").Value

                ' Now create the array
                '
                Select Case Trim(UCase(sType))
                    Case "BYTE"
                        Try
                            Dim bVal As Byte = ADOSupport.GetCleanByteValue(oDataRow(msNodeItem.Attributes("Caption").Value))
                            nInfo(nOffset) = bVal
                        Catch ex As Exception
                        End Try

                    Case "SHORT"
                        Try

                            Dim nVal16 As Int16 = ADOSupport.GetCleanShortValue(oDataRow(msNodeItem.Attributes("Caption").Value))
                            Array.Copy(BitConverter.GetBytes(nVal16), 0, nInfo, nOffset, nItemSize)
                        Catch ex As Exception
                        End Try

                    Case "USHORT"
                        Try
                            Dim nVal16 As UInt16 = ADOSupport.GetCleanUShortValue(oDataRow(msNodeItem.Attributes("Caption").Value))
                            Array.Copy(BitConverter.GetBytes(nVal16), 0, nInfo, nOffset, nItemSize)
                        Catch ex As Exception
                        End Try

                    Case "LONG"
                        Try
                            Dim nVal32 As Int32 = ADOSupport.GetCleanLongValue(oDataRow(msNodeItem.Attributes("Caption").Value))
                            Array.Copy(BitConverter.GetBytes(nVal32), 0, nInfo, nOffset, nItemSize)
                        Catch ex As Exception
                        End Try

                    Case "SINGLE"
                        Try
                            Dim nVal As Single = ADOSupport.GetCleanSingleValue(oDataRow(msNodeItem.Attributes("Caption").Value))
                            Array.Copy(BitConverter.GetBytes(nVal), 0, nInfo, nOffset, nItemSize)
                        Catch ex As Exception
                        End Try

                    Case "DOUBLE"
                        Try
                            Dim nVal As Double = ADOSupport.GetCleanDoubleValue(oDataRow(msNodeItem.Attributes("Caption").Value))
                            Array.Copy(BitConverter.GetBytes(nVal), 0, nInfo, nOffset, nItemSize)
                        Catch ex As Exception
                        End Try

                    Case "STRING"

                        ' Get the node value
                        '
                        Dim sVal As String = ADOSupport.GetCleanValue(oDataRow(msNodeItem.Attributes("Caption").Value))

                        ' ... clean it up
                        ' ... pad the string with blanks or truncate it if necessary
                        '
                        Dim i As Integer
                        For i = 0 To nItemSize - 1
                            If i < Len(sVal) Then
                                nInfo(nOffset + i) = Asc(Mid(sVal, i + 1))
                            Else
                                nInfo(nOffset + i) = 0
                            End If
                        Next

                End Select

                ' Record the new offset.
                '
                nOffset += nItemSize

            Next

            ' Actually put the new value into the database
            '
            oDataRow("Info") = nInfo

        End If

    End Sub

    ''' <summary>
    ''' In dialog mode, saves pending Output changes: it takes the changed rows, rebuilds each row's
    ''' Info from its column values, and sends the rows through the Output adapter. Outside dialog
    ''' mode the click does nothing here.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If bDialog Then
            ' Only notify the database if necessary
            '
            If oInterfaces.Item(MessageTypeEnum.Output).oDataSet.HasChanges Then
                ' GetChanges returns a separate DataSet holding only added, modified and deleted
                ' rows; the rows repacked and saved below belong to this copy, so the form's own
                ' table keeps its pending state.
                Dim oDS As DataSet = oInterfaces.Item(MessageTypeEnum.Output).oDataSet.GetChanges()
                If Not oDS Is Nothing Then

                    ' Now, validate it!
                    '
                    Dim oDataRows As DataRow() = oDS.Tables(CStr(MessageTypeEnum.Output)).Select()
                    Dim oDataRow As DataRow
                    For Each oDataRow In oDataRows

                        ' Look at the data and re-validate.  Rebuild the info string if necessary.
                        '
                        ValidateRow(oDataRow)
                    Next
                End If
                ' Update finds the table by the name CStr of the Output id, the same name Fill
                ' gave it in LoadInterfaces.
                oInterfaces.Item(MessageTypeEnum.Output).oSqlDataAdapter.Update(oDS, CStr(MessageTypeEnum.Output))

            End If
        End If

    End Sub

End Class
