Imports System.Data.SqlClient

''' <summary>
''' Picks the event classes of a mask: one box per EventClasses row of the server, bit BitNumber of
''' nEventClassMask. Like frmFlagsPopup, OK writes nEventClassMask back.
''' </summary>
Public Class frmEventClassMaskPopup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Bit n is 2^n. The caller sets it before showing the popup, and reads it after OK.
    ''' </summary>
    Public nEventClassMask As Integer = 0
    ''' <summary>
    ''' When left empty, the form opens at its default location, the top left of the screen, since
    ''' the start position is Manual.
    ''' </summary>
    Public oLocation As Point

    Friend WithEvents clbEventClasses As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    ''' <summary>
    ''' Keeps each class's bit beside its name; ToString provides the text the list shows.
    ''' </summary>
    Private Class EventClassItem
        Public sName As String
        Public nBitNumber As Integer
        Public Overrides Function ToString() As String
            Return sName
        End Function
    End Class

    Public Sub New()
        clbEventClasses = New CheckedListBox()
        btnOk = New Button()
        btnCancel = New Button()
        clbEventClasses.Location = New Point(12, 12)
        clbEventClasses.Size = New Size(250, 180)
        clbEventClasses.CheckOnClick = True
        clbEventClasses.Name = "clbEventClasses"
        btnOk.Text = "OK"
        ' Clicking OK first runs btnOk_Click, which rebuilds the mask, and then closes the dialog
        ' with OK. Cancel leaves nEventClassMask as it was passed in.
        btnOk.DialogResult = DialogResult.OK
        btnOk.Location = New Point(106, 200)
        btnCancel.Text = "Cancel"
        btnCancel.DialogResult = DialogResult.Cancel
        btnCancel.Location = New Point(187, 200)
        Me.Controls.AddRange(New Control() {clbEventClasses, btnOk, btnCancel})
        Me.AcceptButton = btnOk
        Me.CancelButton = btnCancel
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.StartPosition = FormStartPosition.Manual
        Me.ClientSize = New Size(274, 235)
        Me.Name = "frmEventClassMaskPopup"
        Me.Text = "Event Classes"
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' Rebuilt only from the checked boxes, so bits with no EventClasses row end up cleared.
        ' With bits 0 and 3 checked, the mask is 1 Or 8 = 9.
        nEventClassMask = 0
        For Each oItem As EventClassItem In clbEventClasses.CheckedItems
            ' 2^n is a Double. CInt turns it into an Integer, which holds BitNumber values 0 to
            ' 30.
            nEventClassMask = nEventClassMask Or CInt(2 ^ oItem.nBitNumber)
        Next
    End Sub

    Private Sub frmEventClassMaskPopup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not oLocation.IsEmpty Then
            Me.Location = oLocation
        End If
        Try
            Using oConnection As New SqlConnection(gsConnectionString)
                Dim oCommand As New SqlCommand("Select Name, BitNumber From EventClasses Where ServerId = @ServerId Order By BitNumber", oConnection)
                oCommand.Parameters.AddWithValue("@ServerId", gnServerId)
                oConnection.Open()
                Using oReader As SqlDataReader = oCommand.ExecuteReader()
                    Do While oReader.Read
                        Dim oItem As New EventClassItem
                        oItem.sName = FendaToCommon.ADOSupport.GetCleanValue(oReader("Name"))
                        oItem.nBitNumber = FendaToCommon.ADOSupport.GetCleanIntegerValue(oReader("BitNumber"))
                        ' A box starts checked when its bit is set in the incoming mask. The boxes
                        ' follow BitNumber order.
                        clbEventClasses.Items.Add(oItem, (nEventClassMask And CInt(2 ^ oItem.nBitNumber)) <> 0)
                    Loop
                End Using
            End Using
        Catch ex As Exception
            ' After an error the list holds only the classes read so far.
            MsgBox(ex.ToString)
        End Try
    End Sub
End Class
