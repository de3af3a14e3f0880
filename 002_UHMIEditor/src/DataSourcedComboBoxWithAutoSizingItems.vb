''' <summary>
''' A combo box whose items are data rows. When the list opens, it widens the dropdown to fit the
''' widest "Name" value. When the list box is about to paint, the control moves it left so it ends
''' 20 pixels inside the screen's working area. It also places the list above the control if the
''' list's height would pass the bottom edge. WndProc uses the DropDownWidth value that the DropDown
''' handler sets.
''' </summary>
Public Class DataSourcedComboBoxWithAutoSizingItems : Inherits ComboBox

#Region "Declarations"

    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SetWindowPos")> _
    Private Shared Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As UInteger) As Boolean
    End Function

    ''' <summary>
    ''' This message carries the dropdown list box's window handle in LParam, which the handler
    ''' needs in order to move that window.
    ''' </summary>
    Private WM_CTLCOLORLISTBOX As UInteger = &H134
    Private SWP_NOSIZE As Integer = &H1

#End Region

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Registering with a non-null container lets the container dispose this control along with
        ' its other components.
        Me.New()

        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WM_CTLCOLORLISTBOX Then
            Dim s As Screen = Screen.FromControl(Me)
            Dim p As Point = PointToScreen(New Point(0, 0))
            If p.X + DropDownWidth > s.WorkingArea.Right Then

                Dim r As Rectangle = RectangleToScreen(ClientRectangle)             ' the boundary of the combo box control
                Dim nDropDownHeight As Integer = 0                                  ' how much vertical space necessary for the dropdown list box
                Dim x, y As Integer

                ' With a working-area right edge of 1920 and DropDownWidth of 300, x becomes 1600.
                x = s.WorkingArea.Right - DropDownWidth - 20                        ' leftmost pixel of the dropped list

                ' With 12 items, MaxDropDownItems of 8 and ItemHeight of 15, the height is 120.
                For i As Integer = 0 To Items.Count - 1
                    If i >= MaxDropDownItems Then
                        Exit For                                                    ' ignoring any more items than can be displayed at once
                    End If
                    nDropDownHeight += ItemHeight
                Next i

                p = PointToScreen(New Point(0, 0))
                If p.Y + nDropDownHeight > s.WorkingArea.Bottom Then
                    ' required height is beyond the screen area, so drop the list box upward (just above the box)
                    y = r.Top - nDropDownHeight - 2
                Else
                    ' drop down normal position (just below the box)
                    y = r.Bottom
                End If

                ' SWP_NOSIZE keeps the list's current size, so the zero width and height are
                ' ignored.
                SetWindowPos(m.LParam, IntPtr.Zero, x, y, 0, 0, CUInt(SWP_NOSIZE))
            End If
        End If

        MyBase.WndProc(m)

    End Sub

    Private Sub ComboBoxWithAutoSizingItems_DropDown(sender As Object, e As EventArgs) Handles Me.DropDown

        Dim comboBox As DataSourcedComboBoxWithAutoSizingItems = CType(sender, DataSourcedComboBoxWithAutoSizingItems)
        Dim width As Integer = comboBox.DropDownWidth
        Using g As Graphics = comboBox.CreateGraphics()
        Dim font As Font = comboBox.Font

        ' Room for a scroll bar is added only when there are more items than the list can show at
        ' once.
        Dim vertScrollBarWidth As Integer = If(comboBox.Items.Count > comboBox.MaxDropDownItems, SystemInformation.VerticalScrollBarWidth, 0)

        Dim newWidth As Integer

        ' Every item must be a DataRowView with a "Name" column, or the cast or lookup throws.
        For Each drv As DataRowView In comboBox.Items
            newWidth = CInt(Math.Round(g.MeasureString(CStr(drv("Name")), font).Width)) + vertScrollBarWidth

            ' The width only grows, so it never drops below the DropDownWidth already set.
            If width < newWidth Then
                width = newWidth
            End If
        Next
        End Using

        comboBox.DropDownWidth = width

    End Sub

End Class
