' Stand-in for the vendor's bridge server, an IRC server (ircs:// on the internet), run on this
' machine in plain IRC (irc://): NICK, USER, JOIN, PRIVMSG to a channel, PING and QUIT. A
' channel line goes to every other member of the channel, cut to the 512 bytes of an IRC line.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class BridgeServer
    Implements IDisposable

    Const LINE_LIMIT As Integer = 512 - 2

    Private Class Connection
        Public Nick As String = "*"
        Public User As String
        Public Host As String
        Public Writer As StreamWriter
        Public ReadOnly Channels As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Property Prefix As String
            Get
                Return ":" & Nick & "!" & User & "@" & Host
            End Get
        End Property
    End Class

    Private ReadOnly _listener As TcpListener
    Private ReadOnly _connections As New List(Of Connection)

    Public Sub New(address As IPAddress, port As Integer)
        _listener = New TcpListener(address, port)
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return DirectCast(_listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub Start()
        _listener.Start()
        Dim t As New Thread(AddressOf Accept) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Accept()
        Try
            Do
                Dim client = _listener.AcceptTcpClient
                Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                t.Start()
            Loop
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        End Try
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim c As New Connection With {.Host = DirectCast(client.Client.RemoteEndPoint, IPEndPoint).Address.ToString}
        Dim quitMessage = "connection closed"
        Try
            Using client
                Dim reader As New StreamReader(client.GetStream, New UTF8Encoding(False))
                c.Writer = New StreamWriter(client.GetStream, New UTF8Encoding(False)) With {.NewLine = vbCrLf, .AutoFlush = True}
                SyncLock _connections
                    _connections.Add(c)
                End SyncLock
                Do
                    Dim line = reader.ReadLine
                    If line Is Nothing Then Exit Do
                    Dim trailing As String = Nothing
                    Dim i = line.IndexOf(" :")
                    If i >= 0 Then trailing = line.Substring(i + 2) : line = line.Substring(0, i)
                    Dim args = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                    If args.Length = 0 Then Continue Do
                    If Not Handle(c, args(0).ToUpperInvariant, args, trailing) Then
                        quitMessage = trailing
                        Exit Do
                    End If
                Loop
            End Using
        Catch ex As IOException
        Finally
            SyncLock _connections
                _connections.Remove(c)
                For Each other In _connections.Where(Function(o) o.Channels.Overlaps(c.Channels))
                    Send(other, c.Prefix & " QUIT :" & quitMessage)
                Next
            End SyncLock
        End Try
    End Sub

    ''' <summary>False ends the connection (QUIT).</summary>
    Private Function Handle(c As Connection, command As String, args As String(), trailing As String) As Boolean
        SyncLock _connections
            ' Commands are accepted before NICK and USER are both in, and any other command is
            ' dropped without a reply, where an IRC server answers 451 (not registered) or 421
            ' (unknown command).
            Select Case command
                Case "NICK"
                    Dim nick = If(args.Length > 1, args(1), trailing)
                    If _connections.Any(Function(o) o IsNot c AndAlso String.Equals(o.Nick, nick, StringComparison.OrdinalIgnoreCase)) Then
                        Send(c, ":bridge 433 " & c.Nick & " " & nick & " :Nickname is already in use")
                    Else
                        c.Nick = nick
                        Welcome(c)
                    End If
                Case "USER"
                    c.User = args(1)
                    Welcome(c)
                Case "PING"
                    Send(c, ":bridge PONG bridge :" & If(trailing, args.Skip(1).FirstOrDefault))
                Case "JOIN"
                    For Each channel In args(1).Split(","c)
                        c.Channels.Add(channel)
                        ' Only the JOIN line goes out, to every member including the joiner; an
                        ' IRC server also sends the joiner the topic and names list.
                        For Each member In _connections.Where(Function(o) o.Channels.Contains(channel))
                            Send(member, c.Prefix & " JOIN " & channel)
                        Next
                    Next
                Case "PRIVMSG"
                    Dim line = c.Prefix & " PRIVMSG " & args(1) & " :" & trailing
                    Dim bytes = Encoding.UTF8.GetBytes(line)
                    If bytes.Length > LINE_LIMIT Then line = Encoding.UTF8.GetString(bytes, 0, LINE_LIMIT)
                    ' A target that matches no channel member and no nick gets no 401 (no such
                    ' nick or channel) reply, unlike an IRC server; the line goes nowhere.
                    For Each other In _connections.Where(Function(o) o IsNot c AndAlso (o.Channels.Contains(args(1)) OrElse String.Equals(o.Nick, args(1), StringComparison.OrdinalIgnoreCase)))
                        Send(other, line)
                    Next
                Case "QUIT"
                    Return False
            End Select
        End SyncLock
        Return True
    End Function

    ''' <summary>Once both NICK and USER are in.</summary>
    Private Sub Welcome(c As Connection)
        If c.User IsNot Nothing AndAlso c.Nick <> "*" Then Send(c, ":bridge 001 " & c.Nick & " :Welcome to the bridge " & c.Prefix.Substring(1))
    End Sub

    Private Shared Sub Send(c As Connection, line As String)
        Try
            c.Writer.WriteLine(line)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Stop()
        SyncLock _connections
            For Each c In _connections
                c.Writer.BaseStream.Close()
            Next
        End SyncLock
    End Sub
End Class

Module Program
    ''' <summary>IRCBridgeServer.exe [port [address]]: 6667 on every address by default.</summary>
    Sub Main(args As String())
        Dim server As New BridgeServer(If(args.Length > 1, IPAddress.Parse(args(1)), IPAddress.Any), If(args.Length > 0, Integer.Parse(args(0)), 6667))
        server.Start()
        Console.WriteLine("bridge stand-in listening on port {0}", server.Port)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
