' Carries one optional licence between stations as a length-prefixed byte block. GetPayload writes
' a 32-bit length followed by the licence bytes, or a length of 0 when there is none, and Create
' reads that back. Both sides must use the same Licence.ProtectionMeasure.Default encoding.
Imports evtera.lib

Namespace ISM.Message
Public Class OfferLicence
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

  Public Property Licence As Licence

  Public Sub Create(fromStream As IO.Stream) Implements IInterStationMessage.Create
    If fromStream Is Nothing Then Throw New ArgumentNullException(NameOf(fromStream))

    Using rdr As New IO.BinaryReader(fromStream)
      Dim byteCount As Integer = rdr.ReadInt32
      ' The length is checked against the bytes left before reading. A negative or oversized
      ' prefix, such as 300 with only 120 bytes remaining, fails with InvalidDataException instead
      ' of producing a short read.
      If byteCount < 0 OrElse byteCount > Me.bytesRemaining(rdr) Then
        Throw New IO.InvalidDataException("licence length out of range")
      End If
      ' Zero is the marker GetPayload writes for a missing licence.
      If byteCount = 0 Then
        _Licence = Nothing
      Else
        Dim data() As Byte = rdr.ReadBytes(byteCount)
        _Licence = Licence.FromBytes(data, Licence.ProtectionMeasure.Default)
      End If
    End Using
  End Sub

  Public Function GetPayload() As IO.Stream Implements IInterStationMessage.GetPayload
    Dim buf As New IO.MemoryStream
    Dim s As New IO.BinaryWriter(buf)

    If Me._Licence Is Nothing Then
      s.Write(0) ' empty licence
    Else
      Dim data() As Byte = Me._Licence.ToBytes(Licence.ProtectionMeasure.Default)
      s.Write(data.Length)
      s.Write(data)
    End If
    s.Flush()

    Return buf
  End Function

  ''' <summary>
  ''' With Nothing as the licence, the resulting payload is just a zero length.
  ''' </summary>
  Public Shared Function Prepare(aLicence As Licence) As OfferLicence
    Dim network As MyNetwork = MyNetwork.GetInstance
    Dim m As New OfferLicence

    m.Licence = aLicence

    m.StationId = Configuration.station_settings.Fetch.DeviceId
    m.StationIP = network.IPAddress

    Return m
  End Function

  Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts
    ' The "[NULL]" text stands in for a missing licence in this parts view.
    Return New Object() {If(Me._Licence Is Nothing, "[NULL]", Me._Licence.ToString)}
  End Function

  Private ReadOnly Property MessageType As ISM.MessageType Implements IInterStationMessage.MessageType
    Get
      Return ISM.MessageType.OfferLicence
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
