' Reports that an instance ended for a session, as two strings: session SID and sender process id.
' Prepare takes the SID from MySession, while HardwareSwitchPrepare takes it from the caller; both
' stamp the current process id.
Imports System.Security.Principal

Namespace IPM.Message
    ' InstanceEnd 
    Public Class InstanceEnd
        Inherits AbstractMessage
        Implements IInterProcessMessage

        Public Const CommandName = "InstanceEnd"

        Public Property SessionSID As SecurityIdentifier
        Public Property ProcessId As Integer

        Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then Throw New ArgumentNullException("Payload")

            ' Element 0 is the SID text and element 1 the decimal process id, mirroring
            ' GetPayload.
            SessionSID = New SecurityIdentifier(Payload(0))
            ProcessId = Integer.Parse(Payload(1))
        End Sub

        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            Return {SessionSID.ToString,
                    ProcessId.ToString}
        End Function

        Public Shared Function Prepare() As InstanceEnd
            Dim ret As New InstanceEnd
            ret.SessionSID = MySession.SID
            ret.ProcessId = Process.GetCurrentProcess.Id
            Return ret
        End Function

        ''' <summary>
        ''' The session is given explicitly, so this process can report the end for a session other
        ''' than its own.
        ''' </summary>
        Public Shared Function HardwareSwitchPrepare(SessionSID As SecurityIdentifier) As InstanceEnd
            Dim ret As New InstanceEnd
            ret.SessionSID = SessionSID
            ret.ProcessId = Process.GetCurrentProcess.Id
            Return ret
        End Function

    End Class

End Namespace
