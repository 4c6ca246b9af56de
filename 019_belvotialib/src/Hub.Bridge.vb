Imports evtera.lib
Imports evtera.lib.Configuration
Imports belvotia.lib.ISM
Imports belvotia.lib.ISM.Message

''' <summary>
''' The Hub's link to the bridge (IRCBridge). The master of each subnet connects to it unless site.xml
''' suppresses the connection; it sends the alerts, attends and all clears of its subnet there, and
''' hands those of the bridge's other members to its clients and its subnet, flagged RelayedFromBridge.
''' It tells the bridge how many stations and available responders its subnet has, again every
''' period_before_repeating_available_responders_to_bridge, and tells its subnet how many stations
''' are behind the bridge.
''' </summary>
Partial Public Class Hub
    Private _bridge As IRCBridge
    Private _bridgeCountsSent As Date
    Private _bridgeCounts As String
    ''' <summary>The stations behind the bridge, as the master's last Count told.</summary>
    Private _stationsViaBridge As Integer

    ''' <summary>How the connection to the bridge stands.</summary>
    Public Function BridgeStatus() As String
        Dim bridge = _bridge
        If site_settings.Fetch.SuppressConnectionToBridge Then Return "suppressed (suppress_connection_to_bridge)"
        If bridge IsNot Nothing Then Return bridge.ToString
        If Master.IsKnown Then Return String.Format("not connected; the master {0} connects", Master.Address)
        Return "not connected"
    End Function

    Private ReadOnly Property StationsViaBridge As Integer
        Get
            Dim bridge = _bridge
            Return If(bridge Is Nothing, _stationsViaBridge, bridge.VirtualStationCountW + bridge.VirtualStationCountM)
        End Get
    End Property

    ''' <summary>Every pulse: the master connects, a station that is no longer master or is told to
    ''' suppress the connection disconnects; the counts go when they change or are due.</summary>
    Private Sub TendBridge()
        Try
            Dim site = site_settings.Fetch
            If Not Master.IsMe OrElse site.SuppressConnectionToBridge Then
                StopBridge()
                Return
            End If
            If _bridge Is Nothing Then
                Dim bridge As New IRCBridge(traceSource)
                AddHandler bridge.IRCBridgeMessageReceived, AddressOf OnBridgeMessage
                AddHandler bridge.IRCBridgeCountChanged, AddressOf OnBridgeCount
                bridge.Start()
                _bridge = bridge
                _bridgeCounts = Nothing
            End If
            SendCountsToBridge(site)
        Catch ex As Exception
            traceSource.TraceEvent(TraceEventType.Error, 0, "Hub bridge: {0}", ex)
        End Try
    End Sub

    Private Sub StopBridge()
        Dim bridge = _bridge
        If bridge Is Nothing Then Return
        _bridge = Nothing
        RemoveHandler bridge.IRCBridgeMessageReceived, AddressOf OnBridgeMessage
        RemoveHandler bridge.IRCBridgeCountChanged, AddressOf OnBridgeCount
        bridge.Dispose()
    End Sub

    ''' <summary>The stations of this subnet (this one included) and their available responders.</summary>
    Private Sub SendCountsToBridge(site As site_settings)
        Dim own = station_settings.Fetch.DeviceId
        Dim inactive = site.SecsBeforeSessionIsConsideredInactive
        Dim windows = 1, responders = 0
        SyncLock LogonSessions
            responders = Enumerable.Count(LogonSessions.Values, Function(ls) ls.IsAvailableResponder(inactive))
        End SyncLock
        For Each s In Stations.CopyForEnum.InSubnet(MyNetwork.GetInstance.Subnet).Values.Where(Function(st) Not st.ID.Equals(own))
            windows += 1
            responders += Enumerable.Count(s.LogonSessions.Values, Function(ls) ls.IsAvailableResponder(inactive))
        Next
        Dim counts = windows & "/" & responders
        If counts = _bridgeCounts AndAlso (Date.Now - _bridgeCountsSent).TotalMilliseconds < site.PeriodBeforeRepeatingAvailableRespondersToBridge Then Return
        _bridgeCounts = counts
        _bridgeCountsSent = Date.Now
        _bridge.Send(ISM.Message.Count.Prepare(windows, 0))
        _bridge.Send(AvailableResponderCount.Prepare(_bridge.Channel, responders))
        OnBridgeCount(_bridge, New IRCBridgeCountChangedEventArgs(_bridge.VirtualStationCountW, _bridge.VirtualStationCountM))
    End Sub

    ''' <summary>The subnet learns how many stations are behind the bridge.</summary>
    Private Sub OnBridgeCount(sender As Object, e As IRCBridgeCountChangedEventArgs)
        Dim msg = ISM.Message.Count.Prepare(e.WindowsStations, e.MobileStations)
        msg.HeaderFlags = Options.RelayedFromBridge
        BroadcastLater(msg)
    End Sub

    Private Sub HeardBridgeCount(msg As ISM.Message.Count)
        If msg.Relayed Then _stationsViaBridge = msg.WindowsStations + msg.MobileStations
    End Sub

    ''' <summary>The master's subnet's own alert, attend or all clear goes to the bridge.</summary>
    Private Sub SendToBridge(msg As IInterStationMessage)
        Dim bridge = _bridge
        If bridge IsNot Nothing AndAlso Not CType(msg, AbstractMessage).Relayed Then bridge.Send(msg)
    End Sub

    ''' <summary>An alert, attend or all clear from the bridge goes to this station's clients and its subnet.</summary>
    Private Sub OnBridgeMessage(sender As Object, e As IRCBridgeMessageReceivedEventArgs)
        Dim msg = e.MsgIn
        Try
            Select Case msg.MessageType
                Case MessageType.Emergency, MessageType.AttendingEmergency, MessageType.EmergencyOver
                    traceSource.TraceEvent(TraceEventType.Verbose, 0, "Hub: from the bridge, station {0}: {1}", e.StationId, msg)
                    SendToInstances(ToInstanceMessage(msg))
                    BroadcastLater(msg)
            End Select
        Catch ex As Exception
            traceSource.TraceEvent(TraceEventType.Error, 0, "Hub bridge {0} from {1}: {2}", msg.MessageType, e.StationId, ex)
        End Try
    End Sub
End Class
