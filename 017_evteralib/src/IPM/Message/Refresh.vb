' Asks other processes to refresh, sending the sender's process ID and a RefreshOptions value as a
' two-field string array. Prepare fills it in the sender, GetPayload flattens it, and Create
' rebuilds it.
Imports evtera.[lib].Misc


Namespace IPM.Message
Public Class Refresh
    Inherits AbstractMessage
    Implements IInterProcessMessage

    Public Const CommandName As String = NameOf(Refresh)
    ''' <summary>PID of the sender</summary>
    Public Property ProcessId As Integer

    Public Property Options As RefreshOptions

    ''' <summary>Do populate this object from a string array</summary>
    Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
        If Payload Is Nothing Then
            Throw New ArgumentNullException(NameOf(Payload))
        End If

        _ProcessId = Integer.Parse(Payload(0))

        ' Enum.Parse accepts the member-name text that ToString writes in GetPayload. A value with
        ' no named member is written as its number, which Enum.Parse also accepts. Unknown text
        ' throws ArgumentException.
        _options = CType([Enum].Parse(GetType(RefreshOptions), Payload(1)), RefreshOptions)
    End Sub

    Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
        Return {_processId.ToString(), _Options.ToString()}
    End Function

    Public Shared Function Prepare(options As RefreshOptions) As Refresh
        Dim rm As New Refresh
        rm.ProcessId = System.Diagnostics.Process.GetCurrentProcess.Id
        rm.Options = options

        Return rm
    End Function

End Class
End Namespace
