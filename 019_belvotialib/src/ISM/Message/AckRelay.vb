Imports evtera.lib
Imports evtera.lib.Configuration
Imports LukeSkywalker.IPNetwork

Namespace ISM.Message
''' <summary>
''' Acknowledges a Relay: the master of the remote subnet got the message with this ID.
''' </summary>
Public Class AckRelay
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
  ''' Identifier of the relayed message being acknowledged.
  ''' </summary>
  Public Property ID As Guid

  Public Sub Create(fromStream As IO.Stream) Implements IInterStationMessage.Create
    If fromStream Is Nothing Then Throw New ArgumentNullException(NameOf(fromStream))
    Using rdr As New IO.BinaryReader(fromStream)
      ' Exactly 16 bytes, the layout GetPayload writes with ToByteArray, so the Guid round-trips
      ' unchanged.
      _ID = New Guid(rdr.ReadBytes(16))
    End Using
  End Sub

  Public Function GetPayload() As IO.Stream Implements IInterStationMessage.GetPayload
    Dim buf As New IO.MemoryStream
    Dim s As New IO.BinaryWriter(buf)
    s.Write(_ID.ToByteArray)
    s.Flush()
    ' The position is left after the 16 bytes; a reader has to rewind first.
    Return buf
  End Function

  Public Sub Create(fromParts() As String) Implements IInterStationMessage.Create
    ' Parses the Guid text from the channel line, which Convert.ToString wrote as 32 hex digits in
    ' hyphenated groups.
    _ID = Guid.Parse(fromParts(0))
  End Sub

  Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts
    ' The single text part is the Guid.
    Return New Object() {_ID}
  End Function

  ''' <summary>
  ''' Fills the sender identity from this station's own settings.
  ''' </summary>
  Public Shared Function Prepare(id As Guid) As AckRelay
    ' Only the ID and the sender identity are set; SiteSpecific and HeaderFlags keep their
    ' defaults.
    Dim m As New AckRelay
    m.ID = id
    m.StationIP = MyNetwork.GetInstance.IPAddress
    m.StationId = station_settings.Fetch.DeviceId
    Return m
  End Function

  Public ReadOnly Property MessageType As ISM.MessageType Implements IInterStationMessage.MessageType
    Get
      Return ISM.MessageType.AckRelay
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
