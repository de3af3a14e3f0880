Imports FendaToCommon.CommonGlobal

Namespace FendaToCustomControls

    ''' <summary>
    ''' A colour value: a swatch with the colour's name, and a "..." button that opens the colour
    ''' dialog. Value is "" (no colour) or a Color; text set into Value is read as a colour name or
    ''' "R, G, B" (see SerializeColor). ValueChanged is raised whenever Value changes.
    ''' </summary>
    Public Class ColorValueEditor
        Inherits Control

        Public Event ValueChanged As EventHandler
        Private oValue As Object = ""
        Protected ReadOnly btnPick As New Button

        ''' <summary>With bReadOnly True the colour is shown but cannot be picked.</summary>
        Public Sub New(ByVal bReadOnly As Boolean)
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
            btnPick.Text = "..."
            btnPick.Dock = DockStyle.Right
            btnPick.Width = 24
            btnPick.Visible = Not bReadOnly
            AddHandler btnPick.Click, Sub() PickColor()
            Controls.Add(btnPick)
        End Sub

        Public Property Value As Object
            Get
                Return oValue
            End Get
            Set(ByVal value As Object)
                Dim oNew As Object = ""
                If TypeOf value Is Color Then
                    If Not CType(value, Color).IsEmpty Then oNew = value
                ElseIf TypeOf value Is String Then
                    Dim oColor As Color = DeSerializeColor(CStr(value))
                    If Not oColor.IsEmpty Then oNew = oColor
                End If
                If Object.Equals(oNew, oValue) Then Exit Property
                oValue = oNew
                Invalidate()
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Opens the colour dialog on the current colour; OK takes the chosen colour.</summary>
        Public Sub PickColor()
            Using oDialog As New ColorDialog
                oDialog.FullOpen = True
                If TypeOf oValue Is Color Then oDialog.Color = CType(oValue, Color)
                If oDialog.ShowDialog(Me) = DialogResult.OK Then Value = oDialog.Color
            End Using
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim nSide As Integer = Math.Max(Height - 6, 4)
            Dim oSwatch As New Rectangle(2, (Height - nSide) \ 2, nSide, nSide)
            If TypeOf oValue Is Color Then
                Using oBrush As New SolidBrush(CType(oValue, Color))
                    e.Graphics.FillRectangle(oBrush, oSwatch)
                End Using
            End If
            e.Graphics.DrawRectangle(Pens.Black, oSwatch)
            TextRenderer.DrawText(e.Graphics, SerializeColor(oValue), Font, New Point(oSwatch.Right + 4, (Height - Font.Height) \ 2), ForeColor)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            MyBase.OnDoubleClick(e)
            If btnPick.Visible Then PickColor()
        End Sub
    End Class

    ''' <summary>A stand-alone colour field: the same editor with Color as a typed value.</summary>
    Public Class ColorPicker
        Inherits ColorValueEditor

        Public Enum ColorPickerAppearance
            Normal
            Vista
        End Enum

        Private eAppearance As ColorPickerAppearance = ColorPickerAppearance.Normal

        Public Sub New()
            MyBase.New(False)
        End Sub

        ''' <summary>The chosen colour; Color.Empty when none is set.</summary>
        Public Property Color As Color
            Get
                If TypeOf Value Is Color Then Return CType(Value, Color)
                Return Color.Empty
            End Get
            Set(ByVal value As Color)
                Me.Value = value
            End Set
        End Property

        ''' <summary>Vista draws the button flat.</summary>
        Public Property Appearance As ColorPickerAppearance
            Get
                Return eAppearance
            End Get
            Set(ByVal value As ColorPickerAppearance)
                eAppearance = value
                btnPick.FlatStyle = If(value = ColorPickerAppearance.Vista, FlatStyle.Flat, FlatStyle.Standard)
            End Set
        End Property
    End Class

End Namespace
