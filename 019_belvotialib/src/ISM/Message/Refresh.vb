' Asks other stations to refresh, carrying option flags and optionally the site configuration
' text, its last-modified time and a licence. There are two encodings. GetPayload and
' Create(Stream) use a binary layout, while GetPayloadParts and Create(String()) use a list of
' text fields with the settings and licence in Base64. The public Prepare overloads both pass
' through one private builder that also stamps this station's identity.
Imports System.Text
Imports evtera.lib

Namespace ISM.Message
Public Class Refresh
  Inherits AbstractMessage

  Implements IInterStationMessage

  Public Property Options As Misc.RefreshOptions
  Public Property SiteConfigurationSettings As String
  ' When sending a raw text message, the above may use carriage-return/line-feed separators.
  ' To send so in a more compact way use the following.
  Private Property SiteConfigurationSettingsAsBytes As Byte()
    Get
      ' This getter is only reached from GetPayloadParts after its null-or-empty check, since
      ' Encoding.GetBytes rejects a null string.
      Return System.Text.Encoding.UTF8.GetBytes(SiteConfigurationSettings)
    End Get
    Set(value As Byte())
      ' An empty or missing byte array means no settings, matching how the other decoders treat a
      ' blank value.
      If value Is Nothing OrElse value.Length = 0 Then
        SiteConfigurationSettings = Nothing
      Else
        SiteConfigurationSettings = System.Text.Encoding.UTF8.GetString(value)
      End If
    End Set
  End Property

  Public Property SiteConfigurationLastModified As DateTime
  Public Property Licence As Licence

  Public Overrides Property SiteSpecific As Boolean Implements IInterStationMessage.SiteSpecific
    Get
      Return MyBase.SiteSpecific
    End Get
    Set(value As Boolean)
      MyBase.SiteSpecific = value
    End Set
  End Property

  Public Sub Create(fromStream As IO.Stream) Implements IInterStationMessage.Create
    If fromStream Is Nothing Then Throw New ArgumentNullException(NameOf(fromStream))

    Using rdr As New IO.BinaryReader(fromStream)
      ' Options travel as a raw Int32, so flag combinations survive unchanged.
      _Options = rdr.ReadInt32

      ' Every field after the options is optional. An absent field leaves the property unchanged,
      ' and an empty settings string becomes Nothing.
      If Me.bytesRemaining(rdr) >= 1 Then
        _SiteConfigurationSettings = rdr.ReadString
        If String.IsNullOrEmpty(_SiteConfigurationSettings) Then
          _SiteConfigurationSettings = Nothing
        End If
      End If

      ' Fewer than 8 bytes left means no timestamp was sent, so DateTime.MinValue is used.
      If Me.bytesRemaining(rdr) < 8 Then
        _SiteConfigurationLastModified = DateTime.MinValue
      Else
        _SiteConfigurationLastModified = New DateTime(rdr.ReadInt64)
      End If

      If Me.bytesRemaining(rdr) >= 1 Then
        Dim licenceLength As Integer = rdr.ReadInt32
        ' Guards ReadBytes against a negative or oversized licence length. For example, 500 with
        ' 40 bytes left throws InvalidDataException.
        If licenceLength < 0 OrElse licenceLength > Me.bytesRemaining(rdr) Then
          Throw New IO.InvalidDataException("licence length out of range")
        End If
        If licenceLength = 0 Then
          _Licence = Nothing
        Else
          _Licence = Licence.FromBytes(rdr.ReadBytes(licenceLength), Licence.ProtectionMeasure.Default)
        End If
      End If
    End Using
  End Sub

  Public Function GetPayload() As IO.Stream Implements IInterStationMessage.GetPayload
    Dim buf As New IO.MemoryStream
    Dim s As New IO.BinaryWriter(buf)

    s.Write(CInt(Me._Options))

    ' Nothing is written as an empty string, which Create reads back as Nothing, so both values
    ' round-trip the same way.
    If Me._SiteConfigurationSettings Is Nothing Then
      s.Write(String.Empty)
    Else
      s.Write(Me._SiteConfigurationSettings)
    End If

    s.Write(Me._SiteConfigurationLastModified.Ticks)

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
  ''' Common builder for the public overloads. It sets every payload field and then this station's
  ''' ID and IP.
  ''' </summary>
  Private Shared Function Prepare(options As Misc.RefreshOptions, siteConfigurationSettings As String, siteConfigurationLastModified As DateTime, licenceData As Licence) As Refresh
    Dim network As MyNetwork = MyNetwork.GetInstance
    Dim m As New Refresh

    m.Options = options
    m.SiteConfigurationSettings = siteConfigurationSettings
    m.SiteConfigurationLastModified = siteConfigurationLastModified
    m.Licence = licenceData

    m.StationId = Configuration.station_settings.Fetch.DeviceId
    m.StationIP = network.IPAddress

    Return m
  End Function

  Public Shared Function Prepare(options As Misc.RefreshOptions) As Refresh
    ' Nothing for a DateTime parameter is DateTime.MinValue, so the timestamp goes out as 0 ticks.
    ' The stored licence is fetched only when the Licence flag is set; otherwise none is sent.
    Return Prepare(options, Nothing, Nothing, If((options And Misc.RefreshOptions.Licence) = 0, Nothing, Licence.Fetch))
  End Function

  Public Shared Function Prepare(licenceData As Licence) As Refresh
    If licenceData Is Nothing Then Throw New ArgumentNullException(NameOf(licenceData))

    ' Sends only the Licence flag with the given licence and no settings.
    Return Prepare(Misc.RefreshOptions.Licence, Nothing, Nothing, licenceData)
  End Function

  Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts
    ' Fields are in the order Create(String()) expects. The settings are Base64 of their UTF-8
    ' bytes, so line breaks in them do not disturb a text message. The timestamp goes as raw
    ' ticks.
    Return New Object() {Me._Options,
                         If(String.IsNullOrEmpty(Me._SiteConfigurationSettings), Nothing, Convert.ToBase64String(SiteConfigurationSettingsAsBytes)),
                         Me._SiteConfigurationLastModified.Ticks,
                         If(Me._Licence Is Nothing, Nothing, Me._Licence.ToBase64(Licence.ProtectionMeasure.Default))
                        }
  End Function

  Private ReadOnly Property MessageType As ISM.MessageType Implements IInterStationMessage.MessageType
    Get
      Return ISM.MessageType.Refresh
    End Get
  End Property

  Public Property StationId As Net.NetworkInformation.PhysicalAddress Implements IInterStationMessage.StationId
  Public Property StationIP As Net.IPAddress Implements IInterStationMessage.StationIP

  Public Sub Create(fromParts() As String) Implements IInterStationMessage.Create
    ' Only the options field is required. Each further part is applied only if present, and parts
    ' left out keep the instance's current values.
    If fromParts.Length < 1 Then Throw New ArgumentOutOfRangeException(NameOf(fromParts), "insufficient fields")

    ' Enum.Parse accepts a member name, comma-separated names or a numeric string.
    _Options = [Enum].Parse(GetType(Misc.RefreshOptions), fromParts(0))

    If fromParts.Length >= 2 Then
      If String.IsNullOrEmpty(fromParts(1)) Then
        _SiteConfigurationSettings = Nothing ' blank string parses as this
      Else
        ' Decoding goes through the byte-array setter, which turns the UTF-8 bytes back into text.
        SiteConfigurationSettingsAsBytes = Convert.FromBase64String(fromParts(1))
      End If
    End If

    If fromParts.Length >= 3 Then
      ' The tick count written by GetPayloadParts is restored exactly here.
      _SiteConfigurationLastModified = New DateTime(Convert.ToInt64(fromParts(2)))
    End If

    If fromParts.Length >= 4 Then
      If String.IsNullOrEmpty(fromParts(3)) Then
        _Licence = Nothing ' licence has not... or does that mean empty?
      Else
        _Licence = Licence.FromBase64(fromParts(3), Licence.ProtectionMeasure.Default)
      End If
    End If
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
