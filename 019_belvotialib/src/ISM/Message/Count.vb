' Carries two Int32 counts between stations in two matching encodings: an eight-byte binary
' payload from GetPayload that Create(Stream) reads back, and a two-element part array from
' GetPayloadParts that Create(String()) parses. Prepare builds an instance stamped with this
' station's device id and IP address, taken from the network singleton and the station settings.
' Encoders and decoders must keep the same field order, WindowsStations before MobileStations.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports evtera.lib

Namespace ISM.Message
    Public Class Count
        Inherits AbstractMessage


        Implements IInterStationMessage

        Public Property WindowsStations As Integer
        Public Property MobileStations As Integer


        Public Sub Create(fromStream As Stream) Implements IInterStationMessage.Create

            If fromStream Is Nothing Then Throw New ArgumentNullException(NameOf(fromStream))

            ' The payload has no length check: ReadInt32 throws EndOfStreamException if fewer than
            ' eight bytes remain, and disposing the reader also closes fromStream.
            Using reader = New BinaryReader(fromStream)
                _WindowsStations = reader.ReadInt32()
                _MobileStations = reader.ReadInt32()
            End Using
        End Sub

        Public Function GetPayload() As Stream Implements IInterStationMessage.GetPayload
            Dim result As MemoryStream
            Dim writer As BinaryWriter


            result = New MemoryStream
            writer = New BinaryWriter(result)

            ' Each count is four little-endian bytes, so 3 and 2 become 03 00 00 00 02 00 00 00.
            writer.Write(_WindowsStations)
            writer.Write(_MobileStations)
            writer.Flush()


            ' The stream is returned positioned at its end (position 8), so callers must rewind it
            ' before reading.
            Return result
        End Function

        Public Sub Create(fromParts As String()) Implements IInterStationMessage.Create
            ' Extra parts are ignored; each of the first two must parse as an Int32, for example
            ' "3" and "2", or Int32.Parse throws.
            If fromParts.Length < 2 Then Throw New ArgumentOutOfRangeException(NameOf(fromParts), "insufficient fields")

            _WindowsStations = Int32.Parse(fromParts(0))
            _MobileStations = Int32.Parse(fromParts(1))

        End Sub

        Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts

            ' The order here must match the indexes read in Create(String()).
            Return New Object() {_WindowsStations, _MobileStations}
        End Function

        Public Shared Function Prepare(WindowsStations As Integer, MobileStations As Integer) As Count
            Dim net As MyNetwork = MyNetwork.GetInstance()
            Return New Count With {
                ._WindowsStations = WindowsStations,
                ._MobileStations = MobileStations,
                .StationId = evtera.lib.Configuration.station_settings.Fetch().DeviceId,
                .StationIP = net.IPAddress
            }
        End Function

        Private ReadOnly Property MessageType As MessageType Implements IInterStationMessage.MessageType
            Get
                Return ISM.MessageType.Count
            End Get
        End Property

        ''' <summary>
        '''     Gets or sets the Source-Station ID
        ''' </summary>
        ''' <value>The Id</value>
        Public Property StationId As PhysicalAddress Implements IInterStationMessage.StationId

        ''' <summary>
        '''     Gets or sets the Source-Station IP address
        ''' </summary>
        ''' <value>The IP address used for sending</value>
        Public Property StationIP As IPAddress Implements IInterStationMessage.StationIP

        ''' <summary>
        ''' Only forwards to the base class, adding the interface mapping; the value itself lives in
        ''' AbstractMessage.
        ''' </summary>
        Public Overrides Property SiteSpecific As Boolean Implements IInterStationMessage.SiteSpecific
            Get
                Return MyBase.SiteSpecific
            End Get
            Set(value As Boolean)
                MyBase.SiteSpecific = value
            End Set
        End Property

        ''' <summary>
        '''     Gets or sets the Header Options flags
        ''' </summary>
        Public Shadows Property HeaderFlags As Options
            Get
                Return MyBase.HeaderFlags
            End Get
            Set(value As Options)
                MyBase.HeaderFlags = value
            End Set
        End Property

    End Class
End Namespace
