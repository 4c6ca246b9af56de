Imports System.Net
Imports System.Net.Sockets
Imports System.Text


''' <summary>
''' Trace listener that accepts TCP connections and sends each written message, as UTF-8 bytes, to
''' every client connected at the time of the write.
''' </summary>
Public Class TcpTraceListener
    Inherits TraceListener

    ''' <summary>
    ''' Port used by the parameterless constructor.
    ''' </summary>
    Const DEFAULT_PORT As Integer = 8347

    Private _listener As TcpListener
    ''' <summary>
    ''' Accepted clients; each access locks the list itself, because the accept callback runs on
    ''' another thread while Write runs on the tracing thread.
    ''' </summary>
    Private _clients As New List(Of TcpClient)

    Private Sub Start(ByVal onPort As Integer)

        ' Listens on all local interfaces; if Start throws, for example because the port is taken,
        ' the exception leaves the constructor.
        _listener = New TcpListener(IPAddress.Any, onPort)
        _listener.Start()
        ' The listener travels as async state, so the callback uses the instance that started the
        ' accept.
        _listener.BeginAcceptTcpClient(AddressOf WaitForConnection,
                                       CObj(_listener))

    End Sub

    ''' <summary>
    ''' Completes one accept, starts the next one, then records the client. ObjectDisposedException
    ''' means the listener was stopped, which ends the accept chain; a SocketException only skips
    ''' this client.
    ''' </summary>
    Private Sub WaitForConnection(ByVal result As IAsyncResult)

        Dim listener As TcpListener = CType(result.AsyncState, TcpListener)
        Dim client As TcpClient
        Try
            client = listener.EndAcceptTcpClient(result)
        Catch ex_socket As SocketException
            client = Nothing
        Catch ex_obj As ObjectDisposedException
            Return
        End Try
        Try
            ' If starting the next accept throws, the method returns before the just-accepted
            ' client is added.
            listener.BeginAcceptTcpClient(AddressOf WaitForConnection,
                                          listener)
        Catch ex As Exception
            Return
        End Try
        If client Is Nothing Then Return
        SyncLock _clients
            _clients.Add(client)
        End SyncLock

    End Sub

    Public Sub New()
        Start(DEFAULT_PORT)
    End Sub

    Public Sub New(ByVal nPort As Integer)
        Start(nPort)
    End Sub

    ''' <summary>
    ''' Form used when the listener comes from configuration: initializeData must hold the port as
    ''' digits, or Convert throws FormatException.
    ''' </summary>
    Public Sub New(ByVal initializeData As String)
        Start(Convert.ToInt32(initializeData))
    End Sub

    Public Overrides Sub Write(ByVal message As String)
        Try
            ' Copying under the lock and sending outside it keeps slow sends from blocking
            ' accepts, and lets DropClient change the list during the loop.
            Dim snapshot As TcpClient()
            SyncLock _clients
                If _clients.Count = 0 Then Return
                snapshot = _clients.ToArray
            End SyncLock
            Dim data As Byte() = Encoding.UTF8.GetBytes(message)
            For Each client As TcpClient In snapshot
                ' Connected reflects only the last socket operation, so a vanished peer may pass
                ' here; the failing write below then drops it.
                If Not client.Connected Then
                    DropClient(client)
                Else
                    Try
                        Dim stream As NetworkStream = client.GetStream()
                        If stream Is Nothing Then Continue For
                        stream.Write(data, 0, data.Length)
                    Catch
                        DropClient(client)
                    End Try
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub WriteLine(ByVal message As String)
        ' Appends the platform newline so receivers can split the stream into messages by line.
        Write(message & Environment.NewLine)
    End Sub

    ''' <summary>
    ''' Remove returns False for a client already gone, so a second drop only closes it again.
    ''' </summary>
    Private Sub DropClient(ByVal client As TcpClient)
        SyncLock _clients
            _clients.Remove(client)
        End SyncLock
        client.Close()
    End Sub

    Private Sub StopListening()
        ' Stopping the listener makes the pending callback hit ObjectDisposedException, which ends
        ' the accept chain before the clients are closed.
        If _listener IsNot Nothing Then _listener.Stop()
        SyncLock _clients
            For Each client As TcpClient In _clients
                client.Close()
            Next
            _clients.Clear()
        End SyncLock
    End Sub

    Public Overrides Sub Close()
        StopListening()
        MyBase.Close()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then StopListening()
        MyBase.Dispose(disposing)
    End Sub

End Class
