' Carries a station's announcement that it is master, together with the site configuration
' timestamp, its file version and a Joker. Prepare fills a new message from the local network
' singleton and configuration. GetPayload writes the fields in a fixed order, and Create reads
' them back in that same order from a received stream. GetPayloadParts exposes the same three
' values, in that order, as an object array.
Imports evtera.lib

Namespace ISM.Message
Public Class IAmMaster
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

  ' Add properties for the master "parameters"

  Public Property SiteConfigurationLastModified As DateTime
  Public Property Version As Version
  Public Property Joker As Joker

  ''' <summary>
  ''' Reads the layout that GetPayload writes, and every field after the filler is optional, so
  ''' shorter payloads still parse. With fewer than 8 bytes left the timestamp becomes
  ''' DateTime.MinValue, and a missing or empty Joker string leaves Joker as Nothing. Disposing the
  ''' BinaryReader also closes fromStream.
  ''' </summary>
  Public Sub Create(fromStream As IO.Stream) Implements IInterStationMessage.Create
    If fromStream Is Nothing Then Throw New ArgumentNullException(NameOf(fromStream))

    Using rdr As New IO.BinaryReader(fromStream)
      ' Discards the leading filler string that GetPayload writes first.
      Dim strFiller As String = rdr.ReadString

      If Me.bytesRemaining(rdr) < 8 Then
        _SiteConfigurationLastModified = DateTime.MinValue
      Else
        _SiteConfigurationLastModified = New DateTime(rdr.ReadInt64)
      End If

      _Version = Nothing
      If Me.bytesRemaining(rdr) >= 1 Then
        _Version = New Version(rdr.ReadString)
      End If

      _Joker = Nothing
      If Me.bytesRemaining(rdr) >= 1 Then
        Dim strJoker As String = rdr.ReadString

        If Not String.IsNullOrEmpty(strJoker) Then
          _Joker = Joker.FromRelativeString(strJoker)
        End If
      End If

    End Using
  End Sub

  Public Function GetPayload() As IO.Stream Implements IInterStationMessage.GetPayload
    Dim buf As New IO.MemoryStream
    Dim s As New IO.BinaryWriter(buf)

    s.Write(String.Empty) ' filler for compatibility with NotifyStateChange
    ' Ticks round-trip exactly through the DateTime(Int64) constructor used in Create.
    s.Write(Me._SiteConfigurationLastModified.Ticks)
    s.Write(Me._Version.ToString)
    s.Write(If(Me._Joker Is Nothing, String.Empty, Me._Joker.ToRelativeString))
    s.Flush()

    ' The stream position is left at the end of the written data, so a reader must rewind it
    ' before reading.
    Return buf
  End Function

  ''' <summary>
  ''' A Joker is required. Station identity, the site settings' last write time and this program's
  ''' file version are taken from local configuration at call time.
  ''' </summary>
  Public Shared Function Prepare(j As Joker) As IAmMaster
    If j Is Nothing Then Throw New ArgumentNullException(NameOf(j))

    Dim network As MyNetwork = MyNetwork.GetInstance
    Dim m As New IAmMaster

    ' add properties for the master "parameters"
    m.StationIP = network.IPAddress
    m.StationId = Configuration.station_settings.Fetch.DeviceId
    m._SiteConfigurationLastModified = Configuration.site_settings.Fetch.LastWriteTime
    m.Version = VersionInfo.MyFileVersion()
    m.Joker = j

    Return m
  End Function

  Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts
    Return New Object() {Me._SiteConfigurationLastModified, Me._Version, Me._Joker}
  End Function

  Public ReadOnly Property MessageType As ISM.MessageType Implements IInterStationMessage.MessageType
    Get
      Return ISM.MessageType.IamMaster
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
