Namespace IPM
''' <summary>
''' Raised if an inter-process message exceeds the maximum message size.
''' </summary>
Public Class InterProcessMessageTooLongException
    Inherits System.Exception

    ''' <summary>
    ''' When reading, this is the byte count from the length prefix. When writing, it is the
    ''' character count of the string.
    ''' </summary>
    Private _sizeOfMessage As Long

    Public ReadOnly Property sizeOfMessage As Long
        Get
            Return _sizeOfMessage
        End Get
    End Property

    Public Sub New(errorMessage As String, sizeOfMessage As Long)
        MyBase.New(errorMessage)
        Me._sizeOfMessage = sizeOfMessage
    End Sub
End Class
End Namespace
