' Sends a Licence to other processes as the sender's process ID plus the licence as Base64 text.
' Prepare stamps the current process ID, GetPayload encodes the licence and Create decodes it.
Option Explicit On
Option Strict On

Imports System.Diagnostics.Process

Namespace IPM.Message
Public Class SetLicence
    Inherits AbstractMessage
    Implements IInterProcessMessage

    Public Const CommandName As String = NameOf(SetLicence)

    ''' <summary>PID of the sender</summary>
    Public Property ProcessId As Integer
    Public Property Licence As Licence

    ''' <summary>Do populate this object from a string array</summary>
    Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
        If Payload Is Nothing Then
            Throw New ArgumentNullException(NameOf(Payload))
        End If
        _ProcessId = Integer.Parse(Payload(0))
        ' Decoding uses ProtectionMeasure.None, the same measure GetPayload encodes with. Both
        ' sides must pass the same measure for the text to round-trip.
        _Licence = [lib].Licence.FromBase64(Payload(1), [lib].Licence.ProtectionMeasure.None)
    End Sub

    Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
        Return {_processId.ToString(), _Licence.ToBase64([lib].Licence.ProtectionMeasure.None)}
    End Function

    ''' <summary>
    ''' aLicence is not checked here. GetPayload calls ToBase64 on it, so it must be set before the
    ''' message is sent.
    ''' </summary>
    Public Shared Function Prepare(aLicence As Licence) As SetLicence
        Dim l As New SetLicence
        l.ProcessId = GetCurrentProcess.Id
        l.Licence = aLicence
        Return l
    End Function

End Class
End Namespace
