Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports belvotia.lib.ISM
Imports evtera.lib
Imports evtera.lib.Configuration

''' <summary>
''' The hub's client of the bridge, an IRC server (ircs:// over TLS, irc:// plain) on which the hubs
''' of a site and its mobile stations meet in one channel. Each message goes as one channel line
''' "MessageType¬StationIP¬part¬part..." of its text form (GetPayloadParts / Create(String())),
''' shrunk to fit the IRC line; the sender's nick is "W" (or "M" for a mobile station) and its
''' station id. The counts of the stations behind the bridge are the sums of the last Count that
''' each other member sent.
''' </summary>
Public Class IRCBridge
    Implements IDisposable

    ''' <summary>
    ''' Progress of one connection: Run sets Disconnected after each attempt, Converse moves through
    ''' Connecting and Joining, and OnLine sets Joined only when the server echoes our own JOIN;
    ''' Send delivers messages only in Joined.
    ''' </summary>
    Public Enum States
        Disconnected
        Connecting
        Joining
        Joined
    End Enum

    ''' <summary>
    ''' Joins the type, the station IP and the payload parts of a channel line, and FromText splits
    ''' on it again, so a part containing this character would come back as extra parts.
    ''' </summary>
    Const SEPARATOR As Char = "¬"c
    ''' <summary>An IRC line is at most 512 bytes with its CR LF; the server puts the sender's
    ''' ":nick!user@host " in front of each line it relays, with a host name of up to 63 bytes.</summary>
    Const LINE_LIMIT As Integer = 512 - 2
    Const HOST_RESERVE As Integer = 63
    ''' <summary>
    ''' Applied only after every server in the list has failed once; between the servers of one
    ''' pass, Run retries at once.
    ''' </summary>
    Const RECONNECT_DELAY_MSECS As Integer = 10000

    ''' <summary>
    ''' Raised on the IRCBridge thread, from OnLine or from Run after a disconnect, so handlers run
    ''' there and not on the caller's thread.
    ''' </summary>
    Public Event IRCBridgeCountChanged(sender As Object, e As IRCBridgeCountChangedEventArgs)
    Public Event IRCBridgeMessageReceived(sender As Object, e As IRCBridgeMessageReceivedEventArgs)

    Private ReadOnly _traceSource As TraceSource
    Private ReadOnly _servers As New List(Of Uri)
    Private ReadOnly _pingFrequencySecs As Integer
    Private ReadOnly _periodToWaitToJoin As Integer
    ''' <summary>
    ''' Keyed by nick, ignoring case, so each member counts once; entries are removed on PART, QUIT
    ''' or KICK and all are cleared on each disconnect.
    ''' </summary>
    Private ReadOnly _counts As New Dictionary(Of String, Message.Count)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Holds the latest Count and ARCount given to Send, even while not joined, so OnLine can send
    ''' them again on the next JOIN.
    ''' </summary>
    Private ReadOnly _lastSent As New Dictionary(Of MessageType, IInterStationMessage)
    ''' <summary>
    ''' Set by Dispose; Run checks it between connection attempts.
    ''' </summary>
    Private ReadOnly _stop As New ManualResetEvent(False)
    Private _thread As Thread
    ''' <summary>
    ''' Replaced on each connection; the watchdog closes it to end a stalled connection.
    ''' </summary>
    Private _client As TcpClient
    Private _writer As StreamWriter
    ''' <summary>
    ''' Starts as W plus the device id; OnLine appends an underscore each time the server reports
    ''' the nick as taken.
    ''' </summary>
    Private _nick As String
    ''' <summary>
    ''' Updated for every line read; the watchdog gives up when this is older than two ping periods.
    ''' </summary>
    Private _lastReceived As Date
    ''' <summary>
    ''' Set by the watchdog before it closes the socket, so Run reports this reason instead of the
    ''' exception the read then throws.
    ''' </summary>
    Private _closedBecause As String

    Public ReadOnly Property State As States = States.Disconnected
    Public ReadOnly Property Server As Uri
    Public ReadOnly Property Channel As String
    Public ReadOnly Property LastError As String
    Public ReadOnly Property VirtualStationCountW As Integer
    Public ReadOnly Property VirtualStationCountM As Integer

    ''' <summary>Takes the servers, channel and timings from site.xml: its bridge, then the primary
    ''' and the alternate bridge, tried in turn; the channel of the licence's site.</summary>
    Public Sub New(traceSource As TraceSource)
        Dim site = site_settings.Fetch
        _traceSource = traceSource
        ' The site's own bridge goes first, so it is tried before the primary and the alternate;
        ' Contains keeps a repeated server in the list once, e.g. bridge A, primary A, alternate B
        ' gives [A, B].
        If site.Bridge IsNot Nothing Then _servers.Add(site.Bridge.URL)
        For Each u In {site.PrimaryBridge, site.AlternateBridge}
            If Not _servers.Contains(u) Then _servers.Add(u)
        Next
        ' A ping period of zero turns off both the PING sending and the silence check in the
        ' watchdog.
        _pingFrequencySecs = If(site.Bridge Is Nothing, bridge.DEFAULT_PING_FREQUENCY_SECS, site.Bridge.PingFrequencySecs)
        ' Milliseconds: used both as the connect timeout and as the time allowed to reach Joined.
        _periodToWaitToJoin = site.PeriodToWaitToJoinBridgeChannel
        _Channel = "#site" & Licence.Fetch.SiteId.ToString
        ' OnLine reads a sender's station id from characters 1 to 12 of its nick, so this layout
        ' is what other members rely on.
        _nick = "W" & station_settings.Fetch.DeviceId.ToString
    End Sub

    Public Sub Start()
        ' A background thread, so it does not keep the process alive; Dispose stops it.
        _thread = New Thread(AddressOf Run) With {.IsBackground = True, .Name = "IRCBridge"}
        _thread.Start()
    End Sub

    ''' <summary>Sends the message to the channel; False when not joined or it cannot be made to
    ''' fit. The last Count and ARCount are sent again on each join, ours and others'.</summary>
    Public Function Send(msg As IInterStationMessage) As Boolean
        ' Stored before the state check, so a Count given while disconnected still goes out after
        ' the next join.
        If msg.MessageType = MessageType.Count OrElse msg.MessageType = MessageType.ARCount Then
            SyncLock _lastSent
                _lastSent(msg.MessageType) = msg
            End SyncLock
        End If
        If _State <> States.Joined Then Return False
        Try
            Dim prefix = "PRIVMSG " & _Channel & " :"
            ' Bytes left for the text: 510, less the PRIVMSG prefix, a 63-byte host, the nick
            ' twice (USER sends it as the user name too) and 5 more. With #site42 (prefix 17
            ' bytes) and a 13-character nick, that is 510-17-63-26-5 = 399.
            Return WriteLine(prefix & ToText(msg, LINE_LIMIT - Encoding.UTF8.GetByteCount(prefix) - HOST_RESERVE - 2 * _nick.Length - 5))
        Catch ex As Message.CannotShrinkException
            _traceSource.TraceEvent(TraceEventType.Warning, 0, "IRCBridge: {0} not sent: {1}", msg.MessageType, ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>The text line of a message, shrunk when it has more bytes than are available.</summary>
    Friend Shared Function ToText(msg As IInterStationMessage, bytesAvailable As Integer) As String
        ' Shrinks at most once, asking for exactly the excess in UTF-8 bytes, e.g. 450 bytes
        ' against 399 gives Shrink(51). If the result is still too long, or the message cannot
        ' shrink, it throws, and Send returns False.
        Dim text = Format(msg)
        Dim excess = Encoding.UTF8.GetByteCount(text) - bytesAvailable
        If excess > 0 AndAlso TypeOf msg Is IShrinkableMessage Then
            text = Format(DirectCast(msg, IShrinkableMessage).Shrink(excess, Encoding.UTF8))
            excess = Encoding.UTF8.GetByteCount(text) - bytesAvailable
        End If
        If excess > 0 Then Throw New Message.CannotShrinkException("Message too long for the bridge", text, bytesAvailable)
        Return text
    End Function

    Private Shared Function Format(msg As IInterStationMessage) As String
        ' A null StationIP becomes an empty part, which FromText turns back into Nothing.
        Dim parts As New List(Of String) From {msg.MessageType.ToString, Convert.ToString(msg.StationIP)}
        For Each part As Object In DirectCast(msg.GetPayloadParts, Object())
            ' Formatted with the invariant culture, so numbers read back the same on every
            ' station.
            parts.Add(Convert.ToString(part, Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(SEPARATOR, parts)
    End Function

    ''' <summary>The message in a channel line, with the header values a station would have sent.</summary>
    Friend Shared Function FromText(text As String, stationId As PhysicalAddress) As IInterStationMessage
        Dim parts = text.Split(SEPARATOR)
        ' Enum.Parse throws on an unknown type name; OnLine catches it and logs an unreadable
        ' line.
        Dim msg = DirectCast(Activator.CreateInstance(ISM.ISM.MessageTypeEnumToType(CType([Enum].Parse(GetType(MessageType), parts(0)), MessageType))), IInterStationMessage)
        msg.Create(parts.Skip(2).ToArray)
        msg.StationId = stationId
        msg.StationIP = If(parts(1) = "", Nothing, IPAddress.Parse(parts(1)))
        ' Late-bound, so it reaches the HeaderFlags property of whichever concrete class was
        ' created; this marks the message as relayed from the bridge.
        CObj(msg).HeaderFlags = Options.RelayedFromBridge
        Return msg
    End Function

    Private Sub Run()
        Dim attempt = 0
        Do
            ' Round-robin: with servers [A, B, C], attempts 0, 1 and 2 use A, B and C, and attempt
            ' 3 uses A again.
            _Server = _servers(attempt Mod _servers.Count)
            Try
                Converse()
            Catch ex As Exception
                _LastError = If(_closedBecause, ex.GetBaseException.Message)
                _traceSource.TraceEvent(TraceEventType.Warning, 0, "IRCBridge: {0}: {1}", _Server, ex.Message)
            End Try
            _State = States.Disconnected
            If _client IsNot Nothing Then _client.Close()
            ' Counts from the lost connection no longer hold; clearing them and then calling
            ' UpdateCounts reports zero stations behind the bridge.
            SyncLock _counts
                _counts.Clear()
            End SyncLock
            UpdateCounts()
            attempt += 1
        Loop Until _stop.WaitOne(If(attempt Mod _servers.Count = 0, RECONNECT_DELAY_MSECS, 0))
    End Sub

    Private Sub Converse()
        _State = States.Connecting
        _closedBecause = Nothing
        _client = New TcpClient
        ' If the connect does not finish within the join period, the attempt fails as a timeout
        ' and Run moves to the next server.
        If Not _client.ConnectAsync(_Server.Host, _Server.Port).Wait(_periodToWaitToJoin) Then Throw New TimeoutException("no connection")
        Dim stream As Stream = _client.GetStream
        If _Server.Scheme = "ircs" Then
            Dim ssl As New SslStream(stream)
            ' For ircs the server certificate is checked against the URI host; for irc the plain
            ' stream is kept.
            ssl.AuthenticateAsClient(_Server.Host)
            stream = ssl
        End If
        ' UTF-8 without a BOM, so no marker bytes come before the first NICK line.
        Dim reader As New StreamReader(stream, New UTF8Encoding(False))
        _writer = New StreamWriter(stream, New UTF8Encoding(False)) With {.NewLine = vbCrLf, .AutoFlush = True}
        _lastReceived = Date.UtcNow
        ' sent starts at MinValue, so when pinging is on, the first timer tick sends a PING at
        ' once.
        Dim started = _lastReceived, sent = Date.MinValue
        ' Not joined in time, or silent for two pings: give up on this server.
        Using watchdog As New Timer(
            Sub()
                ' Runs every second on a timer thread; closing the client makes the blocked
                ' ReadLine throw, which ends Converse.
                If (_State <> States.Joined AndAlso (Date.UtcNow - started).TotalMilliseconds > _periodToWaitToJoin) OrElse
                   (_pingFrequencySecs > 0 AndAlso (Date.UtcNow - _lastReceived).TotalSeconds > 2 * _pingFrequencySecs) Then
                    _closedBecause = If(_State = States.Joined, "no answer to PING", "channel not joined in time")
                    _client.Close()
                ElseIf _pingFrequencySecs > 0 AndAlso (Date.UtcNow - sent).TotalSeconds >= _pingFrequencySecs Then
                    sent = Date.UtcNow
                    WriteLine("PING :" & _nick)
                End If
            End Sub, Nothing, 1000, 1000)
            ' Registration: the server's 001 reply to NICK and USER makes OnLine send JOIN.
            WriteLine("NICK " & _nick)
            WriteLine("USER " & _nick & " 0 * :" & Environment.MachineName)
            _State = States.Joining
            Do
                Dim line = reader.ReadLine
                ' Null means the server closed the stream; the exception returns control to Run.
                If line Is Nothing Then Throw New IOException("connection closed by the bridge")
                _lastReceived = Date.UtcNow
                OnLine(line)
            Loop
        End Using
    End Sub

    ''' <summary>":nick!user@host COMMAND params :trailing"</summary>
    Private Sub OnLine(line As String)
        Dim from = ""
        If line.StartsWith(":") Then
            from = line.Substring(1, line.IndexOf(" "c) - 1).Split("!"c)(0)
            line = line.Substring(line.IndexOf(" "c) + 1)
        End If
        Dim trailing = ""
        Dim i = line.IndexOf(" :")
        ' Only the first " :" starts the trailing part, so any later " :" stays inside the text.
        If i >= 0 Then trailing = line.Substring(i + 2) : line = line.Substring(0, i)
        Dim args = line.Split(" "c)
        Select Case args(0).ToUpperInvariant
            Case "PING"
                WriteLine("PONG :" & trailing)
            Case "001"
                WriteLine("JOIN " & _Channel)
            ' 433 means the nick is in use; the retry uses W0011223344AA_, and the station id is
            ' still taken from characters 1 to 12.
            Case "433"
                _nick &= "_"
                WriteLine("NICK " & _nick)
            Case "JOIN"
                ' Only the echo of our own JOIN marks the channel as joined.
                If String.Equals(from, _nick, StringComparison.OrdinalIgnoreCase) Then
                    _State = States.Joined
                    _LastError = Nothing
                    _traceSource.TraceEvent(TraceEventType.Information, 0, "IRCBridge: joined {0} on {1}", _Channel, _Server)
                End If
                ' Runs on every JOIN, ours or another member's, so newcomers get our latest Count
                ' and ARCount. Until we are joined, Send returns False. The list is copied because
                ' Send writes to _lastSent under the same lock, which this thread already holds.
                SyncLock _lastSent
                    For Each msg In _lastSent.Values.ToList
                        Send(msg)
                    Next
                End SyncLock
            Case "PART", "QUIT", "KICK"
                SyncLock _counts
                    ' For KICK the member removed is args(2), the kicked nick; for PART and QUIT
                    ' it is the sender.
                    _counts.Remove(If(args(0) = "KICK", args(2), from))
                End SyncLock
                UpdateCounts()
            Case "PRIVMSG"
                Dim stationId As PhysicalAddress = Nothing
                Dim msg As IInterStationMessage
                Try
                    ' Characters 1 to 12 of the nick read as a hex address; a short or non-hex
                    ' nick leaves stationId Nothing and the line is still processed.
                    stationId = PhysicalAddress.Parse(from.Substring(1, 12).ToUpperInvariant)
                Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentOutOfRangeException
                End Try
                Try
                    msg = FromText(trailing, stationId)
                Catch ex As Exception
                    _traceSource.TraceEvent(TraceEventType.Warning, 0, "IRCBridge: unreadable line from {0}: {1}", from, ex.Message)
                    Return
                End Try
                If msg.MessageType = MessageType.Count Then
                    SyncLock _counts
                        ' The newest Count replaces this member's earlier one.
                        _counts(from) = DirectCast(msg, Message.Count)
                    End SyncLock
                    UpdateCounts()
                End If
                RaiseEvent IRCBridgeMessageReceived(Me, New IRCBridgeMessageReceivedEventArgs(msg, stationId))
        End Select
    End Sub

    ''' <summary>
    ''' Sums WindowsStations and MobileStations over all stored Counts, e.g. (3,1) and (2,0) give
    ''' W=5 and M=1, and raises the event only when either total has changed.
    ''' </summary>
    Private Sub UpdateCounts()
        Dim w, m As Integer
        SyncLock _counts
            w = _counts.Values.Sum(Function(c) c.WindowsStations)
            m = _counts.Values.Sum(Function(c) c.MobileStations)
        End SyncLock
        If w = _VirtualStationCountW AndAlso m = _VirtualStationCountM Then Return
        _VirtualStationCountW = w
        _VirtualStationCountM = m
        RaiseEvent IRCBridgeCountChanged(Me, New IRCBridgeCountChangedEventArgs(w, m))
    End Sub

    Private Function WriteLine(line As String) As Boolean
        Try
            ' _servers is used as the write lock, so lines from Send callers, the watchdog and the
            ' reader thread do not interleave; a closed or disposed socket gives False.
            SyncLock _servers
                _writer.WriteLine(line)
            End SyncLock
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
            Return False
        End Try
    End Function

    Public Overrides Function ToString() As String
        Select Case _State
            Case States.Joined
                Return String.Format("joined {0} on {1}; {2} Windows and {3} mobile stations via the bridge", _Channel, _Server, _VirtualStationCountW, _VirtualStationCountM)
            Case States.Disconnected
                Return String.Format("disconnected{0}", If(_LastError Is Nothing, "", " (" & _Server.ToString & ": " & _LastError & ")"))
            Case States.Joining
                Return String.Format("joining {0} on {1}", _Channel, _Server)
            Case Else
                Return String.Format("connecting to {0}", _Server)
        End Select
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' _stop is set first so Run ends once the current connection drops; closing the client
        ' unblocks ReadLine, and Join waits up to 5 s for the thread.
        _stop.Set()
        If _State = States.Joined Then WriteLine("QUIT :stopping")
        If _client IsNot Nothing Then _client.Close()
        If _thread IsNot Nothing Then _thread.Join(5000)
    End Sub
End Class
