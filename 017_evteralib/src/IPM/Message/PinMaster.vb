' Carries a duration together with the sender's process id, as two strings that Create parses in
' the order GetPayload writes them.
Namespace IPM.Message
    ' PinMaster 
    Public Class PinMaster
        Inherits AbstractMessage
        Implements IInterProcessMessage

        Public Const CommandName = "PinMaster"

        Public Property ProcessId As Integer
        Public Property Duration As TimeSpan

        Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then Throw New ArgumentNullException("Payload")

            ProcessId = Integer.Parse(Payload(0))
            Duration = TimeSpan.Parse(Payload(1))
        End Sub

        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            ' TimeSpan.ToString uses the constant format, so 90 minutes becomes "01:30:00", which
            ' TimeSpan.Parse in Create reads back.
            Return {ProcessId.ToString,
                    Duration.ToString}
        End Function

        Public Shared Function Prepare(duration As TimeSpan) As PinMaster
            Dim ret As New PinMaster
            ret.ProcessId = Process.GetCurrentProcess.Id
            ret.Duration = duration
            Return ret
        End Function

    End Class

End Namespace
