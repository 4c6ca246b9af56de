' Sends site configuration text and its last-modified time to other processes, along with the
' sender's process ID. Prepare stamps the process ID, GetPayload writes the time as UTC ticks, and
' Create turns those ticks back into a UTC DateTime.
Option Explicit On
Option Strict On

Imports System.Diagnostics.Process

Namespace IPM.Message
Public Class SetSiteConfiguration
    Inherits AbstractMessage
    Implements IInterProcessMessage

    Public Const CommandName As String = NameOf(SetSiteConfiguration)

    ''' <summary>PID of the sender</summary>
    Public Property ProcessId As Integer
    Public Property SettingsData As String
    Public Property LastModified As DateTime

    ''' <summary>Do populate this object from a string array</summary>
    Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
        If Payload Is Nothing Then
            Throw New ArgumentNullException(NameOf(Payload))
        End If
        _ProcessId = Integer.Parse(Payload(0))
        _SettingsData = Payload(1)
        ' Field 2 is the UTC tick count written by GetPayload, so the rebuilt value always has
        ' Kind Utc, whatever kind the sender used.
        _LastModified = New DateTime(CLng(Payload(2)), Kind:=DateTimeKind.Utc)
    End Sub

    Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
        ' ToUniversalTime treats Local and Unspecified values as local time and leaves Utc values
        ' unchanged. For example, 12:00 Local on a UTC+2 machine travels as the ticks of 10:00 and
        ' arrives as 10:00 Utc.
        Return {_processId.ToString(), _SettingsData, CStr(_LastModified.ToUniversalTime().Ticks)}
    End Function

    Public Shared Function Prepare(theSettings As String, lastModified As DateTime) As SetSiteConfiguration
        Dim s As New SetSiteConfiguration
        s.ProcessId = GetCurrentProcess.Id
        s.SettingsData = theSettings
        s.LastModified = lastModified
        Return s
    End Function

End Class
End Namespace
