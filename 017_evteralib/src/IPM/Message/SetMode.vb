' Carries a new Classifications value to other processes, tagged with the current session's SID
' and the sender's process ID. Prepare takes both tags from the running process, not from the
' caller. GetPayload writes the SID, process ID and classification name, and Create reads them
' back from the same three positions.
Imports evtera.[lib].Misc

Imports System.Security.Principal.SecurityIdentifier

Imports System.Diagnostics.Process

Namespace IPM.Message
Public Class SetMode
    Inherits AbstractMessage
    Implements IInterProcessMessage

    Public Const CommandName As String = NameOf(SetMode)

    Public Property SessionSID As Security.Principal.SecurityIdentifier


    ''' <summary>PID of the sender</summary>
    Public Property ProcessId As Integer
    Public Property Classification As Classifications

    ''' <summary>Do populate this object from a string array</summary>
    Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
        If Payload Is Nothing Then
            Throw New ArgumentNullException(NameOf(Payload))
        End If
        ' Field order is SID first, then process ID, matching GetPayload. SecurityIdentifier
        ' parses the "S-1-..." text that its ToString writes.
        _SessionSID = New Security.Principal.SecurityIdentifier(Payload(0))
        _ProcessId = Integer.Parse(Payload(1))
        ' Enum.Parse reads the member name written by ToString. It also accepts a number for an
        ' unnamed value, and it throws ArgumentException on unknown text.
        _Classification = CType([Enum].Parse(GetType(Classifications), Payload(2)), Classifications)
    End Sub

    ''' <summary>Get payload formatted for transmission</summary>
    Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
        Return {_sessionSid.ToString(), _processId.ToString(), _Classification.ToString()}
    End Function

    ''' <summary>Prepare a message to send</summary>
    Public Shared Function Prepare(classification As Classifications) As SetMode
        Dim sm As New SetMode
        sm.SessionSID = MySession.SID
        sm.ProcessId = GetCurrentProcess.Id
        sm.Classification = classification
        Return sm
    End Function

End Class
End Namespace
