' Hosts the color editor inside a DataGridView cell by implementing the grid's editing-control
' contract. The grid assigns the owning grid and row index, and reads the edited Value back
' through GetEditingControlFormattedValue as a serialized string. It checks
' EditingControlValueChanged to decide whether there is anything to commit. Any ValueChanged
' raised by the base editor marks the control as changed and flags the grid's current cell dirty,
' so the edit is pushed to the cell when it is committed.
Imports FendaToCommon.CommonGlobal
Public Class ColorStringEditingControl
    Inherits FendaToCustomControls.ColorValueEditor
    Implements IDataGridViewEditingControl
    Private dataGridViewControl As DataGridView
    ''' <summary>
    ''' Set to True only by the ValueChanged handler below; the grid reads and sets it through
    ''' EditingControlValueChanged.
    ''' </summary>
    Private valueIsChanged As Boolean = False
    Private rowIndexNum As Integer

    Public Sub New()
        MyBase.New(False)
    End Sub
    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
    End Sub

    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    Public Property EditingControlFormattedValue() As System.Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return Me.Value
        End Get
        Set(ByVal value As System.Object)
            ' Only string input is accepted; it passes through SerializeColor before being stored,
            ' and any other type leaves Value unchanged.
            If TypeOf value Is String Then
                Me.Value = SerializeColor(value)
            End If
        End Set
    End Property

    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(ByVal value As Integer)
            rowIndexNum = value
        End Set
    End Property


    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueIsChanged
        End Get
        Set(ByVal value As Boolean)
            valueIsChanged = value
        End Set
    End Property

    Public Function EditingControlWantsInputKey(ByVal keyData As System.Windows.Forms.Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Masking with Keys.KeyCode drops Shift, Ctrl and Alt, so Shift+Left still matches the
        ' navigation case below.
        Select Case keyData And Keys.KeyCode
            Case Keys.Left, Keys.Right, Keys.End, Keys.Home, Keys.Up, Keys.Down, Keys.PageDown, Keys.PageUp
                Return True
            Case Else
                ' Any other key goes to this control only when the grid does not claim it for
                ' itself.
                Return Not dataGridViewWantsInputKey
        End Select
    End Function

    Public ReadOnly Property EditingPanelCursor() As System.Windows.Forms.Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Me.Cursor
        End Get
    End Property

    Public Function GetEditingControlFormattedValue(ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As System.Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        ' The grid reads this when committing, so the cell receives the serialized string form
        ' rather than the editor's raw Value.
        Return SerializeColor(Me.Value)
    End Function
    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit

    End Sub
    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property
    Private Sub ColorStringEditingControl_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ValueChanged
        valueIsChanged = True
        ' Without this the grid would not treat the cell as modified and could drop the edit when
        ' focus leaves the cell.
        Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
    End Sub
End Class
