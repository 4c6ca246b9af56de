' Requests a colleague list for a Windows session, sending the session SID in text form and the
' requesting process id. The parameterless Prepare passes MySession.SID to the overload, which
' rejects Nothing.
Imports System.Security.Principal

Namespace IPM.Message
    ' GetColleagueList 
    Public Class GetColleagueList
        Inherits AbstractMessage
        Implements IInterProcessMessage

        Public Const CommandName = "GetColleagueList"

        Public Property SessionSID As SecurityIdentifier
        Public Property ProcessId As Integer

        Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then Throw New ArgumentNullException("Payload")

            ' The SID travels in its S-1-... text form, which this constructor parses back; a
            ' malformed string throws.
            SessionSID = New SecurityIdentifier(Payload(0))
            ProcessId = Integer.Parse(Payload(1))
        End Sub

        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            Return {SessionSID.ToString,
                    ProcessId.ToString}
        End Function

        Public Shared Function Prepare() As GetColleagueList
            Return Prepare(MySession.SID)
        End Function

        Public Shared Function Prepare(SID As SecurityIdentifier) As GetColleagueList
            If SID Is Nothing Then Throw New ArgumentNullException("SID")

            Dim ret As New GetColleagueList
            ret.SessionSID = SID
            ' Set here, so callers cannot choose the process id.
            ret.ProcessId = Process.GetCurrentProcess.Id
            Return ret
        End Function

    End Class

End Namespace
