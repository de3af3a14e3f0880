' Carries one message's name, size and used flag, plus two ExtraData slots that VerifyMessages
' shows as map images.
Option Strict On
Option Explicit On
Option Infer Off


Public Class clsVerifyInfo
    Public Name As String
    Public Size As Integer

    Public Used As Boolean

    Public ExtraData(1) As Object

End Class
