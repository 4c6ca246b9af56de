' Carries a new location name to other processes, tagged with the session's SID and the sender's
' process ID. Prepare takes both tags from the running process. GetPayload writes the SID, process
' ID and name in that order, and Create reads them back from the same positions.
Option Explicit On
Option Strict On

Imports System.Security.Principal.SecurityIdentifier

Imports System.Diagnostics.Process

Namespace IPM.Message
Public Class SetLocationName
    Inherits AbstractMessage
    Implements IInterProcessMessage

    Public Const CommandName As String = NameOf(SetLocationName)

    Public Property SessionSID As Security.Principal.SecurityIdentifier

    ''' <summary>PID of the sender</summary>
    Public Property ProcessId As Integer
    Public Property LocationName As String

    ''' <summary>Do populate this object from a string array</summary>
    Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
        If Payload Is Nothing Then
            Throw New ArgumentNullException(NameOf(Payload))
        End If
        ' Field 0 is the SID and field 1 the process ID, the reverse of process-ID-first messages
        ' such as Refresh. SecurityIdentifier reads the "S-1-..." text that ToString writes.
        _SessionSID = New Security.Principal.SecurityIdentifier(Payload(0))
        _ProcessId = Integer.Parse(Payload(1))
        ' The name is taken as is. A Nothing name from Prepare is sent as a Nothing element.
        _LocationName = Payload(2)
    End Sub

    ''' <summary>Get payload formatted for transmission</summary>
    Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
        Return {_sessionSid.ToString(), _processId.ToString(), _locationName}
    End Function

    ''' <summary>Prepare a message to send</summary>
    Public Shared Function Prepare(locationName As String) As SetLocationName
        Dim lo As New SetLocationName
        lo.SessionSID = MySession.SID
        lo.ProcessId = GetCurrentProcess.Id
        lo.LocationName = locationName
        Return lo
    End Function

End Class
End Namespace
