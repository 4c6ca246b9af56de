Namespace IPM
    Public Interface IInterProcessMessage
        ''' <summary>
        ''' Used to create an instance: this will mostly occur when Remoting Objects are in use
        ''' </summary>
        ''' <param name="Payload"></param>
        Sub Create(ByVal Payload As String())
        Function GetPayload() As String()
    End Interface
End Namespace
