' Holds one PC link card entry as plain properties over private fields: slot, network letter, drop
' number, drop depth and a listen-only flag. ToString gives its display text, and a negative slot
' stands for no card.
Imports System

Public Class PcLinkCard
    Private nSlot As Int16
    Private cNetwork As Char
    Private nDropNumber As Int16
    Private nDropDepth As Int16

    Private bListener As Boolean

    Public Overrides Function ToString() As String
        ' Any negative slot shows as "<None>". Otherwise the text is the network character
        ' followed by the drop number padded to two digits, so network 'A' with drop 5 gives
        ' "A05".
        If (nSlot < 0) Then
            Return "<None>"
        Else
            Return cNetwork & Format$(nDropNumber, "00")
        End If

    End Function

    Public Property Slot() As Int16
        Get
            Return nSlot
        End Get
        Set(ByVal value As Int16)
            nSlot = value
        End Set
    End Property

    Public Property Network() As Char
        Get
            Return cNetwork
        End Get
        Set(ByVal value As Char)
            cNetwork = value
        End Set
    End Property

    Public Property Drop() As Int16
        Get
            Return nDropNumber
        End Get
        Set(ByVal value As Int16)
            nDropNumber = value
        End Set
    End Property

    Public Property Depth() As Int16
        Get
            Return nDropDepth
        End Get
        Set(ByVal value As Int16)
            nDropDepth = value
        End Set
    End Property

    Public Property ListenOnly() As Boolean
        Get
            Return bListener
        End Get
        Set(ByVal value As Boolean)
            bListener = value
        End Set
    End Property

End Class
