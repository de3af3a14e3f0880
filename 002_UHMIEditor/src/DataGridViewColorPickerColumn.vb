' A DataGridView column type whose cells hold Color values and edit them with a color picker. The
' column builds its cells from a DataGridViewColorCell template. The cell paints a filled swatch
' followed by the color's converter text instead of the usual text box text. Editing goes through
' ColorEditingControl, a ColorValueEditor that the grid hosts through IDataGridViewEditingControl.
' When editing starts, the cell copies its Color into the control. When the control raises
' ValueChanged, it marks itself changed and tells the grid the current cell is dirty, and the grid
' reads the Color back through the formatted-value members.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports System
Imports FendaToCustomControls

''' <summary>
''' Column whose template is a DataGridViewColorCell, so every cell the column creates is a color
''' cell.
''' </summary>
Public Class DataGridViewColorColumn
    Inherits DataGridViewColumn
    Public Sub New()
        ' Passing a cell to the base constructor makes it the column's CellTemplate.
        MyBase.New(New DataGridViewColorCell())
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' Nothing is accepted. Any other value must be a DataGridViewColorCell or derive from
            ' it, or InvalidCastException is thrown.
            If value IsNot Nothing AndAlso _
                    Not GetType(DataGridViewColorCell).IsAssignableFrom(value.[GetType]()) Then
                Throw New InvalidCastException("Must be a DataGridViewColorCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class

''' <summary>
''' Text box cell whose stored value and formatted value are both Color; Paint replaces the base
''' text drawing with a swatch and name.
''' </summary>
Public Class DataGridViewColorCell
    Inherits DataGridViewTextBoxCell
    ''' <summary>
    ''' Created on first use in GetValueAsText and then reused for every later call on this cell.
    ''' </summary>
    Private m_oTypeConverter As TypeConverter

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Starts from the base size and widens it to fit the widest text in the column plus 35 pixels;
    ''' for example, text measuring 65 pixels wide gives a width of 100. The height is never less
    ''' than 20. A cell that is not in a grid returns (-1, -1).
    ''' </summary>
    Protected Overrides Function GetPreferredSize(ByVal graphics As Graphics, ByVal cellStyle As DataGridViewCellStyle, ByVal rowIndex As Integer, ByVal constraintSize As Size) As Size
        If DataGridView Is Nothing Then Return New Size(-1, -1)
        Dim oSize As Size = MyBase.GetPreferredSize(graphics, cellStyle, rowIndex, constraintSize)
        For Each oRow As DataGridViewRow In DataGridView.Rows
            ' Only DBNull values are skipped; every other value in this column is cast to Color
            ' before it is measured.
            If Not IsDBNull(oRow.Cells(ColumnIndex).Value) Then
                Dim oColor As Color = CType(oRow.Cells(ColumnIndex).Value, Color)
                Dim sDisplay As String = GetValueAsText(oColor)
                ' The 35 extra pixels leave room for the swatch that Paint draws to the left of
                ' the text.
                Dim fWidth As Single = 35.0F + graphics.MeasureString(sDisplay, cellStyle.Font).Width
                If oSize.Width < fWidth Then
                    oSize.Width = CInt(fWidth)
                End If
            End If
        Next
        If oSize.Height < 20 Then
            oSize.Height = 20
        End If
        Return oSize
    End Function

    ''' <summary>
    ''' Nothing gives an empty string, and a String is returned as it is. Anything else goes through
    ''' the Color TypeConverter, so a named color such as Color.Red gives "Red".
    ''' </summary>
    Private Function GetValueAsText(ByVal value As Object) As String
        If m_oTypeConverter Is Nothing Then
            ' For Performance - use same instance for every method call; no worries about thread safety.
            m_oTypeConverter = TypeDescriptor.GetConverter(GetType(Color))
        End If
        If value Is Nothing Then
            Return String.Empty
        End If
        If TypeOf value Is String Then
            Return DirectCast(value, String)
        End If
        Try
            ' Exceptions from the converter are swallowed, and the code falls through to the
            ' ToString fallback below.
            If m_oTypeConverter IsNot Nothing AndAlso _
                    m_oTypeConverter.CanConvertTo(GetType(String)) Then
                Return m_oTypeConverter.ConvertToString(value)
            End If
        Catch ex As Exception
        End Try
        ' Reached when the converter cannot convert to String or has thrown; the value's own
        ' ToString is used instead.
        Return CStr(IIf(value IsNot Nothing, value.ToString(), String.Empty))
    End Function

    Protected Overrides Sub Paint(ByVal graphics As Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, ByVal rowIndex As Integer, ByVal cellState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)
        formattedValue = Nothing  ' Disable default string value painting.
        ' The base paint paints borders, selection, ErrorText, and ContentBackground.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        ' The swatch and text are drawn only when the Background part is requested, after the base
        ' has painted borders and selection.
        If (paintParts And DataGridViewPaintParts.Background) = DataGridViewPaintParts.Background Then
            Dim oColor As Color
            Dim sDisplay As String
            Dim oBrush As SolidBrush
            ' The runtime type must be exactly Color; anything else, including DBNull, is shown as
            ' "N/A" with no swatch.
            If value IsNot Nothing AndAlso Object.ReferenceEquals(value.GetType(), GetType(Color)) Then
                oColor = CType(value, Color)
                sDisplay = GetValueAsText(oColor)
                oBrush = New SolidBrush(oColor)
                ' The swatch is a square of side cell height minus 6, inset 2 pixels; a
                ' 22-pixel-high cell gets a 16x16 square at (X+2, Y+2).
                Dim bounds As New Rectangle(cellBounds.X + 2, cellBounds.Y + 2, cellBounds.Height - 6, cellBounds.Height - 6)
                graphics.FillRectangle(oBrush, bounds)
                graphics.DrawRectangle(Pens.Black, bounds)
            Else
                sDisplay = "N/A"
                oBrush = New SolidBrush(cellStyle.BackColor)
            End If
            ' The text starts at X + height - 4, which is the right edge of the swatch: X+18 for a
            ' 22-pixel cell.
            graphics.DrawString(sDisplay, cellStyle.Font, Brushes.Black, cellBounds.X + cellBounds.Height - 6 + 2, cellBounds.Y)
            oBrush.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' The grid's EditingControl must be a ColorEditingControl (see EditType), otherwise DirectCast
    ''' throws. A DBNull cell value leaves the control's current color untouched.
    ''' </summary>
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        Dim ctl As ColorEditingControl = DirectCast(DataGridView.EditingControl, ColorEditingControl)
        If Not IsDBNull(Me.Value) Then
            ctl.Value = CType(Me.Value, Color)
        End If
    End Sub

    ''' <summary>
    ''' The formatted value is a Color as well, which matches what ColorEditingControl returns from
    ''' GetEditingControlFormattedValue, so no string parsing is involved.
    ''' </summary>
    Public Overrides ReadOnly Property FormattedValueType() As Type
        Get
            Return GetType(Color)
        End Get
    End Property

    ''' <summary>
    ''' Tells the grid which control type to create and host when a cell in this column enters edit
    ''' mode.
    ''' </summary>
    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return GetType(ColorEditingControl)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As Type
        Get
            Return GetType(Color)
        End Get
    End Property

    ''' <summary>
    ''' New rows start out White.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            Return Color.White
        End Get
    End Property
End Class

''' <summary>
''' Hosts a ColorValueEditor inside the grid; its value is the cell's Color, and the ValueChanged
''' handler drives the grid's dirty-cell tracking.
''' </summary>
Public Class ColorEditingControl
    Inherits ColorValueEditor
    Implements IDataGridViewEditingControl

    Private dataGridViewControl As DataGridView
    ''' <summary>
    ''' Set by the ValueChanged handler; the grid reads and resets it through
    ''' EditingControlValueChanged.
    ''' </summary>
    Private valueIsChanged As Boolean = False
    Private rowIndexNum As Integer

    Public Sub New()
        MyBase.New(False)
    End Sub

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        ' Only the font is taken from the cell style; the cell style's colors are not applied.
        Font = dataGridViewCellStyle.Font
    End Sub

    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return Value
        End Get
        Set(value As Object)
            ' Values that are not a Color are ignored, so the control keeps its current color.
            If TypeOf value Is Color Then
                Me.Value = value
            End If
        End Set
    End Property

    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(value As Integer)
            rowIndexNum = value
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueIsChanged
        End Get
        Set(value As Boolean)
            valueIsChanged = value
        End Set
    End Property

    Public Function EditingControlWantsInputKey(keyData As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Navigation keys always stay with the control. For any other key, the control takes it
        ' only when the grid does not want it; for example, Tab with dataGridViewWantsInputKey
        ' True returns False, so the grid handles it.
        Select Case keyData And Keys.KeyCode
            Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, Keys.Home, Keys.End, Keys.PageDown, Keys.PageUp
                Return True
            Case Else
                Return Not dataGridViewWantsInputKey
        End Select
    End Function

    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Value
    End Function

    Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        ' No preparation needs to be made.
    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            ' A color change never changes the control's size, so the grid does not need to
            ' reposition it.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Raised by the base editor when its color changes. This relies on EditingControlDataGridView
    ''' having been set by the hosting grid.
    ''' </summary>
    Private Sub ColorEditingControl_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ValueChanged
        ' Notify the DataGridView that the contents of the cell have changed.
        valueIsChanged = True
        Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
    End Sub
End Class
