Imports System.IO
Imports System.Net
Imports System.Threading
Imports evtera.lib
Imports evtera.lib.Configuration
Imports evtera.lib.IPM
Imports belvotia.lib.ISM
Imports belvotia.lib.ISM.Message
Imports LukeSkywalker.IPNetwork
Imports IPMMessage = evtera.lib.IPM.Message

''' <summary>
''' The Hub's network side, the Physical layer: ISM with the hubs of the other stations, broadcast
''' on the subnet over UDP (udp_port, repeated udp_repeat_count times) and sent to one station over
''' TCP (tcp_port). A station says Hello when it starts, a Heartbeat with its logon sessions every
''' quarter of secs_before_station_is_considered_inactive, and Goodbye when it stops. One station of
''' the subnet is master and says so with IAmMaster; it welcomes newcomers, finds the masters of the
''' site's other subnets and relays alerts to them.
''' </summary>
Partial Public Class Hub
    ''' <summary>
    ''' Address Nothing means no master is known; the timer, the ISM handlers and the bridge code
    ''' all read it to decide who relays and who takes the part.
    ''' </summary>
    Public ReadOnly Property Master As New MasterStation
    ''' <summary>The other stations, as their heartbeats tell.</summary>
    Public ReadOnly Property Stations As New StationList
    ''' <summary>The site's other subnets; known only at the master.</summary>
    Public ReadOnly Property Subnets As New Dictionary(Of IPNetwork, SubnetStatus)

    ''' <summary>How long a starting station waits to hear of a master before it takes the part.</summary>
    Private Shared ReadOnly ElectionWait As TimeSpan = TimeSpan.FromSeconds(2)
    ''' <summary>How long a station is given to take a TCP connection.</summary>
    Private Shared ReadOnly ConnectTimeout As TimeSpan = TimeSpan.FromSeconds(1)

    ''' <summary>
    ''' _udpIn doubles as the started flag: StartNetwork returns early while it is set, and
    ''' StopNetwork clears it.
    ''' </summary>
    Private _udpIn As UDPIn
    Private _udpOut As UDPOut
    Private _tcpIn As TCPIn
    ''' <summary>
    ''' One timer drives heartbeats, ghost removal, the master election and subnet contact.
    ''' </summary>
    Private _networkTimer As Timer
    ''' <summary>When a message was last heard, this station's own broadcasts included.</summary>
    Private _heard As Date = Date.MinValue

    Private Shared ReadOnly Property HeartbeatPeriod As TimeSpan
        Get
            ' A setting of 60 gives a 15 s heartbeat; the division is floating point, so 30 gives
            ' 7.5 s.
            Return TimeSpan.FromSeconds(site_settings.Fetch.SecsBeforeStationIsConsideredInactive / 4)
        End Get
    End Property

    ''' <summary>While the network is up, the station hears its own broadcasts and its peers'.</summary>
    Private Function PeersHeard() As Boolean
        ' At a 60 s setting this is true while anything was heard in the last 30 s, two heartbeat
        ' periods; the station's own looped-back broadcasts count because _heard is set before the
        ' self check.
        Return Date.Now - _heard < HeartbeatPeriod + HeartbeatPeriod
    End Function

#Region " Start and stop "
    Private Sub StartNetwork()
        If _udpIn IsNot Nothing Then Return
        Try
            ' Interface data is refreshed first, so a network that came up since the last start is
            ' seen.
            MyNetwork.ForceRefresh()
            If Not MyNetwork.GetInstance.IsAvailable Then Throw New InvalidOperationException("no usable network interface")
            Dim site = site_settings.Fetch
            Dim siteId = Licence.Fetch.SiteId
            ' Duplicate filtering by endpoint happens only when udp_ignore_duplicates is set;
            ' otherwise each repeat of a broadcast arrives as its own message.
            _udpIn = New UDPIn(IPAddress.Any, site.UDPPort, siteId, If(site.UDPIgnoreDuplicates, New FilterByEP, Nothing))
            AddHandler _udpIn.OnMessageReceivedEvent, AddressOf OnStationMessage
            AddHandler _udpIn.OnErrorEvent, AddressOf OnStationError
            _tcpIn = New TCPIn(IPAddress.Any, site.TCPPort, siteId)
            AddHandler _tcpIn.OnMessageReceivedEvent, AddressOf OnStationMessage
            AddHandler _tcpIn.OnErrorEvent, AddressOf OnStationError
            ' Port 0 lets the system pick the sending port; replies do not come back to it.
            _udpOut = New UDPOut(IPAddress.Any, 0)
            traceSource.TraceEvent(TraceEventType.Information, 0, "Hub: network on {0}, UDP {1}, TCP {2}", MyNetwork.GetInstance.IPAddress, site.UDPPort, site.TCPPort)
            ' Hello makes the master answer with Welcome, and the first Heartbeat lets peers list
            ' this station at once, without waiting for the timer.
            Broadcast(Hello.Prepare)
            Broadcast(Heartbeat.Prepare(SessionsCopy))
            ' The first tick comes only after ElectionWait (2 s), leaving time for a master's
            ' Welcome or IAmMaster; HeartbeatPeriod is read once here, so a changed setting
            ' applies at the next start.
            _networkTimer = New Timer(AddressOf OnNetworkTimer, Nothing, ElectionWait, HeartbeatPeriod)
        Catch ex As Exception
            traceSource.TraceEvent(TraceEventType.Warning, 0, "Hub: network not started: {0}", ex.Message)
            ' A partial start is undone; StopNetwork copes with any of the fields still being
            ' Nothing.
            StopNetwork()
        End Try
    End Sub

    Private Sub StopNetwork()
        ' The timer goes first so no tick can broadcast through sockets that are about to close.
        If _networkTimer IsNot Nothing Then _networkTimer.Dispose()
        _networkTimer = Nothing
        If _udpOut IsNot Nothing Then
            Try
                ' Goodbye goes out while _udpOut is still open; a failure is only logged so the
                ' sockets still close.
                Broadcast(Goodbye.Prepare)
            Catch ex As Exception
                traceSource.TraceEvent(TraceEventType.Warning, 0, "Hub: no Goodbye: {0}", ex.Message)
            End Try
            _udpOut.Close()
        End If
        If _udpIn IsNot Nothing Then _udpIn.Close()
        If _tcpIn IsNot Nothing Then _tcpIn.Close()
        _udpOut = Nothing
        _udpIn = Nothing
        _tcpIn = Nothing
        ' Forgetting the master, stations and subnets makes the next start go through the election
        ' afresh.
        Master.Address = Nothing
        SyncLock Stations
            Stations.Clear()
        End SyncLock
        SyncLock Subnets
            Subnets.Clear()
        End SyncLock
    End Sub

    ''' <summary>Every heartbeat period: heartbeat, ghosts, master, subnets.</summary>
    Private Sub OnNetworkTimer(state As Object)
        Try
            Broadcast(Heartbeat.Prepare(SessionsCopy))
            SyncLock Stations
                ' A ghost is a station silent for the full
                ' secs_before_station_is_considered_inactive, four heartbeat periods; a silent
                ' master clears Master, so the check below makes this station take the part on the
                ' same tick.
                For Each ghost In Stations.GetGhosts(TimeSpan.FromSeconds(site_settings.Fetch.SecsBeforeStationIsConsideredInactive)).Values
                    traceSource.TraceEvent(TraceEventType.Information, 0, "Hub: station {0} ({1}) is silent", ghost.ID, ghost.IP)
                    Stations.Remove(ghost.ID)
                    If ghost.IP.Equals(Master.Address) Then Master.Address = Nothing
                Next
            End SyncLock
            ' The master repeats IAmMaster every period; a station that knows no master takes the
            ' part itself, and a stronger claim later wins it back through OnIAmMaster.
            If Master.IsMe Then
                Broadcast(IAmMaster.Prepare(Joker.FromFile))
            ElseIf Not Master.IsKnown Then
                TakeMaster()
            End If
            ' Checked again after TakeMaster, so a newly elected master starts reaching the other
            ' subnets on the same tick.
            If Master.IsMe Then ReachSubnets()
        Catch ex As Exception
            traceSource.TraceEvent(TraceEventType.Error, 0, "Hub network timer: {0}", ex)
        End Try
    End Sub
