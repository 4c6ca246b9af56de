Imports evtera.lib
Imports evtera.lib.Configuration
Imports LukeSkywalker.IPNetwork

Namespace ISM.Message
''' <summary>
''' Carries another message from a subnet master (S) to the master of another subnet (M), which passes it on to its stations. The wrapped message keeps its own sender identity and flags; the master that takes it answers AckRelay with the ID.
''' </summary>
Public Class Relay
  Inherits AbstractMessage
  Implements IInterStationMessage

  ''' <summary>
  ''' SiteSpecific forwards to the base class. Wire.ToBytes reads it through the interface: when it
  ''' is set, the header carries this station's licence site, and otherwise it carries zeros.
  ''' </summary>
  Public Overrides Property SiteSpecific As Boolean Implements IInterStationMessage.SiteSpecific
    Get
      Return MyBase.SiteSpecific
    End Get
    Set(value As Boolean)
      MyBase.SiteSpecific = value
    End Set
  End Property

  Public Property ID As Guid
  Public Property Message As IInterStationMessage

  Public Sub Create(fromStream As IO.Stream) Implements IInterStationMessage.Create
    If fromStream Is Nothing Then Throw New ArgumentNullException(NameOf(fromStream))
    Using rdr As New IO.BinaryReader(fromStream)
      ' The fields are read in the same order that GetPayload writes them: a 16-byte ID, a type
      ' byte, a 6-byte station id, a 4-byte IP, 32-bit flags, a 32-bit length, and then the inner
      ' payload. The inner sender's identity comes from these fields, not from the Relay's own
      ' header, so it survives the hop.
      _ID = New Guid(rdr.ReadBytes(16))
      Dim inner As IInterStationMessage = CType(Activator.CreateInstance(ISM.MessageTypeEnumToType(CType(rdr.ReadByte, ISM.MessageType))), IInterStationMessage)
      inner.StationId = New Net.NetworkInformation.PhysicalAddress(rdr.ReadBytes(6))
      inner.StationIP = New Net.IPAddress(rdr.ReadBytes(4))
      ' This is late-bound through CObj because the inner message is held only as
      ' IInterStationMessage. At run time the call finds HeaderFlags on the message's own class.
      CObj(inner).HeaderFlags = CType(rdr.ReadInt32, ISM.Options)
      ' The length prefix limits the inner Create to exactly its own bytes.
      inner.Create(New IO.MemoryStream(rdr.ReadBytes(rdr.ReadInt32)))
      _Message = inner
    End Using
  End Sub

  Public Function GetPayload() As IO.Stream Implements IInterStationMessage.GetPayload
    Dim buf As New IO.MemoryStream
    Dim s As New IO.BinaryWriter(buf)
    s.Write(_ID.ToByteArray)
    s.Write(CByte(_Message.MessageType))
    ' Create reads fixed counts of 6 and 4 bytes, so the layout only holds for 6-byte station ids
    ' and IPv4 addresses.
    s.Write(_Message.StationId.GetAddressBytes)
    s.Write(_Message.StationIP.GetAddressBytes)
    s.Write(CInt(CObj(_Message).HeaderFlags))
    ' The inner payload must come back as a MemoryStream; ToArray takes all of its bytes, whatever
    ' its position. For example, a relayed Welcome has an empty payload, which gives a Relay
    ' payload of 16+1+6+4+4+4 = 35 bytes.
    Dim inner() As Byte = CType(_Message.GetPayload, IO.MemoryStream).ToArray
    s.Write(inner.Length)
    s.Write(inner)
    s.Flush()
    Return buf
  End Function

  Public Sub Create(fromParts() As String) Implements IInterStationMessage.Create
    Throw New NotImplementedException()
  End Sub

  Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts
    Return New Object() {_ID, _Message}
  End Function

  ''' <summary>
  ''' Fills the sender identity from this station's own settings.
  ''' </summary>
  Public Shared Function Prepare(message As IInterStationMessage) As Relay
    Dim m As New Relay
    ' A fresh ID is what the receiving master echoes in its AckRelay.
    m.ID = Guid.NewGuid
    m.Message = message
    ' The Relay header names this station as the sender, while the wrapped message keeps its own
    ' sender.
    m.StationIP = MyNetwork.GetInstance.IPAddress
    m.StationId = station_settings.Fetch.DeviceId
    Return m
  End Function

  Public ReadOnly Property MessageType As ISM.MessageType Implements IInterStationMessage.MessageType
    Get
      Return ISM.MessageType.Relay
    End Get
  End Property

  Public Property StationId As Net.NetworkInformation.PhysicalAddress Implements IInterStationMessage.StationId
  Public Property StationIP As Net.IPAddress Implements IInterStationMessage.StationIP

  ''' <summary>
  ''' Both the getter and the setter forward to the base, so a late-bound HeaderFlags call, such as
  ''' the one Wire makes, sees the same value either way.
  ''' </summary>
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
