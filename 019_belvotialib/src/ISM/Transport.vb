Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports evtera.lib

Namespace ISM
''' <summary>
''' An ISM on the wire: the 23-byte Header (type, sender IP and station id, flags, site id,
''' payload length) followed by the message's payload.
''' </summary>
Public Class Wire
    Public Shared ReadOnly HeaderSize As Integer = Marshal.SizeOf(GetType(ISM.Header))

    ''' <summary>The header and payload of msg; the header holds this station's licence site when msg is
    ''' SiteSpecific, else zeros.</summary>
    Public Shared Function ToBytes(msg As IInterStationMessage) As Byte()
        Dim payload() As Byte = CType(msg.GetPayload, MemoryStream).ToArray
        If payload.Length > Int16.MaxValue Then Throw New ArgumentException("ISM payload too long", NameOf(msg))
        Dim h As New ISM.Header With {
            .Type = msg.MessageType,
            .IP = If(msg.StationIP Is Nothing, New Byte(3) {}, msg.StationIP.GetAddressBytes),
            .MAC = If(msg.StationId Is Nothing, New Byte(5) {}, msg.StationId.GetAddressBytes),
            .Flags = CObj(msg).HeaderFlags,
            .SiteId = SiteToBytes(If(msg.SiteSpecific, Licence.Fetch.SiteId, SiteId.Empty)),
            .PayloadLength = CShort(payload.Length)}
        Dim result(HeaderSize + payload.Length - 1) As Byte
        Dim p As IntPtr = Marshal.AllocHGlobal(HeaderSize)
        Try
            Marshal.StructureToPtr(h, p, False)
            Marshal.Copy(p, result, 0, HeaderSize)
        Finally
            Marshal.FreeHGlobal(p)
        End Try
        Array.Copy(payload, 0, result, HeaderSize, payload.Length)
        Return result
    End Function

    ''' <summary>
    ''' The message in data with StationId, StationIP and HeaderFlags from its header; Nothing for
    ''' a type without a class, or for a site other than siteFilter (a header without a site, and
    ''' SiteId.AllSites as filter, let every message through).
    ''' </summary>
    Public Shared Function FromBytes(data() As Byte, siteFilter As SiteId) As IInterStationMessage
        If data.Length < HeaderSize Then Throw New InvalidDataException("ISM shorter than its header")
        Dim h As ISM.Header
        Dim p As IntPtr = Marshal.AllocHGlobal(HeaderSize)
        Try
            Marshal.Copy(data, 0, p, HeaderSize)
            h = CType(Marshal.PtrToStructure(p, GetType(ISM.Header)), ISM.Header)
        Finally
            Marshal.FreeHGlobal(p)
        End Try
        If h.PayloadLength < 0 OrElse data.Length < HeaderSize + h.PayloadLength Then Throw New InvalidDataException("ISM payload length out of range")
        Dim t As Type = ISM.MessageTypeEnumToType(h.Type)
        If t Is Nothing Then Return Nothing
        Dim msg = CType(Activator.CreateInstance(t), IInterStationMessage)
        Dim site As SiteId = SiteFromBytes(h.SiteId)
        If Not site.Equals(SiteId.Empty) AndAlso Not SiteId.AllSites.Equals(siteFilter) AndAlso Not site.Equals(siteFilter) Then Return Nothing
        msg.Create(New MemoryStream(data, HeaderSize, h.PayloadLength))
        msg.StationId = New PhysicalAddress(h.MAC)
        msg.StationIP = New IPAddress(h.IP)
        CObj(msg).HeaderFlags = h.Flags
        Return msg
    End Function

    ''' <summary>Reads one message (header, then payload) from a stream.</summary>
    Public Shared Function Read(stream As Stream, siteFilter As SiteId) As IInterStationMessage
        Dim head() As Byte = ReadExactly(stream, HeaderSize)
        Dim length As Integer = BitConverter.ToInt16(head, HeaderSize - 2)
        Dim data(HeaderSize + Math.Max(length, 0) - 1) As Byte
        Array.Copy(head, data, HeaderSize)
        Array.Copy(ReadExactly(stream, Math.Max(length, 0)), 0, data, HeaderSize, Math.Max(length, 0))
        Return FromBytes(data, siteFilter)
    End Function

    Private Shared Function ReadExactly(stream As Stream, count As Integer) As Byte()
        Dim buf(count - 1) As Byte
        Dim off As Integer = 0
        Do While off < count
            Dim n As Integer = stream.Read(buf, off, count - off)
            If n = 0 Then Throw New EndOfStreamException("ISM cut short")
            off += n
        Loop
        Return buf
    End Function

    ''' <summary>The 6 header bytes of a site id: its number, most significant byte first; zero for none.</summary>
    Public Shared Function SiteToBytes(site As SiteId) As Byte()
        Dim result(5) As Byte
        If site Is Nothing OrElse Not SiteId.Valid(site.Value) Then Return result
        Dim n As ULong = ULong.Parse(site.Value)
        For i As Integer = 5 To 0 Step -1
            result(i) = CByte(n And &HFFUL)
            n >>= 8
        Next
        Return result
    End Function

    Public Shared Function SiteFromBytes(data() As Byte) As SiteId
        Dim n As ULong = 0
        For Each b As Byte In data
            n = (n << 8) Or b
        Next
        Return If(n = 0, SiteId.Empty, New SiteId(n.ToString))
    End Function
End Class

''' <summary>
''' Listens on a TCP port for messages, one per connection. A handler that sets MsgOut replies on the
''' same connection.
''' </summary>
Public Class TCPIn
    Private ReadOnly _listener As TcpListener
    Private ReadOnly _siteFilter As SiteId

    Public Event OnErrorEvent(sender As Object, e As InterStationMessageErrorEventArgs)
    Public Event OnMessageReceivedEvent(sender As Object, e As InterStationMessageReceivedEventArgs)

    ''' <summary>Port 0 takes a free port: ClientEndPoint tells which.</summary>
    Public Sub New(address As IPAddress, port As Integer, siteFilter As SiteId)
        _siteFilter = siteFilter
        _listener = New TcpListener(address, port)
        _listener.Start()
        Dim t As New Threading.Thread(AddressOf Listen) With {.IsBackground = True, .Name = "TCPIn"}
        t.Start()
    End Sub

    Public ReadOnly Property ClientEndPoint As IPEndPoint
        Get
            Return CType(_listener.LocalEndpoint, IPEndPoint)
        End Get
    End Property

    Private Sub Listen()
        Do
            Dim client As TcpClient
            Try
                client = _listener.AcceptTcpClient()
            Catch ex As Exception
                Return ' closed
            End Try
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(client))
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim from = CType(client.Client.RemoteEndPoint, IPEndPoint)
        Try
            Using client
                Dim stream = client.GetStream
                Dim msg = Wire.Read(stream, _siteFilter)
                If msg Is Nothing Then Return
                Dim e As New InterStationMessageReceivedEventArgs(from, msg)
                RaiseEvent OnMessageReceivedEvent(Me, e)
                If e.MsgOut IsNot Nothing Then
                    Dim reply() As Byte = Wire.ToBytes(e.MsgOut)
                    stream.Write(reply, 0, reply.Length)
                End If
            End Using
        Catch ex As Exception
            RaiseEvent OnErrorEvent(Me, New InterStationMessageErrorEventArgs(from, ex))
        End Try
    End Sub

    Public Sub Close()
        _listener.Stop()
    End Sub
End Class

''' <summary>Sends messages as UDP datagrams (broadcast allowed), stamped with this station's licence site.</summary>
Public Class UDPOut
    Private ReadOnly _client As UdpClient

    Public Sub New(localAddress As IPAddress, localPort As Integer)
        _client = New UdpClient(New IPEndPoint(localAddress, localPort)) With {.EnableBroadcast = True}
    End Sub

    ''' <summary>Sends once, then repeatCount more times repeatInterval apart.</summary>
    Public Sub Send(msg As IInterStationMessage, remote As IPEndPoint, repeatCount As UShort, repeatInterval As TimeSpan)
        Dim data() As Byte = Wire.ToBytes(msg)
        For i As Integer = 0 To repeatCount
            If i > 0 Then Threading.Thread.Sleep(repeatInterval)
            _client.Send(data, data.Length, remote)
        Next
    End Sub

    Public Sub Close()
        _client.Close()
    End Sub
End Class
End Namespace
