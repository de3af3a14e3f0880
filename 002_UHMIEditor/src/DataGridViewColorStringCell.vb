' Stores a color as a string in a grid cell and draws it as a black-outlined swatch followed by
' that string. Stored strings are turned into colors with DeSerializeColor both for painting and
' for loading the ColorStringEditingControl named by EditType. That editor hands a serialized
' string back to the cell. GetPreferredSize widens the column to fit the longest string in it,
' plus room for the swatch.
Imports FendaToCommon.CommonGlobal
Public Class DataGridViewColorStringCell
    Inherits DataGridViewTextBoxCell
    Private m_oTypeConverter As System.ComponentModel.TypeConverter
    Public Sub New()

    End Sub
    Protected Overrides Function GetPreferredSize(ByVal graphics As System.Drawing.Graphics, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal rowIndex As Integer, ByVal constraintSize As System.Drawing.Size) As System.Drawing.Size
        ' A cell that is not attached to a grid has no rows to measure, so -1, -1 is returned.
        If Me.DataGridView Is Nothing Then
            Return New Size(-1, -1)
        End If

        Dim vPreferredSize As Size = MyBase.GetPreferredSize(graphics, cellStyle, rowIndex, constraintSize)

        Dim sValue As String
        Dim iWidth As Single

        ' Every row of this column is measured so auto-sizing fits the widest value, and DBNull
        ' rows are skipped. Example: text measuring 60 px gives 20 + 25 + 60 = 105 px, which
        ' replaces any smaller base width.
        For Each row As DataGridViewRow In Me.DataGridView.Rows
            If Not IsDBNull(row.Cells(ColumnIndex).Value) Then
                sValue = CType(row.Cells(ColumnIndex).Value, String)

                iWidth = 20 + 25 + graphics.MeasureString(sValue, cellStyle.Font).Width

                If vPreferredSize.Width < iWidth Then
                    vPreferredSize.Width = CInt(iWidth)
                End If
            End If
        Next

        ' Keeps the row at least 20 px high, since the swatch's size is taken from the cell
        ' height.
        If vPreferredSize.Height < 20 Then
            vPreferredSize.Height = 20
        End If

        Return vPreferredSize

    End Function
    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
        ' Clearing the formatted value makes the base paint only the background and border, so its
        ' own text cannot overlap the text drawn below.
        formattedValue = Nothing
        ' Paint the base content
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)

        ' Both the swatch and the text are drawn only when the background part is requested.
        If (paintParts And DataGridViewPaintParts.Background) = DataGridViewPaintParts.Background Then

            Dim sValue As String

            ' Draw the cell background, if specified.
            If Not value Is Nothing AndAlso value.GetType() Is GetType(String) Then
                sValue = CType(value, String)
                Dim oColor As Color = DeSerializeColor(sValue)
                Dim myBrush As New SolidBrush(oColor)

                ' Draw the indicator into the 
                '  upper-left corner of the cell
                Dim rect As Rectangle = _
                    New Rectangle(cellBounds.X + 2, _
                        cellBounds.Y + 2, _
                        cellBounds.Height - 6, _
                        cellBounds.Height - 6)

                ' The swatch is a square whose side is Height minus 6, inset 2 px; for a 22 px row
                ' it is 16x16 at (X+2, Y+2) and ends at X+18.
                graphics.FillRectangle(myBrush, rect)
                ' A new brush is created on every paint, so it is disposed right after filling.
                myBrush.Dispose()
                graphics.DrawRectangle(Pens.Black, rect)
            Else
                ' Non-string values, including Nothing, get no swatch and empty text; the text
                ' still starts at X + Height - 2, 2 px right of where a swatch would end.
                sValue = ""
            End If

            ' Draw the cell display text.
            ' Draw the text content of the cell, ignoring alignment.
            graphics.DrawString(sValue,
                cellStyle.Font, Brushes.Black,
                cellBounds.X + cellBounds.Height - 4 + 2,
                cellBounds.Y)
        End If
    End Sub
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object,
    ByVal dataGridViewCellStyle As DataGridViewCellStyle)

        ' Set the value of the editing control to the current cell value.
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        Dim ctl As ColorStringEditingControl = CType(DataGridView.EditingControl, ColorStringEditingControl)

        ' DBNull puts an empty string into the editor; otherwise the stored string is deserialized
        ' so the editor starts at the cell's current color.
        If IsDBNull(Me.Value) Then
            ctl.Value = ""
        Else
            ctl.Value = DeSerializeColor(CType(Me.Value, String))
        End If
    End Sub
    Public Overrides ReadOnly Property FormattedValueType() As System.Type
        Get
            Return GetType(System.String)
        End Get
    End Property
    Public Overrides ReadOnly Property EditType() As System.Type
        Get
            Return GetType(ColorStringEditingControl)
        End Get
    End Property
    Public Overrides ReadOnly Property ValueType() As System.Type
        Get
            Return GetType(System.String)
        End Get
    End Property
    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            ' New rows start with an empty string rather than DBNull.
            Return ""
        End Get
    End Property
End Class
