Imports evtera.lib
Imports evtera.lib.Configuration
Imports LukeSkywalker.IPNetwork

Namespace ISM.Message
''' <summary>
''' The stations the master knows on its subnet, for a station that has just joined.
''' </summary>
Public Class NetworkSnapshot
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

  ''' <summary>
  ''' Starts as an empty list, so GetPayload writes a count of 0 when no stations were set.
  ''' </summary>
  Public Property Stations As New StationList

  Public Sub Create(fromStream As IO.Stream) Implements IInterStationMessage.Create
    If fromStream Is Nothing Then Throw New ArgumentNullException(NameOf(fromStream))
    Using rdr As New IO.BinaryReader(fromStream)
      _Stations = New StationList
      ' Counts down from the written count, so a count of 0 or less reads no stations.
      For i As Integer = rdr.ReadInt32 To 1 Step -1
        Dim station As New Station
        ' Fixed widths: 6 bytes of hardware address and then 4 bytes of IP address, read in the
        ' order GetPayload wrote them.
        station.ID = New Net.NetworkInformation.PhysicalAddress(rdr.ReadBytes(6))
        station.IP = New Net.IPAddress(rdr.ReadBytes(4))
        station.HostName = rdr.ReadString
        Dim v As String = rdr.ReadString
        ' An empty version string means the station's version is not known.
        station.Version = If(v.Length = 0, Nothing, New Version(v))
        ' Whole seconds only; fractions are lost when writing.
        station.PeriodSinceLastHeartbeat = TimeSpan.FromSeconds(rdr.ReadInt32)
        ' Keyed by ID, so if the same ID appears twice, the last one read is kept.
        _Stations(station.ID) = station
      Next
    End Using
  End Sub

  Public Function GetPayload() As IO.Stream Implements IInterStationMessage.GetPayload
    Dim buf As New IO.MemoryStream
    Dim s As New IO.BinaryWriter(buf)
    s.Write(_Stations.Count)
    For Each station As Station In _Stations.Values
      s.Write(station.ID.GetAddressBytes)
      s.Write(station.IP.GetAddressBytes)
      ' Null host names are written as empty strings, because BinaryWriter.Write rejects null.
      s.Write(If(station.HostName, String.Empty))
      s.Write(If(station.Version Is Nothing, String.Empty, station.Version.ToString))
      ' CInt rounds to the nearest second, with halves going to the even number: 12.6 s becomes 13
      ' and 12.5 s becomes 12.
      s.Write(CInt(station.PeriodSinceLastHeartbeat.TotalSeconds))
    Next
    s.Flush()
    Return buf
  End Function

  Public Sub Create(fromParts() As String) Implements IInterStationMessage.Create
    Throw New NotImplementedException()
  End Sub

  Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts
    ' Over the bridge only the station count travels, not the stations.
    Return New Object() {_Stations.Count}
  End Function

  ''' <summary>
  ''' Fills the sender identity from this station's own settings.
  ''' </summary>
  Public Shared Function Prepare(stations As StationList) As NetworkSnapshot
    ' The station list is passed in by the caller; the sender identity comes from this station's
    ' settings.
    Dim m As New NetworkSnapshot
    m.Stations = stations
    m.StationIP = MyNetwork.GetInstance.IPAddress
    m.StationId = station_settings.Fetch.DeviceId
    Return m
  End Function

  Public ReadOnly Property MessageType As ISM.MessageType Implements IInterStationMessage.MessageType
    Get
      Return ISM.MessageType.NetworkSnapshot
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
