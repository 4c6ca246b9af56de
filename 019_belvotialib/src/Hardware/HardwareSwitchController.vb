Imports System.Security.Principal
Imports evtera.lib
Imports evtera.lib.Configuration
Imports evtera.lib.IPM
Imports evtera.control.lib
Imports IPMMessage = evtera.lib.IPM.Message

Namespace Hardware
''' <summary>
''' Binds the enabled switches of station.xml and registers each with the Hub as an instance of its
''' own (a SID per switch, this process's id). A press raises an alert through the Hub, escalated as the
''' console client escalates its own; the Hub's echoes of that alert, sent to this process's instance
''' pipe, set the switch's Appearance, and an attend or all clear stops its escalator.
''' </summary>
Public Class HardwareSwitchController
    ''' <summary>
    ''' Trace source named after this class's namespace; every bind, press and failure below is
    ''' logged through it.
    ''' </summary>
    Private _myTraceSource As New TraceSource(Me.GetType.Namespace)
    ''' <summary>
    ''' The SID each bound switch was registered under; OnSwitchPressed stamps it on the alert and
    ''' UnbindDevices sends it back with InstanceEnd.
    ''' </summary>
    Private ReadOnly _sids As New Dictionary(Of IHardwareSwitch, SecurityIdentifier)
    ''' <summary>The alerts raised by the switches, by alert id.</summary>
    Private ReadOnly _alerts As New Dictionary(Of Guid, IHardwareSwitch)
    ''' <summary>
    ''' One Escalator per alert still escalating, by alert id; Escalator_OnFinished removes its
    ''' entry, and OnInterProcessMessage passes each Hub echo to it.
    ''' </summary>
    Private ReadOnly _escalators As New Dictionary(Of Guid, Escalator)
    Private _server As IPMServer

    Public ReadOnly Property Switches As New List(Of IHardwareSwitch)

    ''' <summary>Listens on this process's instance pipe for the Hub's echoes.</summary>
    Public Sub Start()
        ' A second Start keeps the running server, so handlers are never attached twice.
        If _server IsNot Nothing Then Return
        _server = New IPMServer(IPMHelper.IPM_PIPENAME_INTO_INSTANCE(), 255)
        AddHandler _server.OnMessageReceivedEvent, AddressOf OnInterProcessMessage
    End Sub

    Public Sub [Stop]()
        If _server Is Nothing Then Return
        ' The handler is detached before Dispose so no message is handled against a disposed
        ' server.
        RemoveHandler _server.OnMessageReceivedEvent, AddressOf OnInterProcessMessage
        _server.Dispose()
        _server = Nothing
    End Sub

    Public Sub BindToDevices()
        Dim index As Integer = 0
        For Each hs In station_settings.Fetch.HardwareSwitches.Values.Where(Function(s) s.Enabled)
            ' Counted before the Try, so a switch that fails to bind still uses up its number and
            ' the SIDs of the switches after it stay the same.
            index += 1
            Try
                Dim sw As IHardwareSwitch = HardwareSwitchFactory.From(hs.SwitchType, hs.ConnectionParameters)
                sw.ShadowsConsole = hs.ShadowsConsole
                ' A console-shadowing switch starts at the location the Hub gives for this
                ' computer; OnLocationNameChanged moves it later.
                sw.LocationName = If(hs.ShadowsConsole, Hub.LocationOf(My.Computer.Name), hs.LocationName)
                sw.DisabledPeriodBetweenPresses = hs.DisabledPeriodBetweenPresses
                sw.CustomAlertKey = hs.CustomAlertKey
                ' Any other trigger mode leaves Filter as the factory returned it.
                Select Case hs.Trigger
                    Case evtera.lib.Misc.PressModes.MultiplePress
                        sw.Filter = New MultiPressHardwareSwitchFilter With {.Threshold = hs.Threshold, .Within = hs.Within}
                    Case evtera.lib.Misc.PressModes.PressAndHold
                        sw.Filter = New PressAndHoldHardwareSwitchFilter With {.Within = hs.Within}
                End Select
                ' The first enabled switch gets a SID ending in 1001, the second 1002, following
                ' the enumeration order of the enabled switches.
                Dim sid As New SecurityIdentifier("S-1-5-21-0-0-0-" & (1000 + index))
                ' Registers the switch with the service as an instance; only an AckInstanceStart
                ' reply lights AssistanceIsAvailable, and an exception from Send skips to the
                ' Catch, leaving the switch unbound.
                Dim reply = New IPMClient(IPMHelper.IPM_PIPENAME_INTO_SERVICE).Send(IPMMessage.InstanceStart.HardwareSwitchPrepare(sid))
                sw.Appearance = If(TypeOf reply Is IPMMessage.AckInstanceStart, evtera.lib.Misc.HardwareSwitchAppearances.AssistanceIsAvailable,
                                   evtera.lib.Misc.HardwareSwitchAppearances.AssistanceUnavailable)
                AddHandler sw.SwitchPressed, AddressOf OnSwitchPressed
                ' _alerts is the one lock guarding Switches and all three dictionaries, because
                ' presses, pipe messages and escalator events arrive on different threads.
                SyncLock _alerts
                    _sids(sw) = sid
                    Switches.Add(sw)
                End SyncLock
                _myTraceSource.TraceEvent(TraceEventType.Information, 0, "HardwareSwitchController: {0} bound at {1}", sw.Id, sw.LocationName)
            Catch ex As Exception
                _myTraceSource.TraceEvent(TraceEventType.Warning, 0, "HardwareSwitchController: switch {0} not bound: {1}", hs.Id, ex.Message)
            End Try
        Next
    End Sub

    Public Sub UnbindDevices()
        Dim bound As List(Of IHardwareSwitch)
        SyncLock _alerts
            ' A snapshot is taken under the lock so the pipe calls below run outside it and do not
            ' hold up incoming echoes.
            bound = New List(Of IHardwareSwitch)(Switches)
            Switches.Clear()
            _alerts.Clear()
            For Each es In _escalators.Values.ToList
                es.Dispose()
            Next
        End SyncLock
        For Each sw In bound
            RemoveHandler sw.SwitchPressed, AddressOf OnSwitchPressed
            ' Ends the switch's instance at the service, using the same SID that BindToDevices
            ' registered.
            Call New IPMClient(IPMHelper.IPM_PIPENAME_INTO_SERVICE).Send(IPMMessage.InstanceEnd.HardwareSwitchPrepare(_sids(sw)))
            _sids.Remove(sw)
            If TypeOf sw Is IDisposable Then CType(sw, IDisposable).Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Rebinds from scratch so switches added, removed or changed in station.xml take effect; each
    ''' one is registered again with a SID taken from its new position.
    ''' </summary>
    Public Sub OnSettingsChanged(sender As Object, e As EventArgs)
        UnbindDevices()
        BindToDevices()
    End Sub

    ''' <summary>The console's new location moves the switches that shadow the console.</summary>
    Public Sub OnLocationNameChanged(sender As Object, e As LocationNameChangedEventArgs)
        ' Only a console session moves the switches; a terminal server session's location is
        ' ignored.
        If e.Session.TerminalServerSession Then Return
        SyncLock _alerts
            For Each sw In Switches.Where(Function(s) s.ShadowsConsole)
                sw.LocationName = e.Session.LocationName
            Next
        End SyncLock
    End Sub

    Private Sub OnSwitchPressed(sender As Object, e As EventArgs)
        Dim sw = CType(sender, IHardwareSwitch)
        Try
            ' A switch with no custom key raises the default custom alert.
            Dim key As String = If(String.IsNullOrEmpty(sw.CustomAlertKey), custom_alert.DEFAULT_KEY, sw.CustomAlertKey)
            Dim location As New LocationController(False, My.Computer.Name, sw.LocationName)
            ' A key the switch's location may not raise is logged and dropped: no alert, no
            ' escalator and no change of Appearance.
            If Not location.CustomAlertsICanRaise.ContainsKey(key) Then
                _myTraceSource.TraceEvent(TraceEventType.Warning, 0, "HardwareSwitchController: {0} pressed: {1} cannot be raised by location {2} in group {3}", sw.Id, key, location.LocationName, location.GroupId)
                Return
            End If
            Dim alert As custom_alert = location.CustomAlertsICanRaise(key)
            ' The alert carries this station's DeviceId and the switch's own SID as the raising
            ' session, so the Hub's echoes can be matched back by alert id.
            Dim emergency = evtera.lib.Emergency.PrepareNew(Guid.NewGuid, location.LocationName, location.GroupId, key, station_settings.Fetch.DeviceId, _sids(sw), Nothing,
                Nothing, location.SRID, location.Position, location.TelephoneNumber)
            Dim levels = location.EscalationLevelsFor(alert)
            Dim escalator As New Escalator
            AddHandler escalator.OnSend, AddressOf Escalator_OnSend
            AddHandler escalator.OnFinished, AddressOf Escalator_OnFinished
            ' Both maps are filled before Trigger, so an echo that reaches the pipe while Trigger
            ' is still sending already finds its switch and escalator.
            SyncLock _alerts
                _alerts(emergency.ID) = sw
                _escalators(emergency.ID) = escalator
            End SyncLock
            escalator.Trigger(emergency, levels, alert.SecsBeforeRepeating)
            _myTraceSource.TraceEvent(TraceEventType.Information, 0, "HardwareSwitchController: {0} pressed, alert {1}", sw.Id, emergency.ID)
        Catch ex As Exception
            _myTraceSource.TraceEvent(TraceEventType.Error, 0, "HardwareSwitchController: {0} pressed: {1}", sw.Id, ex)
        End Try
    End Sub

    Private Sub Escalator_OnSend(sender As Object, e As EscalatorSendEventArgs)
        ' Each OnSend posts the escalated alert to the service pipe as RaiseEmergency; the reply
        ' is only traced.
        Dim reply = New IPMClient(IPMHelper.IPM_PIPENAME_INTO_SERVICE).Send(IPMMessage.RaiseEmergency.Prepare(e.Emergency))
        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "HardwareSwitchController: alert {0} sent to group(s) {1}: {2}", e.Emergency.ID, e.Emergency.TargetGroups, reply)
    End Sub

    Private Sub Escalator_OnFinished(sender As Object, e As EscalatorFinishedEventArgs)
        SyncLock _alerts
            ' Once removed, later echoes for this alert no longer reach the escalator; Dispose
            ' runs outside the lock.
            _escalators.Remove(e.Emergency.ID)
        End SyncLock
        CType(sender, Escalator).Dispose()
    End Sub

    ''' <summary>The Hub's echo of an alert, attend or all clear.</summary>
    Private Sub OnInterProcessMessage(sender As Object, e As InterProcessMessageReceivedEventArgs)
        ' The ID is read late-bound, so any incoming message type with an ID member is handled the
        ' same way.
        Dim id As Guid = CObj(e.MsgIn).ID
        SyncLock _alerts
            Dim sw As IHardwareSwitch = Nothing
            ' The escalator sees every echo of its alert, whatever the type, before the switch's
            ' lights change.
            If _escalators.ContainsKey(id) Then _escalators(id).ResponseReceived(e.MsgIn)
            If _alerts.TryGetValue(id, sw) Then
                ' Select Case True takes the first type that matches; any other message type
                ' leaves the Appearance as it is.
                Select Case True
                    Case TypeOf e.MsgIn Is IPMMessage.RaiseEmergency
                        sw.Appearance = evtera.lib.Misc.HardwareSwitchAppearances.AssistanceRequested
                    Case TypeOf e.MsgIn Is IPMMessage.AttendingEmergency
                        sw.Appearance = evtera.lib.Misc.HardwareSwitchAppearances.ResponseReceived
                    Case TypeOf e.MsgIn Is IPMMessage.EmergencyOver
                        sw.Appearance = evtera.lib.Misc.HardwareSwitchAppearances.AssistanceIsAvailable
                        ' Only an all clear forgets the alert; after that, further echoes with
                        ' this id no longer change the switch.
                        _alerts.Remove(id)
                End Select
            End If
        End SyncLock
        ' Every message is acknowledged with success, including those for alerts this controller
        ' never raised.
        e.MsgOut = IPMMessage.Ack.PrepareSuccess
    End Sub
End Class
End Namespace
