Imports evtera.lib
Imports evtera.lib.Configuration
Imports LukeSkywalker.IPNetwork

Namespace ISM.Message
''' <summary>
''' A station's periodic sign of life, with its host name, version and logon sessions.
''' </summary>
Public Class Heartbeat
  Inherits AbstractMessage
  Implements IInterStationMessage

  Public Overrides Property SiteSpecific As Boolean Implements IInterStationMessage.SiteSpecific
    Get
      Return MyBase.SiteSpecific
    End Get
    Set(value As Boolean)
      MyBase.SiteSpecific = value
    End Set
  End Property

  Public Property HostName As String
  Public Property Version As Version
  ''' <summary>
  ''' Starts as an empty list, so GetPayload writes a count of 0 when no sessions were set.
  ''' </summary>
  Public Property LogonSessions As New LogonSessionList

  Public Sub Create(fromStream As IO.Stream) Implements IInterStationMessage.Create
    If fromStream Is Nothing Then Throw New ArgumentNullException(NameOf(fromStream))
    Using rdr As New IO.BinaryReader(fromStream)
      ' Taken once so every LastActivity is measured from the same instant.
      Dim now As DateTime = Date.Now
      ' The read order has to match GetPayload: host, version, session count, then seven fields
      ' for each session.
      _HostName = rdr.ReadString
      _Version = New Version(rdr.ReadString)
      _LogonSessions = New LogonSessionList
      ' Counts down from the written count, so a count of 0 or less reads no sessions.
      For i As Integer = rdr.ReadInt32 To 1 Step -1
        Dim ls As New LogonSession
        ls.SID = New Security.Principal.SecurityIdentifier(rdr.ReadString)
        ls.UserName = rdr.ReadString
        ls.HostName = rdr.ReadString
        ls.TerminalServerSession = rdr.ReadBoolean
        ls.LocationName = rdr.ReadString
        ls.GroupId = rdr.ReadInt32
        ' Integer.MaxValue marks a session with no recorded activity.
        Dim secsSince As Integer = rdr.ReadInt32
        ls.LastActivity = If(secsSince = Integer.MaxValue, Nothing, now.AddSeconds(-secsSince))
        ' Keyed by SID, so if the same SID appears twice, the last one read is kept.
        _LogonSessions(ls.SID) = ls
      Next
    End Using
  End Sub

  Public Function GetPayload() As IO.Stream Implements IInterStationMessage.GetPayload
    Dim buf As New IO.MemoryStream
    Dim s As New IO.BinaryWriter(buf)
    s.Write(_HostName)
    s.Write(_Version.ToString)
    s.Write(_LogonSessions.Count)
    For Each ls As LogonSession In _LogonSessions.Values
      s.Write(ls.SID.ToString)
      ' Null strings are written as empty strings, because BinaryWriter.Write rejects null.
      s.Write(If(ls.UserName, String.Empty))
      s.Write(If(ls.HostName, String.Empty))
      s.Write(ls.TerminalServerSession)
      s.Write(If(ls.LocationName, String.Empty))
      s.Write(ls.GroupId)
      ' Seconds measured at send time: activity 90 s ago writes 90, and the receiver sets
      ' LastActivity to its own now less 90 s.
      s.Write(If(ls.LastActivity = Nothing, Integer.MaxValue, ls.SecsSinceLastActivity))
    Next
    s.Flush()
    Return buf
  End Function

  Public Sub Create(fromParts() As String) Implements IInterStationMessage.Create
    ' Only the host and version parts are read; the third part, the session count, is not, so
    ' LogonSessions keeps its empty list.
    _HostName = fromParts(0)
    _Version = New Version(fromParts(1))
  End Sub

  Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts
    ' Over the bridge only the number of sessions travels, not the sessions themselves.
    Return New Object() {_HostName, _Version, _LogonSessions.Count}
  End Function

  ''' <summary>
  ''' Fills the sender identity from this station's own settings.
  ''' </summary>
  Public Shared Function Prepare(sessions As LogonSessionList) As Heartbeat
    ' The host name and version are those of this machine and this build.
    Dim m As New Heartbeat
    m.HostName = My.Computer.Name
    m.Version = VersionInfo.MyFileVersion()
    m.LogonSessions = sessions
    m.StationIP = MyNetwork.GetInstance.IPAddress
    m.StationId = station_settings.Fetch.DeviceId
    Return m
  End Function

  Public ReadOnly Property MessageType As ISM.MessageType Implements IInterStationMessage.MessageType
    Get
      Return ISM.MessageType.Heartbeat
    End Get
  End Property

  Public Property StationId As Net.NetworkInformation.PhysicalAddress Implements IInterStationMessage.StationId
  Public Property StationIP As Net.IPAddress Implements IInterStationMessage.StationIP

  Public Shadows Property HeaderFlags As ISM.Options
    Get
      Return MyBase.HeaderFlags
    End Get
    Set(value As ISM.Options)
      MyBase.HeaderFlags = value
    End Set
  End Property
End Class
End Namespace
