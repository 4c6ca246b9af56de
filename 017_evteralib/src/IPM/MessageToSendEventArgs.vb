' Event data pairing a message to send, ToSend, with a reply slot, Response; both start as Nothing
' and are only stored, with no checks or conversion.
Namespace IPM
    Public Class MessageToSendEventArgs
        Inherits EventArgs

        Private _toSend As IInterProcessMessage
        Private _response As IInterProcessMessage

        Public Property ToSend() As IInterProcessMessage
            Get
                Return _toSend
            End Get
            Set(ByVal Value As IInterProcessMessage)
                _toSend = Value
            End Set
        End Property

        Public Property Response() As IInterProcessMessage
            Get
                Return _response
            End Get
            Set(ByVal Value As IInterProcessMessage)
                _response = Value
            End Set
        End Property

    End Class
End Namespace
