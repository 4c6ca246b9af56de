Imports System.Net
Imports System.Net.NetworkInformation

''' <summary>
''' A station seen on the network through its heartbeats: its device id, address, the logon
''' sessions it reported and how long ago it was last heard from.
''' </summary>
Public Class Station
    Public Property ID As PhysicalAddress
    Public Property IP As IPAddress
    Public Property HostName As String
    Public Property Version As Version

    Private _lastHeartbeat As Date = Date.UtcNow
    Private _logonSessions As New LogonSessionList

    ''' <summary>
    ''' Measured from the last heartbeat; setting it moves the last heartbeat back by that much.
    ''' </summary>
    Public Property PeriodSinceLastHeartbeat As TimeSpan
        Get
            Return Date.UtcNow.Subtract(_lastHeartbeat)
        End Get
        Set(value As TimeSpan)
            _lastHeartbeat = Date.UtcNow.Subtract(value)
        End Set
    End Property

    Public ReadOnly Property LogonSessions As LogonSessionList
        Get
            Return _logonSessions
        End Get
    End Property

    Public Sub HeartbeatDetected()
        _lastHeartbeat = Date.UtcNow
    End Sub

    ''' <summary>
    ''' Replaces the sessions with independent copies of the given ones.
    ''' </summary>
    Public Sub LoadLogonSessions(sessions As LogonSessionList)
        If sessions Is Nothing Then Throw New ArgumentNullException(NameOf(sessions))
        _logonSessions = sessions.CopyForEnum()
    End Sub

    Public Function Clone() As Station
        Dim copy = DirectCast(MemberwiseClone(), Station)
        copy._logonSessions = _logonSessions.CopyForEnum()
        Return copy
    End Function
End Class
