' Announces a new instance for a session with seven fields: SID, human-present flag, process id,
' user name, host name, terminal-server flag and presentation type. GetPayload and Create share
' one positional order, so a field added to one must be added to the other at the same index.
' Prepare describes the interactive session from MySession, while HardwareSwitchPrepare builds a
' fixed record with no human present for a caller-supplied SID.
Imports System.Security.Principal

Namespace IPM.Message
    ' InstanceStart 
    Public Class InstanceStart
        Inherits AbstractMessage
        Implements IInterProcessMessage

        Public Const CommandName = "InstanceStart"

        Public Property SessionSID As SecurityIdentifier
        Public Property HumanPresent As Boolean
        Public Property ProcessId As Integer
        Public Property UserName As String
        Public Property HostName As String
        Public Property TerminalServerSession As Boolean
        Public Property Presentation As Misc.PresentationTypes

        Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then Throw New ArgumentNullException("Payload")

            SessionSID = New SecurityIdentifier(Payload(0))
            HumanPresent = Boolean.Parse(Payload(1))
            ProcessId = Integer.Parse(Payload(2))
            UserName = Payload(3)
            HostName = Payload(4)
            TerminalServerSession = Boolean.Parse(Payload(5))
            ' The presentation type travels by its enum name rather than its number, so Enum.Parse
            ' needs a member name the receiving enum defines, or it throws.
            Presentation = CType([Enum].Parse(GetType(Misc.PresentationTypes), Payload(6)), Misc.PresentationTypes)
        End Sub

        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            Return {SessionSID.ToString,
                    HumanPresent.ToString,
                    ProcessId.ToString,
                    UserName,
                    HostName,
                    CStr(TerminalServerSession),
                    Presentation.ToString}
        End Function

        Public Shared Function Prepare(humanPresent As Boolean, userName As String, presentation As Misc.PresentationTypes) As InstanceStart
            Dim ret As New InstanceStart
            ret.SessionSID = MySession.SID
            ret.HumanPresent = humanPresent
            ret.ProcessId = Process.GetCurrentProcess.Id
            ret.UserName = userName
            ' For a remote desktop client the host comes from MySession.HostName rather than the
            ' local machine name, and TerminalServerSession records which branch was taken.
            If MySession.IsRDPClient Then
                ret.HostName = MySession.HostName
            Else
                ret.HostName = My.Computer.Name
            End If
            ret.TerminalServerSession = MySession.IsRDPClient
            ret.Presentation = presentation
            Return ret
        End Function

        Public Shared Function HardwareSwitchPrepare(SessionSID As SecurityIdentifier) As InstanceStart
            Dim ret As New InstanceStart
            ret.SessionSID = SessionSID
            ret.HumanPresent = False
            ret.ProcessId = Process.GetCurrentProcess.Id
            ' The user name comes from the account running this process, not from a session user.
            ret.UserName = WindowsIdentity.GetCurrent.Name
            ret.HostName = My.Computer.Name
            ret.TerminalServerSession = False
            ret.Presentation = Misc.PresentationTypes.HardwareSwitch
            Return ret
        End Function

    End Class

End Namespace
