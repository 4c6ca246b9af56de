' Reports how many seconds have passed since the last user activity in a session, with the session
' SID and sender process id, as three strings in the order GetPayload writes and Create reads. The
' two Prepare overloads differ only in whether the SID comes from MySession or from the caller.
Imports System.Security.Principal

Namespace IPM.Message
    ' LastUserActivity 
    Public Class LastUserActivity
        Inherits AbstractMessage
        Implements IInterProcessMessage

        Public Const CommandName = "LastUserActivity"

        Public Property SessionSID As SecurityIdentifier
        Public Property ProcessId As Integer
        Public Property SecsSinceLastActivity As Integer

        Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then Throw New ArgumentNullException("Payload")

            SessionSID = New SecurityIdentifier(Payload(0))
            ProcessId = Integer.Parse(Payload(1))
            ' Example: Prepare(90) yields a payload whose third element is "90", parsed back to 90
            ' here; a non-integer throws.
            SecsSinceLastActivity = Integer.Parse(Payload(2))
        End Sub

        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            Return {SessionSID.ToString,
                    ProcessId.ToString,
                    SecsSinceLastActivity.ToString}
        End Function

        Public Shared Function Prepare(secsSinceLastActivity As Integer) As LastUserActivity
            Dim ret As New LastUserActivity
            ret.SessionSID = MySession.SID
            ret.ProcessId = Process.GetCurrentProcess.Id
            ret.SecsSinceLastActivity = secsSinceLastActivity
            Return ret
        End Function

        ''' <summary>
        ''' Lets a caller report activity for a SID other than MySession.SID; the process id is
        ''' still the current one.
        ''' </summary>
        Public Shared Function Prepare(SID As SecurityIdentifier, secsSinceLastActivity As Integer) As LastUserActivity
            Dim ret As New LastUserActivity
            ret.SessionSID = SID
            ret.ProcessId = Process.GetCurrentProcess.Id
            ret.SecsSinceLastActivity = secsSinceLastActivity
            Return ret
        End Function

    End Class

End Namespace
