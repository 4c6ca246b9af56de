' Stand-in for Cassia's TerminalServicesManager (Windows Terminal Services sessions). This machine
' has no terminal services: the current session is the local console session, and like a Windows
' console session it has no client, so its ClientName is empty.

Public Class TerminalServicesManager

    Public ReadOnly Property CurrentSession As TerminalServicesSession
        Get
            Return New TerminalServicesSession()
        End Get
    End Property

End Class

Public Class TerminalServicesSession

    ''' <summary>The name of the machine the session is used from; empty for the console.</summary>
    Public ReadOnly Property ClientName As String
        Get
            Return String.Empty
        End Get
    End Property

End Class
