Imports System.Net
Imports System.Net.Sockets
Imports evtera.lib

Namespace ISM
''' <summary>Sends one message over TCP and reads the reply, if the other end gives one.</summary>
Public Class TCPOut
    ''' <summary>The reply, or Nothing when the other end closes without one; throws when the other end
    ''' cannot be reached or does not answer within timeout.</summary>
    Public Shared Function Send(msg As IInterStationMessage, remote As IPEndPoint, timeout As TimeSpan, siteFilter As SiteId) As IInterStationMessage
        Using client As New TcpClient
            If Not client.ConnectAsync(remote.Address, remote.Port).Wait(timeout) Then Throw New TimeoutException(String.Format("{0} did not answer", remote))
            client.ReceiveTimeout = CInt(timeout.TotalMilliseconds)
            Dim stream = client.GetStream
            Dim data() As Byte = Wire.ToBytes(msg)
            stream.Write(data, 0, data.Length)
            Try
                Return Wire.Read(stream, siteFilter)
            Catch ex As IO.EndOfStreamException
                Return Nothing
            End Try
        End Using
    End Function
End Class
End Namespace