#End Region

#Region " Sending "
    Private Function SessionsCopy() As LogonSessionList
        SyncLock LogonSessions
            ' The copy is taken under the lock so a heartbeat is built from a stable list while
            ' sessions change.
            Return LogonSessions.CopyForEnum
        End SyncLock
    End Function

    Private Shared ReadOnly Property SiteFilter As SiteId
        Get
            Return Licence.Fetch.SiteId
        End Get
    End Property

    ''' <summary>Sends msg to every station of this subnet.</summary>
    Private Sub Broadcast(msg As IInterStationMessage)
        Dim out = _udpOut
        If out Is Nothing Then Return
        Dim site = site_settings.Fetch
        ' The calling thread blocks through all udp_repeat_count repeats and the
        ' udp_repeat_interval gaps between them, which is why BroadcastLater exists.
        out.Send(msg, New IPEndPoint(MyNetwork.GetInstance.Subnet.Broadcast, site.UDPPort), site.UDPRepeatCount, site.UDPRepeatInterval)
    End Sub

    ''' <summary>Broadcast on a thread of its own, for callers that must not wait for the repeats.</summary>
    Private Sub BroadcastLater(msg As IInterStationMessage)
        ' The Try matters: an exception left unhandled on a thread-pool thread ends the process.
        ThreadPool.QueueUserWorkItem(
            Sub()
                Try
                    Broadcast(msg)
                Catch ex As Exception
                    traceSource.TraceEvent(TraceEventType.Error, 0, "Hub: {0} not sent: {1}", msg.MessageType, ex.Message)
                End Try
            End Sub)
    End Sub

    Private Function SendTo(msg As IInterStationMessage, address As IPAddress, port As Integer, timeout As TimeSpan) As IInterStationMessage
        ' A TCP request with a reply; the result is what the remote hub answers, and this
        ' licence's site id goes with the request.
        Return TCPOut.Send(msg, New IPEndPoint(address, port), timeout, SiteFilter)
    End Function

    Private Sub SendToStations(msg As IInterProcessMessage)
        ' A local client's message goes three ways: to this subnet by UDP, to the other subnets'
        ' masters when this station is master, and to the bridge, which skips it when no bridge is
        ' connected.
        Dim ism As IInterStationMessage = ToStationMessage(msg)
        BroadcastLater(ism)
        If Master.IsMe Then RelayToSubnets(ism)
        SendToBridge(ism)
    End Sub

    ''' <summary>The ISM form of a local client's alert, attend or all clear.</summary>
    Private Shared Function ToStationMessage(msg As IInterProcessMessage) As IInterStationMessage
        ' Any message that is neither RaiseEmergency nor AttendingEmergency is taken as
        ' EmergencyOver; a message of yet another type makes that CType throw.
        If TypeOf msg Is IPMMessage.RaiseEmergency Then
            With CType(msg, IPMMessage.RaiseEmergency)
                Return ISM.Message.Emergency.Prepare(.ID, .CategoryName, .RaisedBySessionId, .AtLocationName, .InGroupId, .TargetGroups, .RaisedByUsername,
                                         .AtSRID, .AtPosition, .ContactTelephoneNumber, .Platform)
            End With
        ElseIf TypeOf msg Is IPMMessage.AttendingEmergency Then
            With CType(msg, IPMMessage.AttendingEmergency)
                Return AttendingEmergency.Prepare(.ID, .CategoryName, .RaisedAtStationId, .RaisedBySessionSID, .RaisedByLocationName, .RaisedInGroupId,
                                                  .TargetGroups, .ResponseFromSessionSID, .ResponseFromLocationName, .RaisedByUserName, .ResponseFromUserName,
                                                  .RaisedAtSRID, .RaisedAtPosition, .RespondersSRID, .RespondersPosition, .RaisedByPhoneNumber,
                                                  .RespondersPhoneNumber, .RaisedOnPlatform, .ResponseFromPlatform)
            End With
        Else
            With CType(msg, IPMMessage.EmergencyOver)
                Return EmergencyOver.Prepare(.ID, .AtLocationName)
            End With
        End If
    End Function

    ''' <summary>The IPM form of another station's alert, attend or all clear: the responder's station
    ''' is the sender's, and no ISM alert comes from a legacy button.</summary>
    Private Shared Function ToInstanceMessage(msg As IInterStationMessage) As IInterProcessMessage
        ' Mirrors ToStationMessage in the other direction; again anything not Emergency or
        ' AttendingEmergency is cast to EmergencyOver.
        If TypeOf msg Is ISM.Message.Emergency Then
            With CType(msg, ISM.Message.Emergency)
                Return IPMMessage.RaiseEmergency.Prepare(.ID, .CategoryName, .RaisedAtStationId, .RaisedBySessionId, .AtLocationName, .Username,
                                                         .SRID, .Position, .ContactTelephoneNumber, .Platform, .InGroupId, .TargetGroups, False)
            End With
        ElseIf TypeOf msg Is AttendingEmergency Then
            With CType(msg, AttendingEmergency)
                Return IPMMessage.AttendingEmergency.Prepare(.ID, .CategoryName, .RaisedAtStationId, .RaisedBySessionId, .RaisedByLocationName,
                                                             .RaisedInGroupId, .TargetGroups, .RaisedByUserName, .RaisedByPhoneNumber, .RaisedAtSRID,
                                                             .RaisedAt, msg.StationId, .ResponseFromSessionSID, .ResponseFromLocationName,
                                                             .ResponseFromUserName, .RespondersPhoneNumber, .RespondersSRID, .RespondersPosition,
                                                             .RaisedOnPlatform, .ResponseFromPlatform, False)
            End With
        Else
            With CType(msg, EmergencyOver)
                Return IPMMessage.EmergencyOver.Prepare(.ID, .AtLocationName, False)
            End With
        End If
    End Function
#End Region

#Region " Receiving "
    Private Sub OnStationError(sender As Object, e As InterStationMessageErrorEventArgs)
        traceSource.TraceEvent(TraceEventType.Warning, 0, "Hub ISM from {0}: {1}", e.FromIP, e.Exception.Message)
    End Sub

    Private Sub OnStationMessage(sender As Object, e As InterStationMessageReceivedEventArgs)
        Dim msg = e.MsgIn
        Try
            ' Set before the self check, so PeersHeard also counts this station's own broadcasts
            ' coming back.
            _heard = Date.Now
            ' Drops messages that carry this station's DeviceId, and UDP broadcasts from this
            ' station's own IP, which come back to it on the subnet.
            If station_settings.Fetch.DeviceId.Equals(msg.StationId) OrElse
                (TypeOf sender Is UDPIn AndAlso e.FromIP.Address.Equals(MyNetwork.GetInstance.IPAddress)) Then Return
            traceSource.TraceEvent(TraceEventType.Verbose, 0, "Hub ISM from {0}: {1}", e.FromIP, msg)
            Select Case msg.MessageType
                Case ISM.ISM.MessageType.Hello
                    HeardFrom(msg, Nothing)
                    ' The master answers every Hello, so a restarted station learns the master and
                    ' the station list over TCP.
                    If Master.IsMe Then Welcome(msg.StationIP)
                Case ISM.ISM.MessageType.Heartbeat
                    HeardFrom(msg, CType(msg, Heartbeat))
                Case ISM.ISM.MessageType.Goodbye
                    SyncLock Stations
                        Stations.Remove(msg.StationId)
                    End SyncLock
                    ' A departing master clears Master, and the next tick elects a new one.
                    If msg.StationIP.Equals(Master.Address) Then Master.Address = Nothing
                Case ISM.ISM.MessageType.IamMaster
                    HeardFrom(msg, Nothing)
                    OnIAmMaster(CType(msg, IAmMaster))
                Case ISM.ISM.MessageType.Welcome
                    ' Welcome comes by TCP only from the master, so its sender becomes Master
                    ' here; the master itself ignores one.
                    If Not Master.IsMe Then Master.Address = msg.StationIP
                Case ISM.ISM.MessageType.NetworkSnapshot
                    SyncLock Stations
                        For Each s In CType(msg, NetworkSnapshot).Stations.Values
                            ' A snapshot only adds stations not yet known; existing entries and
                            ' this station are left as they are.
                            If Not s.ID.Equals(station_settings.Fetch.DeviceId) AndAlso Not Stations.ContainsKey(s.ID) Then Stations.Add(s.ID, s)
                        Next
                    End SyncLock
                Case ISM.ISM.MessageType.Emergency, ISM.ISM.MessageType.AttendingEmergency, ISM.ISM.MessageType.EmergencyOver
                    SendToInstances(ToInstanceMessage(msg))
                    ' The master relays to the other subnets only messages not flagged
                    ' RelayedFromSubnet, so an alert relayed in from another subnet is not sent
                    ' back out; SendToBridge then skips anything flagged Relayed.
                    If Master.IsMe AndAlso (CObj(msg).HeaderFlags And ISM.ISM.Options.RelayedFromSubnet) = 0 Then RelayToSubnets(msg)
                    If Master.IsMe Then SendToBridge(msg)
                Case ISM.ISM.MessageType.Relay
                    Dim r = CType(msg, Relay)
                    ' The reply goes back on the same TCP connection; RelayTo at the sending
                    ' master needs an AckRelay with this Relay's ID.
                    e.MsgOut = AckRelay.Prepare(r.ID)
                    ' The flag is set before the rebroadcast, so this subnet's master, hearing the
                    ' inner message by UDP, does not relay it to the other subnets again.
                    CObj(r.Message).HeaderFlags = CObj(r.Message).HeaderFlags Or ISM.ISM.Options.RelayedFromSubnet
                    SendToInstances(ToInstanceMessage(r.Message))
                    BroadcastLater(r.Message)
                Case ISM.ISM.MessageType.RequestLicence
                    ' The licence goes by TCP to the requester's IP at the port named in the
                    ' request, not at tcp_port.
                    OfferLicence(e.FromIP.Address, CType(msg, RequestLicence).ReplyPort)
                Case ISM.ISM.MessageType.Count
                    HeardBridgeCount(CType(msg, ISM.Message.Count))
                Case ISM.ISM.MessageType.Refresh
                    ApplyRefresh(CType(msg, ISM.Message.Refresh))
                Case ISM.ISM.MessageType.HelloSubnet
                    If Master.IsMe Then
                        ' Only the master answers HelloSubnet, so a Discover probe is answered by
                        ' the master's address alone; other stations send no reply.
                        e.MsgOut = WelcomeToSubnet.Prepare(MyNetwork.GetInstance.Subnet)
                        Contacted(CType(msg, HelloSubnet).Subnet, msg.StationIP)
                    End If
                Case ISM.ISM.MessageType.InterSubnetHeartbeat
                    Dim h = CType(msg, InterSubnetHeartbeat)
                    MergeSubnet(h)
                    ' Over TCP the master answers another master's heartbeat with its own and
                    ' records that master; the UDP copies a master rebroadcasts are only merged.
                    If TypeOf sender Is TCPIn AndAlso Master.IsMe Then
                        Contacted(h.Subnet, msg.StationIP)
                        e.MsgOut = SubnetHeartbeat()
                    End If
            End Select
        Catch ex As Exception
            traceSource.TraceEvent(TraceEventType.Error, 0, "Hub ISM {0} from {1}: {2}", msg.MessageType, e.FromIP, ex)
        End Try
    End Sub

    ''' <summary>Notes that the sender of msg was heard; a heartbeat also tells its host name, version and sessions.</summary>
    Private Sub HeardFrom(msg As IInterStationMessage, beat As Heartbeat)
        SyncLock Stations
            Dim s As Station = Nothing
            ' The first message from an unknown station adds it; any later message only refreshes
            ' its IP and heartbeat time.
            If Not Stations.TryGetValue(msg.StationId, s) Then
                s = New Station With {.ID = msg.StationId}
                Stations.Add(s.ID, s)
                traceSource.TraceEvent(TraceEventType.Information, 0, "Hub: station {0} ({1}) joins", msg.StationId, msg.StationIP)
            End If
            s.IP = msg.StationIP
            s.HeartbeatDetected()
            ' Only a heartbeat carries host name, version and sessions; Hello and IAmMaster just
            ' mark the station as alive.
            If beat IsNot Nothing Then
                s.HostName = beat.HostName
                s.Version = beat.Version
                s.LoadLogonSessions(beat.LogonSessions)
            End If
        End SyncLock
    End Sub

    ''' <summary>The master tells a newcomer who the master is and which stations there are.</summary>
    Private Sub Welcome(address As IPAddress)
        Dim snapshot As StationList
        SyncLock Stations
            ' The station list is copied under the lock, and the sends run on the pool so the
            ' receive handler is not held up by TCP connects of up to ConnectTimeout each.
            snapshot = Stations.CopyForEnum
        End SyncLock
        Dim port As Integer = site_settings.Fetch.TCPPort
        ThreadPool.QueueUserWorkItem(
            Sub()
                Try
                    ' Welcome goes before the snapshot; if the Welcome fails, the Catch skips the
                    ' snapshot too.
                    SendTo(ISM.Message.Welcome.Prepare, address, port, ConnectTimeout)
                    SendTo(NetworkSnapshot.Prepare(snapshot), address, port, ConnectTimeout)
                Catch ex As Exception
                    traceSource.TraceEvent(TraceEventType.Warning, 0, "Hub: no Welcome to {0}: {1}", address, ex.Message)
                End Try
            End Sub)
    End Sub

    Private Sub OfferLicence(address As IPAddress, port As Integer)
        ' The licence is read on the calling thread and the sending thread captures that copy.
        Dim l = Licence.Fetch
        ThreadPool.QueueUserWorkItem(
            Sub()
                Try
                    SendTo(ISM.Message.OfferLicence.Prepare(l), address, port, ConnectTimeout)
                Catch ex As Exception
                    traceSource.TraceEvent(TraceEventType.Warning, 0, "Hub: no OfferLicence to {0}:{1}: {2}", address, port, ex.Message)
                End Try
            End Sub)
    End Sub
#End Region

#Region " Master "
    ''' <summary>
    ''' True when the sender of m rather than this station should be master: a joker in play wins
    ''' over none or an older one; else the newer site.xml, then the newer version, then the lower
    ''' station id.
    ''' </summary>
    Private Shared Function Outranks(m As IAmMaster) As Boolean
        ' The order is: jokers, then site.xml write time, then version, then station id. For
        ' example, with equal jokers, times and versions, a sender whose id string sorts first
        ' ordinally outranks this station.
        Dim mine = Joker.FromFile
        If mine.Trumps(m.Joker) Then Return False
        If mine.TrumpedBy(m.Joker) Then Return True
        Dim siteXml = site_settings.Fetch.LastWriteTime
        ' A newer site.xml at the sender wins whatever the versions; ticks are compared exactly,
        ' so any difference decides.
        If m.SiteConfigurationLastModified.Ticks <> siteXml.Ticks Then Return m.SiteConfigurationLastModified.Ticks > siteXml.Ticks
        Dim version = VersionInfo.MyFileVersion
        If m.Version <> version Then Return m.Version > version
        Return String.CompareOrdinal(m.StationId.ToString, station_settings.Fetch.DeviceId.ToString) < 0
    End Function

    Private Sub OnIAmMaster(m As IAmMaster)
        ' A master that still outranks the sender re-announces itself at once, so the sender can
        ' compare again.
        If Master.IsMe AndAlso Not Outranks(m) Then
            Broadcast(IAmMaster.Prepare(Joker.FromFile))
        ElseIf Not Master.IsMe AndAlso Joker.FromFile.Trumps(m.Joker) Then
            TakeMaster()
        Else
            If Not m.StationIP.Equals(Master.Address) Then traceSource.TraceEvent(TraceEventType.Information, 0, "Hub: master is {0}", m.StationIP)
            ' Accepting another station as master clears Subnets, which only a master keeps.
            Master.Address = m.StationIP
            Master.Joker = m.Joker
            SyncLock Subnets
                Subnets.Clear()
            End SyncLock
        End If
    End Sub

    ''' <summary>This station becomes master and says so.</summary>
    Private Sub TakeMaster()
        Dim j = Joker.FromFile
        If Not Master.IsMe Then traceSource.TraceEvent(TraceEventType.Information, 0, "Hub: this station is master")
        ' The master is known by IP, so IsMe turns false by itself if this station's address
        ' changes.
        Master.Address = MyNetwork.GetInstance.IPAddress
        Master.Joker = j
        ' The announcement goes only when the network is started; it runs on the pool because
        ' callers include the receive handler.
        If _udpOut IsNot Nothing Then BroadcastLater(IAmMaster.Prepare(j))
    End Sub
#End Region

#Region " Refresh "
    ''' <summary>Broadcasts what a refresh kept: the site configuration and/or the licence.</summary>
    Private Sub SpreadRefresh(options As evtera.lib.Misc.RefreshOptions)
        Dim m = ISM.Message.Refresh.Prepare(options)
        Dim path As String = site_settings.Fetch.FullPath
        ' Site configuration text and its UTC write time go only when the SiteSettings flag is set
        ' and the file exists; otherwise the message carries just the options.
        If (options And evtera.lib.Misc.RefreshOptions.SiteSettings) <> 0 AndAlso File.Exists(path) Then
            m.SiteConfigurationSettings = File.ReadAllText(path)
            m.SiteConfigurationLastModified = File.GetLastWriteTimeUtc(path)
        End If
        BroadcastLater(m)
    End Sub

    ''' <summary>Keeps a newer site configuration or licence from another station.</summary>
    Private Sub ApplyRefresh(m As ISM.Message.Refresh)
        Dim changed As Boolean = False
        ' The time is marked UTC because the sender read it with GetLastWriteTimeUtc; the Boolean
        ' that WriteSiteConfiguration returns counts as a change.
        If m.SiteConfigurationSettings IsNot Nothing Then changed = WriteSiteConfiguration(m.SiteConfigurationSettings, DateTime.SpecifyKind(m.SiteConfigurationLastModified, DateTimeKind.Utc))
        ' The licence is kept only when it is newer than the one in use.
        If m.Licence IsNot Nothing AndAlso m.Licence.NewerThan(Licence.Fetch) Then
            m.Licence.Persist()
            changed = True
        End If
        If changed Then
            traceSource.TraceEvent(TraceEventType.Information, 0, "Hub: settings refreshed by station {0}", m.StationId)
            ' Raised once, even when both the site configuration and the licence changed.
            RaiseEvent SettingsChanged(Me, EventArgs.Empty)
        End If
    End Sub
#End Region

#Region " Subnets "
    ''' <summary>The master keeps in touch with the master of each of the site's other subnets.</summary>
    Private Sub ReachSubnets()
        Dim own = MyNetwork.GetInstance
        For Each configured In site_settings.Fetch.Subnets.Values
            ' Skips the configured subnet that contains this station's own address.
            If IPNetwork.Contains(configured.Address, own.IPAddress) Then Continue For
            Dim s As SubnetStatus = Nothing
            SyncLock Subnets
                If Not Subnets.TryGetValue(configured.Address, s) Then
                    ' A new entry starts with LastAttemptToContact at MinValue, so the rediscovery
                    ' wait below is already over and discovery starts on this tick.
                    s = New SubnetStatus With {.Address = configured.Address, .Status = SubnetStatus.States.Undiscovered, .LastAttemptToContact = Date.MinValue}
                    Subnets.Add(s.Address, s)
                End If
            End SyncLock
            If s.Status = SubnetStatus.States.Connected Then
                ' Connected subnets exchange heartbeats on the pool, each tick, so one slow master
                ' does not delay the others.
                ThreadPool.QueueUserWorkItem(Sub() ExchangeHeartbeats(s))
            ElseIf s.Status = SubnetStatus.States.Undiscovered AndAlso s.PeriodSinceLastAttemptToContact.TotalSeconds >= site_settings.Fetch.SecsBeforeRediscoveringSubnet Then
                Discover(s, configured.ThreadsDuringDiscovery)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Says HelloSubnet to every address of the subnet, threads at a time, until its master answers
    ''' WelcomeToSubnet.
    ''' </summary>
    Private Sub Discover(s As SubnetStatus, threads As Integer)
        ' The status is set before any thread starts, so the next tick sees Discovering and does
        ' not start a second discovery.
        s.Status = SubnetStatus.States.Discovering
        s.LastAttemptToContact = Date.Now
        Dim hello = HelloSubnet.Prepare(MyNetwork.GetInstance.Subnet)
        Dim port As Integer = site_settings.Fetch.TCPPort
        ' A shared queue hands each address to exactly one thread.
        Dim addresses As New Concurrent.ConcurrentQueue(Of IPAddress)(HostsOf(s.Address))
        ' Counts the threads still running; the last one to finish settles the outcome.
        Dim running As Integer = threads
        For i As Integer = 1 To threads
            Dim t As New Thread(
                Sub()
                    Dim a As IPAddress = Nothing
                    ' Every thread stops taking addresses once Contacted sets Connected; sends
                    ' already under way still finish.
                    Do While s.Status = SubnetStatus.States.Discovering AndAlso addresses.TryDequeue(a)
                        Try
                            If TypeOf SendTo(hello, a, port, ConnectTimeout) Is WelcomeToSubnet Then Contacted(s.Address, a)
                        Catch ex As Exception
                            ' no hub at a
                        End Try
                    Loop
                    ' Interlocked.Decrement ensures only one thread sees zero.
                    If Interlocked.Decrement(running) = 0 Then
                        If s.Status = SubnetStatus.States.Connected Then
                            ' After a success the last thread makes the first heartbeat exchange;
                            ' if no address answered, the subnet goes back to Undiscovered and
                            ' waits out the rediscovery period from the start of this attempt.
                            ExchangeHeartbeats(s)
                        ElseIf s.Status = SubnetStatus.States.Discovering Then
                            s.Status = SubnetStatus.States.Undiscovered
                        End If
                    End If
                End Sub) With {.IsBackground = True, .Name = "HelloSubnet"}
            t.Start()
        Next
    End Sub

    ''' <summary>The host addresses of an IPv4 subnet.</summary>
    Private Shared Function HostsOf(subnet As IPNetwork) As List(Of IPAddress)
        Dim first() As Byte = IPAddress.Parse(subnet.ToString.Split("/"c)(0)).GetAddressBytes
        Dim last() As Byte = subnet.Broadcast.GetAddressBytes
        Array.Reverse(first)
        Array.Reverse(last)
        Dim result As New List(Of IPAddress)
        ' The network and broadcast addresses are skipped: a /24 gives .1 to .254, 254 hosts, and
        ' a /30 gives its two middle addresses.
        For n As UInteger = BitConverter.ToUInt32(first, 0) + 1UI To BitConverter.ToUInt32(last, 0) - 1UI
            Dim b() As Byte = BitConverter.GetBytes(n)
            ' Reversed back to network byte order before building the address.
            Array.Reverse(b)
            result.Add(New IPAddress(b))
        Next
        Return result
    End Function

    ''' <summary>The master of subnet is at address.</summary>
    Private Sub Contacted(subnet As IPNetwork, address As IPAddress)
        Dim s As SubnetStatus = Nothing
        SyncLock Subnets
            ' A master that says hello before this master configured or discovered that subnet
            ' gets an entry here.
            If Not Subnets.TryGetValue(subnet, s) Then
                s = New SubnetStatus With {.Address = subnet}
                Subnets.Add(subnet, s)
            End If
        End SyncLock
        ' Logged only on a new contact or when the subnet's master changes.
        If s.Status <> SubnetStatus.States.Connected OrElse Not address.Equals(s.Master) Then
            traceSource.TraceEvent(TraceEventType.Information, 0, "Hub: master of subnet {0} is {1}", subnet, address)
        End If
        s.Master = address
        s.Status = SubnetStatus.States.Connected
        ' Marks the contact time, which the rediscovery wait counts from if the subnet is later
        ' lost.
        s.LastAttemptToContact = Date.Now
    End Sub

    ''' <summary>This subnet's stations, this one included, for the master of another.</summary>
    Private Function SubnetHeartbeat() As InterSubnetHeartbeat
        Dim own = MyNetwork.GetInstance.Subnet
        SyncLock Stations
            ' SessionsCopy takes the LogonSessions lock inside the Stations lock, so here the
            ' Stations lock is taken first.
            Return InterSubnetHeartbeat.Prepare(own, SessionsCopy, Stations.InSubnet(own))
        End SyncLock
    End Function

    Private Sub ExchangeHeartbeats(s As SubnetStatus)
        s.LastAttemptToContact = Date.Now
        Try
            ' A reply of another type is ignored without marking the subnet lost; only an
            ' exception does that.
            Dim reply = TryCast(SendTo(SubnetHeartbeat(), s.Master, site_settings.Fetch.TCPPort, ConnectTimeout), InterSubnetHeartbeat)
            If reply IsNot Nothing Then MergeSubnet(reply)
        Catch ex As Exception
            Lost(s, ex.Message)
        End Try
    End Sub

    ''' <summary>Takes the stations of another subnet; the master passes them on to its own subnet.</summary>
    Private Sub MergeSubnet(h As InterSubnetHeartbeat)
        ' A heartbeat describing this station's own subnet is ignored.
        If IPNetwork.Contains(h.Subnet, MyNetwork.GetInstance.IPAddress) Then Return
        SyncLock Stations
            Stations.MergeStationsInSubnet(h.Subnet, h.Stations)
        End SyncLock
        If Master.IsMe Then
            ' Flags are replaced, not combined, and the master passes the heartbeat on so every
            ' station of its subnet learns the other subnet's stations.
            h.HeaderFlags = ISM.ISM.Options.SentBySubnetMaster
            BroadcastLater(h)
        End If
    End Sub

    ''' <summary>Hands an alert, attend or all clear to the master of every other subnet.</summary>
    Private Sub RelayToSubnets(msg As IInterStationMessage)
        Dim connected As List(Of SubnetStatus)
        SyncLock Subnets
            ' Only connected subnets are relayed to; the list is taken under the lock and each
            ' relay runs on its own pool thread.
            connected = Subnets.Values.Where(Function(s) s.Status = SubnetStatus.States.Connected).ToList
        End SyncLock
        For Each s In connected
            ThreadPool.QueueUserWorkItem(Sub() RelayTo(s, msg))
        Next
    End Sub

    ''' <summary>A master that does not answer AckRelay within period_to_wait_for_relay_response
    ''' leaves its subnet to be found again.</summary>
    Private Sub RelayTo(s As SubnetStatus, msg As IInterStationMessage)
        ' The receiving master acknowledges with this Relay's ID, which the check below compares.
        Dim r = Relay.Prepare(msg)
        r.HeaderFlags = ISM.ISM.Options.SentBySubnetMaster
        Try
            ' Waits period_to_wait_for_relay_response milliseconds for the reply.
            Dim ack = TryCast(SendTo(r, s.Master, site_settings.Fetch.TCPPort, TimeSpan.FromMilliseconds(site_settings.Fetch.PeriodToWaitForRelayResponse)), AckRelay)
            ' Any other reply, or an AckRelay carrying another ID, counts as no answer.
            If ack IsNot Nothing AndAlso ack.ID = r.ID Then Return
            Lost(s, "no AckRelay")
        Catch ex As Exception
            Lost(s, ex.Message)
        End Try
    End Sub

    Private Sub Lost(s As SubnetStatus, reason As String)
        traceSource.TraceEvent(TraceEventType.Warning, 0, "Hub: master {0} of subnet {1} lost: {2}", s.Master, s.Address, reason)
        ' Back to Undiscovered with the contact time set to now, so rediscovery waits the full
        ' secs_before_rediscovering_subnet.
        s.Status = SubnetStatus.States.Undiscovered
        s.Master = Nothing
        s.LastAttemptToContact = Date.Now
    End Sub
#End Region
End Class

''' <summary>The master of this station's subnet, once known.</summary>
Public Class MasterStation
    Public Property Address As IPAddress
    Public Property Joker As Joker

    Public ReadOnly Property IsKnown As Boolean
        Get
            ' Nothing stands for an unknown master, as set by StopNetwork, ghost removal and
            ' Goodbye.
            Return Address IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsMe As Boolean
        Get
            Try
                ' Compares with this station's current IP; if reading the network throws, the
                ' station does not count as master.
                Return IsKnown AndAlso Address.Equals(MyNetwork.GetInstance.IPAddress)
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
End Class

''' <summary>Another subnet of the site, as its master sees it.</summary>
Public Class SubnetStatus
    Public Enum States
        Undiscovered
        Discovering
        Connected
    End Enum

    Public Property Address As IPNetwork
    Public Property Master As IPAddress
    Public Property Status As States
    ''' <summary>
    ''' Starts at MinValue for a new subnet, which makes the elapsed period below huge and lets
    ''' discovery start at once.
    ''' </summary>
    Public Property LastAttemptToContact As Date

    Public ReadOnly Property PeriodSinceLastAttemptToContact As TimeSpan
        Get
            Return Date.Now - LastAttemptToContact
        End Get
    End Property
End Class
