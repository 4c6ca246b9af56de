' Carries a channel name and an integer count between stations in two matching encodings: a binary
' payload built by GetPayload and read back by Create(Stream), and a string-part form produced by
' GetPayloadParts and read back by Create(String()). Prepare stamps a new instance with this
' station's device id and IP address. Both decoders must read fields in the same order the
' encoders write them: name first, then count.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports evtera.lib

Namespace ISM.Message
    Public Class AvailableResponderCount
        Inherits AbstractMessage


        Implements IInterStationMessage

        Public Property ChannelName As String
        Public Property Responders As Integer

        Public Sub Create(fromStream As Stream) Implements IInterStationMessage.Create

            If fromStream Is Nothing Then Throw New ArgumentNullException(NameOf(fromStream))

            ' Disposing the reader at the end of the block also closes fromStream, so the caller
            ' cannot read on from it afterwards.
            Using reader = New BinaryReader(fromStream)
                _ChannelName = reader.ReadString()
                _Responders = reader.ReadInt32()
            End Using
        End Sub

        Public Function GetPayload() As Stream Implements IInterStationMessage.GetPayload
            Dim result As MemoryStream
            Dim writer As BinaryWriter


            result = New MemoryStream
            writer = New BinaryWriter(result)

            ' BinaryWriter prefixes the name with its UTF-8 byte length, then writes the count as
            ' four little-endian bytes; for "A" and 5 the payload is 01 41 05 00 00 00.
            writer.Write(_ChannelName)
            writer.Write(_Responders)
            writer.Flush()


            ' The stream position is left after the last byte, so a reader must seek back to zero
            ' before reading.
            Return result
        End Function

        Public Sub Create(fromParts As String()) Implements IInterStationMessage.Create
            ' Parts beyond the second are ignored; a non-numeric count makes Int32.Parse throw a
            ' FormatException.
            If fromParts.Length < 2 Then Throw New ArgumentOutOfRangeException(NameOf(fromParts), "insufficient fields")

            _ChannelName = fromParts(0)
            _Responders = Int32.Parse(fromParts(1))
        End Sub

        Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts

            Return New Object() {_ChannelName, _Responders}
        End Function

        Public Shared Function Prepare(ChannelName As String, Responders As Integer) As AvailableResponderCount
            Dim net As MyNetwork = MyNetwork.GetInstance()
            Return New AvailableResponderCount With {
                ._ChannelName = ChannelName,
                ._Responders = Responders,
                .StationId = evtera.lib.Configuration.station_settings.Fetch().DeviceId,
                .StationIP = net.IPAddress
            }
        End Function

        ''' <summary>
        ''' Private, so the type is only reachable through the IInterStationMessage interface.
        ''' </summary>
        Private ReadOnly Property MessageType As MessageType Implements IInterStationMessage.MessageType
            Get
                Return ISM.MessageType.ARCount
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
