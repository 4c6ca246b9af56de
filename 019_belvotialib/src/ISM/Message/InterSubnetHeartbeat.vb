' Exchanges a heartbeat for one subnet that lists known stations with their idle time and logon
' sessions. Prepare merges the remote stations already held with a freshly built entry for this
' station. GetPayload serialises the list as counted records, and Create rebuilds it, turning
' relative seconds back into absolute activity times. Station ID and IP use fixed sizes, 6 and 4
' bytes per station, so reader and writer must agree field by field.
Imports evtera.lib
Imports LukeSkywalker.IPNetwork

Namespace ISM.Message
Public Class InterSubnetHeartbeat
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

  ' Add properties for the "parameters" (heartbeat-specific)

  Public Property Subnet As IPNetwork
  Public ReadOnly Property Stations As StationList

  Public Sub Create(fromStream As IO.Stream) Implements IInterStationMessage.Create
    If fromStream Is Nothing Then Throw New ArgumentNullException(NameOf(fromStream))

    ' One reference time is taken before parsing so every session's LastActivity is measured from
    ' the same instant.
    Dim now As DateTime = Date.Now

    Using rdr As New IO.BinaryReader(fromStream)
      _Subnet = IPNetwork.Parse(rdr.ReadString)

      _Stations = New StationList
      ' Counting down from the written count runs the loop exactly that many times, and a count of
      ' zero or less reads no stations.
      For i As Integer = rdr.ReadInt32 To 1 Step -1
        Dim station As New Station

        ' first the station
        station.ID = New Net.NetworkInformation.PhysicalAddress(rdr.ReadBytes(6))
        station.IP = New Net.IPAddress(rdr.ReadBytes(4))
        station.PeriodSinceLastHeartbeat = TimeSpan.FromSeconds(rdr.ReadInt32)

        ' now the logon sessions
        For ii As Integer = rdr.ReadInt32 To 1 Step -1
          Dim ls As New LogonSession

          ls.SID = New Security.Principal.SecurityIdentifier(rdr.ReadString)
          ls.LocationName = rdr.ReadString
          ls.GroupId = rdr.ReadInt32

          Dim secsSince As Integer = rdr.ReadInt32
          ' Int32.MaxValue marks a session with no recorded activity. Any other value is seconds
          ' before now: for example, 90 read at 10:00:00 gives 09:58:30.
          If secsSince = Integer.MaxValue Then
            ls.LastActivity = Nothing
          Else
            ls.LastActivity = now.Subtract(TimeSpan.FromSeconds(secsSince))
          End If

          station.LogonSessions.Add(ls.SID, ls)
        Next ii

        ' add the station.
        _Stations.Add(station.ID, station)

      Next i
    End Using
  End Sub

  Public Function GetPayload() As IO.Stream Implements IInterStationMessage.GetPayload
    Dim buf As New IO.MemoryStream
    Dim s As New IO.BinaryWriter(buf)

    s.Write(_Subnet.ToString)

    s.Write(_Stations.Count)
    For Each station As Station In _Stations.Values
      s.Write(station.ID.GetAddressBytes)
      s.Write(station.IP.GetAddressBytes)
      ' CInt rounds to the nearest whole second with ties to even, so 2.5 s is sent as 2 and 3.5 s
      ' as 4.
      s.Write(CInt(station.PeriodSinceLastHeartbeat.TotalSeconds))
      s.Write(station.LogonSessions.Count)

      For Each ls As LogonSession In station.LogonSessions.Values
        s.Write(ls.SID.ToString)
        s.Write(If(ls.LocationName, String.Empty))
        s.Write(ls.GroupId)
        ' Create treats Int32.MaxValue in this field as no activity.
        s.Write(ls.SecsSinceLastActivity)
      Next ls
    Next station

    s.Flush()
    Return buf
  End Function

  ''' <summary>
  ''' Builds the message from the caller's remote station list plus an entry for this station, which
  ''' gets a fresh heartbeat and the local logon sessions.
  ''' </summary>
  Public Shared Function Prepare(subnet As IPNetwork, localSessions As LogonSessionList, remoteStations As StationList) As InterSubnetHeartbeat
    Dim network As MyNetwork = MyNetwork.GetInstance
    Dim m As New InterSubnetHeartbeat

    ' remember, first the message stuff.
    m.StationId = Configuration.station_settings.Fetch.DeviceId
    m.StationIP = network.IPAddress

    ' henceforth, the heartbeat-specific stuff
    m._Subnet = subnet

    ' we need to add this station (effectively) to the list of stations
    Dim thisStation As New Station
    thisStation.ID = Configuration.station_settings.Fetch.DeviceId
    thisStation.IP = network.IPAddress
    thisStation.HeartbeatDetected() ' tickle its idle count
    thisStation.LoadLogonSessions(localSessions)

    ' Copy the remote ones as well one last time... since these were updated by the messages.
    m._Stations = remoteStations.CopyForEnum

    ' Now remember actual list that we prepared
    If m._Stations.ContainsKey(thisStation.ID) Then
      m._Stations(thisStation.ID) = thisStation
    Else
      m._Stations.Add(thisStation.ID, thisStation)
    End If

    Return m
  End Function

  Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts
    ' Only the subnet and the station count are exposed, with a short summary text in place of the
    ' station records.
    Return New Object() {Me._Subnet, Me._Stations.Count, String.Format("<{0} station(s)>", Me._Stations.Count)}
  End Function

  ''' <summary>
  ''' Being Private, this value is reached through the IInterStationMessage interface.
  ''' </summary>
  Private ReadOnly Property MessageType As ISM.MessageType Implements IInterStationMessage.MessageType
    Get
      Return ISM.MessageType.InterSubnetHeartbeat
    End Get
  End Property

  Public Property StationId As Net.NetworkInformation.PhysicalAddress Implements IInterStationMessage.StationId
  Public Property StationIP As Net.IPAddress Implements IInterStationMessage.StationIP

  Public Sub Create(fromParts() As String) Implements IInterStationMessage.Create
    Throw New NotImplementedException()
  End Sub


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
