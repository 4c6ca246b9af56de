' Status request whose only payload element is the sender's process id, set by Prepare from the
' current process and parsed back by Create.
Namespace IPM.Message
    ' GetStatus 
    Public Class GetStatus
        Inherits AbstractMessage
        Implements IInterProcessMessage

        Public Const CommandName = "GetStatus"

        Public Property ProcessId As Integer

        Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then Throw New ArgumentNullException("Payload")

            ' Extra payload elements are ignored; an empty array throws IndexOutOfRangeException.
            ProcessId = Integer.Parse(Payload(0))
        End Sub

        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            Return {ProcessId.ToString}
        End Function

        Public Shared Function Prepare() As GetStatus
            Dim ret As New GetStatus
            ret.ProcessId = Process.GetCurrentProcess.Id
            Return ret
        End Function

    End Class

End Namespace
