Imports System.Security.Principal
Imports evtera.lib
Imports evtera.lib.Configuration
Imports evtera.lib.IPM
Imports Microsoft.SqlServer.Types
Imports IPMMessage = evtera.lib.IPM.Message

Namespace Hardware
''' <summary>
''' Binds the enabled switches of station.xml and registers each with the Hub as an instance of its
''' own (a SID per switch, this process's id). A press raises an alert through the Hub; the Hub's
''' echoes of that alert, sent to this process's instance pipe, set the switch's Appearance.
''' </summary>
Public Class HardwareSwitchController
    Private _myTraceSource As New TraceSource(Me.GetType.Namespace)
    Private ReadOnly _sids As New Dictionary(Of IHardwareSwitch, SecurityIdentifier)
    ''' <summary>The alerts raised by the switches, by alert id.</summary>
    Private ReadOnly _alerts As New Dictionary(Of Guid, IHardwareSwitch)
    Private _server As IPMServer

    Public ReadOnly Property Switches As New List(Of IHardwareSwitch)

    ''' <summary>Listens on this process's instance pipe for the Hub's echoes.</summary>
    Public Sub Start()
        If _server IsNot Nothing Then Return
        _server = New IPMServer(IPMHelper.IPM_PIPENAME_INTO_INSTANCE(), 255)
        AddHandler _server.OnMessageReceivedEvent, AddressOf OnInterProcessMessage
    End Sub

    Public Sub [Stop]()
        If _server Is Nothing Then Return
        RemoveHandler _server.OnMessageReceivedEvent, AddressOf OnInterProcessMessage
        _server.Dispose()
        _server = Nothing
    End Sub

    Public Sub BindToDevices()
        Dim index As Integer = 0
        For Each hs In station_settings.Fetch.HardwareSwitches.Values.Where(Function(s) s.Enabled)
            index += 1
            Try
                Dim sw As IHardwareSwitch = HardwareSwitchFactory.From(hs.SwitchType, hs.ConnectionParameters)
                sw.ShadowsConsole = hs.ShadowsConsole
                sw.LocationName = If(hs.ShadowsConsole, Hub.LocationOf(My.Computer.Name), hs.LocationName)
                sw.DisabledPeriodBetweenPresses = hs.DisabledPeriodBetweenPresses
                sw.CustomAlertKey = hs.CustomAlertKey
                Select Case hs.Trigger
                    Case evtera.lib.Misc.PressModes.MultiplePress
                        sw.Filter = New MultiPressHardwareSwitchFilter With {.Threshold = hs.Threshold, .Within = hs.Within}
                    Case evtera.lib.Misc.PressModes.PressAndHold
                        sw.Filter = New PressAndHoldHardwareSwitchFilter With {.Within = hs.Within}
                End Select
                Dim sid As New SecurityIdentifier("S-1-5-21-0-0-0-" & (1000 + index))
                Dim reply = New IPMClient(IPMHelper.IPM_PIPENAME_INTO_SERVICE).Send(IPMMessage.InstanceStart.HardwareSwitchPrepare(sid))
                sw.Appearance = If(TypeOf reply Is IPMMessage.AckInstanceStart, evtera.lib.Misc.HardwareSwitchAppearances.AssistanceIsAvailable,
                                   evtera.lib.Misc.HardwareSwitchAppearances.AssistanceUnavailable)
                AddHandler sw.SwitchPressed, AddressOf OnSwitchPressed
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
            bound = New List(Of IHardwareSwitch)(Switches)
            Switches.Clear()
            _alerts.Clear()
        End SyncLock
        For Each sw In bound
            RemoveHandler sw.SwitchPressed, AddressOf OnSwitchPressed
            Call New IPMClient(IPMHelper.IPM_PIPENAME_INTO_SERVICE).Send(IPMMessage.InstanceEnd.HardwareSwitchPrepare(_sids(sw)))
            _sids.Remove(sw)
            If TypeOf sw Is IDisposable Then CType(sw, IDisposable).Dispose()
        Next
    End Sub

    Public Sub OnSettingsChanged(sender As Object, e As EventArgs)
        UnbindDevices()
        BindToDevices()
    End Sub

    ''' <summary>The console's new location moves the switches that shadow the console.</summary>
    Public Sub OnLocationNameChanged(sender As Object, e As LocationNameChangedEventArgs)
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
            Dim id As Guid = Guid.NewGuid
            Dim msg = IPMMessage.RaiseEmergency.Prepare(id, sw.CustomAlertKey, station_settings.Fetch.DeviceId, _sids(sw), sw.LocationName, Nothing,
                SpatialReferenceId.Null, SqlGeography.Null, Nothing, evtera.lib.Misc.Platforms.Windows, Hub.GroupOf(sw.LocationName), New AssistanceGroupIdList, False)
            SyncLock _alerts
                _alerts(id) = sw
            End SyncLock
            Dim reply = New IPMClient(IPMHelper.IPM_PIPENAME_INTO_SERVICE).Send(msg)
            _myTraceSource.TraceEvent(TraceEventType.Information, 0, "HardwareSwitchController: {0} pressed, alert {1}: {2}", sw.Id, id, reply)
        Catch ex As Exception
            _myTraceSource.TraceEvent(TraceEventType.Error, 0, "HardwareSwitchController: {0} pressed: {1}", sw.Id, ex)
        End Try
    End Sub

    ''' <summary>The Hub's echo of an alert, attend or all clear.</summary>
    Private Sub OnInterProcessMessage(sender As Object, e As InterProcessMessageReceivedEventArgs)
        Dim id As Guid = CObj(e.MsgIn).ID
        SyncLock _alerts
            Dim sw As IHardwareSwitch = Nothing
            If _alerts.TryGetValue(id, sw) Then
                Select Case True
                    Case TypeOf e.MsgIn Is IPMMessage.RaiseEmergency
                        sw.Appearance = evtera.lib.Misc.HardwareSwitchAppearances.AssistanceRequested
                    Case TypeOf e.MsgIn Is IPMMessage.AttendingEmergency
                        sw.Appearance = evtera.lib.Misc.HardwareSwitchAppearances.ResponseReceived
                    Case TypeOf e.MsgIn Is IPMMessage.EmergencyOver
                        sw.Appearance = evtera.lib.Misc.HardwareSwitchAppearances.AssistanceIsAvailable
                        _alerts.Remove(id)
                End Select
            End If
        End SyncLock
        e.MsgOut = IPMMessage.Ack.PrepareSuccess
    End Sub
End Class
End Namespace
