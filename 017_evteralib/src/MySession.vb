' Reports facts about the current interactive session: whether it runs under Remote Desktop, which
' machine the user is sitting at, and the logon session's security identifier.
Imports System.Security.Principal
Imports Cassia
Imports System.Windows.Forms

Public Class MySession

    Public Shared ReadOnly Property IsRDPClient() As Boolean
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return SystemInformation.TerminalServerSession
        End Get
    End Property

    Public Shared ReadOnly Property HostName() As String
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            If IsRDPClient Then
                ' In a remote session this is the connecting client's machine name as reported by
                ' Cassia, not the name of the host running the code.
                Return (New TerminalServicesManager).CurrentSession.ClientName
            Else
                Return My.Computer.Name
            End If
        End Get
    End Property

    Public Shared ReadOnly Property SID() As SecurityIdentifier
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return obrenix.lib.LogonSessionSID.Current
        End Get
    End Property

End Class
