' Announces that an emergency has ended, sending the sender's process id, a Guid, a location name
' and a legacy-button flag as four strings. Create parses them back in the same order GetPayload
' writes them.
Namespace IPM.Message
    ' EmergencyOver 
    Public Class EmergencyOver
        Inherits AbstractMessage
        Implements IInterProcessMessage

        Public Const CommandName = "EmergencyOver"

        Public Property ProcessId As Integer
        Public Property ID As Guid
        Public Property AtLocationName As String
        Public Property FromLegacyButton As Boolean

        Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then Throw New ArgumentNullException("Payload")

            ProcessId = Integer.Parse(Payload(0))
            ' Guid.ToString produces the hyphenated form that this constructor accepts, so the
            ' value round-trips.
            ID = New Guid(Payload(1))
            AtLocationName = Payload(2)
            FromLegacyButton = Boolean.Parse(Payload(3))
        End Sub

        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            Return {ProcessId.ToString,
                    ID.ToString,
                    AtLocationName,
                    FromLegacyButton.ToString}
        End Function

        Public Shared Function Prepare(id As Guid, AtLocationName As String, fromLegacyButton As Boolean) As EmergencyOver
            Dim ret As New EmergencyOver
            ' The process id always comes from the calling process, not from a parameter.
            ret.ProcessId = Process.GetCurrentProcess.Id
            ret.ID = id
            ret.AtLocationName = AtLocationName
            ret.FromLegacyButton = fromLegacyButton
            Return ret
        End Function

    End Class

End Namespace
