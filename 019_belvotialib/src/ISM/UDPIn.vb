Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports evtera.lib

Namespace ISM
''' <summary>
''' Listens on a UDP port for the messages that stations broadcast. With a duplicate filter, a
''' datagram that its sender repeats within the filter's period is passed on once.
''' </summary>
Public Class UDPIn
    Private ReadOnly _client As UdpClient
    ''' <summary>
    ''' Each datagram's header site is checked against this filter in Wire.FromBytes.
    ''' </summary>
    Private ReadOnly _siteFilter As SiteId
    Private ReadOnly _duplicates As FilterByEP
    ''' <summary>
    ''' Close sets this before it closes the socket. When Receive then throws, Listen can tell a
    ''' shutdown apart from a real receive error.
    ''' </summary>
    Private _closed As Boolean

    Public Event OnErrorEvent(sender As Object, e As InterStationMessageErrorEventArgs)
    Public Event OnMessageReceivedEvent(sender As Object, e As InterStationMessageReceivedEventArgs)

    ''' <param name="duplicates">Nothing passes every repeat on.</param>
    Public Sub New(address As IPAddress, port As Integer, siteFilter As SiteId, duplicates As FilterByEP)
        _siteFilter = siteFilter
        _duplicates = duplicates
        _client = New UdpClient(New IPEndPoint(address, port))
        ' A background thread does not keep the process alive after the foreground threads end.
        Dim t As New Threading.Thread(AddressOf Listen) With {.IsBackground = True, .Name = "UDPIn"}
        t.Start()
    End Sub

    Private Sub Listen()
        ' A single MD5 instance is used only on this thread. Its hash of the whole datagram,
        ' together with the sender endpoint, is the key the duplicate filter checks.
        Using md5 As MD5 = MD5.Create
            Do
                Dim from As New IPEndPoint(IPAddress.Any, 0)
                Dim data() As Byte
                Try
                    data = _client.Receive(from)
                Catch ex As Exception
                    ' After Close, the failed Receive ends the loop without an event; any other
                    ' receive error is reported and listening goes on.
                    If _closed Then Return
                    RaiseEvent OnErrorEvent(Me, New InterStationMessageErrorEventArgs(from, ex))
                    Continue Do
                End Try
                Try
                    ' The check runs before parsing, so the extra copies that UDPOut sends with a
                    ' repeatCount are dropped without being decoded.
                    If _duplicates IsNot Nothing AndAlso _duplicates.IsDuplicate(from, md5.ComputeHash(data), Date.Now) Then Continue Do
                    Dim msg = Wire.FromBytes(data, _siteFilter)
                    ' FromBytes returns Nothing for an unknown type or another site, and such
                    ' datagrams are dropped without any event.
                    If msg IsNot Nothing Then RaiseEvent OnMessageReceivedEvent(Me, New InterStationMessageReceivedEventArgs(from, msg))
                Catch ex As Exception
                    ' A malformed datagram raises an error event but does not stop the loop.
                    RaiseEvent OnErrorEvent(Me, New InterStationMessageErrorEventArgs(from, ex))
                End Try
            Loop
        End Using
    End Sub

    Public Sub Close()
        _closed = True
        ' Closing the socket ends the receive that is blocked in Listen.
        _client.Close()
    End Sub
End Class
End Namespace
