' Carries data for events about inter-station messages. InterStationMessageReceivedEventArgs pairs
' the sender's endpoint with the received message and has a writable MsgOut slot for handlers to
' fill. InterStationMessageErrorEventArgs pairs the endpoint with the exception raised for it.
Imports belvotia.lib.ISM


Namespace ISM
Public Class InterStationMessageReceivedEventArgs
    Inherits EventArgs

    Private _fromIP As Net.IPEndPoint
    Private _msgIn As IInterStationMessage
    Private _msgOut As IInterStationMessage


    Public Sub New(ByVal fromIP As Net.IPEndPoint, ByVal msgIn As IInterStationMessage)
        _fromIP = fromIP
        _msgIn = msgIn
    End Sub

    Public ReadOnly Property FromIP() As Net.IPEndPoint
        Get
            Return _fromIP
        End Get
    End Property

    ''' <summary>
    ''' Writable, so a handler can replace the received message.
    ''' </summary>
    Public Property MsgIn() As IInterStationMessage
        Get
            Return _msgIn
        End Get
        Set(ByVal value As IInterStationMessage)
            _msgIn = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing unless a handler sets it, since the constructor takes no outgoing message.
    ''' </summary>
    Public Property MsgOut() As IInterStationMessage
        Get
            Return _msgOut
        End Get
        Set(ByVal value As IInterStationMessage)
            _msgOut = value
        End Set
    End Property
End Class


Public Class InterStationMessageErrorEventArgs
    Inherits EventArgs

    Private _fromIP As Net.IPEndPoint
    Private _exception As Exception

    Public Sub New(ByVal fromIP As Net.IPEndPoint, ByVal ex As Exception)
        _fromIP = fromIP
        _exception = ex
    End Sub

    Public ReadOnly Property FromIP() As Net.IPEndPoint
        Get
            Return _fromIP
        End Get
    End Property

    Public ReadOnly Property Exception() As Exception
        Get
            Return _exception
        End Get
    End Property
End Class
End Namespace
