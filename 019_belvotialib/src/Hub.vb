Imports System.IO
Imports System.Net
Imports System.Security.Principal
Imports evtera.lib
Imports evtera.lib.Configuration
Imports evtera.lib.IPM
Imports belvotia.lib.ISM
Imports LukeSkywalker.IPNetwork
Imports IPMMessage = evtera.lib.IPM.Message

''' <summary>
''' The engine of a station, hosted by the belvotia service or by talnelix. It serves this station's
''' clients on the pipe Obrenix.EVTERA.IPM.0 (the Local layer): it keeps the registered instances
''' and their logon sessions, answers their requests, and sends every alert, attend and all clear
''' to every registered instance, the sender's included. The Physical layer holds the sockets that
''' reach the other stations (ISM). Nothing starts before Start, so listeners can be attached first.
''' </summary>
Partial Public Class Hub
    Implements IDisposable

    ''' <summary>What Start and Stop act on.</summary>
    Public Enum Layers
        ''' <summary>The ISM sockets on the site's ports: the network components.</summary>
        Physical
        ''' <summary>The IPM pipe serving this station's clients.</summary>
        Local
    End Enum

    ''' <summary>
    ''' Every trace in the hub goes through this source. It is named after the class's namespace, so
    ''' a listener configured for that source name receives all of them.
    ''' </summary>
    Public traceSource As New TraceSource(Me.GetType.Namespace)

    ''' <summary>
    ''' Pulse is raised from the System.Threading.Timer callback, which runs on a thread-pool thread
    ''' rather than on the thread that called Start, so handlers must not assume a UI or caller
    ''' thread.
    ''' </summary>
    Public Event Pulse(sender As Object, e As PulseEventArgs)
    Public Event LocationNameChanged(sender As Object, e As LocationNameChangedEventArgs)
    Public Event SettingsChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Used as both the first delay and the interval of the pulse timer, so the first Pulse comes
    ''' 10 seconds after Start and then one comes every 10 seconds.
    ''' </summary>
    Private Shared ReadOnly PulsePeriod As TimeSpan = TimeSpan.FromSeconds(10)

    ''' <summary>Registered instances by session SID and process id: a hardware switch's
    ''' pseudo-instance has the service's own process id.</summary>
    Private ReadOnly _instances As New Dictionary(Of String, IPMMessage.InstanceStart)
    ''' <summary>
    ''' _sessions is also the lock object for _instances. Every read or write of either collection
    ''' takes SyncLock _sessions, and LogonSessions hands out this same object so outside code can
    ''' lock it too.
    ''' </summary>
    Private ReadOnly _sessions As New LogonSessionList
    ''' <summary>
    ''' Holds the classification last set by a SetMode request, and its state is sent back in
    ''' AckSetMode.
    ''' </summary>
    Private ReadOnly _mode As New ModeController
    Private _ipmServer As IPMServer
    Private _pulseTimer As Threading.Timer

#Region " Start and stop "
    ''' <summary>Starts every layer and the Pulse.</summary>
    Public Sub Start()
        ' A missing or invalid licence only produces a warning, and startup carries on with both
        ' layers and the timer.
        If Not Licence.Fetch.IsValid Then
            traceSource.TraceEvent(TraceEventType.Warning, 0, "Hub: no valid licence, running with an empty site id")
        End If
        ' Local is started before Physical, so the client pipe is already up when the network
        ' components are opened, and a failing port cannot keep it down.
        Start(Layers.Local)
        Start(Layers.Physical)
        ' The timer is created only after both layers are started, so OnPulseTimer never runs
        ' before the network has been opened.
        _pulseTimer = New Threading.Timer(AddressOf OnPulseTimer, Nothing, PulsePeriod, PulsePeriod)
        traceSource.TraceEvent(TraceEventType.Information, 0, "Hub started: station {0}", station_settings.Fetch.DeviceId)
    End Sub

    ''' <summary>
    ''' Starts one layer. The Physical layer reports a port it cannot open as a warning and stays
    ''' down, so the station's own clients are served all the same.
    ''' </summary>
    Public Sub Start(layer As Layers)
        Select Case layer
            Case Layers.Local
                ' Calling Start(Local) a second time keeps the existing server and attaches no
                ' duplicate handlers.
                If _ipmServer IsNot Nothing Then Return
                _ipmServer = New IPMServer(IPMHelper.IPM_PIPENAME_INTO_SERVICE, 255)
                ' Each received request goes to OnInterProcessMessage, which puts its reply into
                ' e.MsgOut.
                AddHandler _ipmServer.OnMessageReceivedEvent, AddressOf OnInterProcessMessage
                AddHandler _ipmServer.OnErrorEvent, AddressOf OnInterProcessError
            Case Layers.Physical
                StartNetwork()
        End Select
    End Sub

    ''' <summary>
    ''' Stop(Local) detaches the message handler, disposes the server and clears the field, so a
    ''' later Start(Local) builds a new one. Stop(Physical) closes the network components first and
    ''' the bridge after them.
    ''' </summary>
    Public Sub [Stop](layer As Layers)
        Select Case layer
            Case Layers.Local
                ' When the pipe is already stopped, the call does nothing, so Dispose may call
                ' Stop even after an explicit Stop.
                If _ipmServer Is Nothing Then Return
                RemoveHandler _ipmServer.OnMessageReceivedEvent, AddressOf OnInterProcessMessage
                _ipmServer.Dispose()
                _ipmServer = Nothing
            Case Layers.Physical
                StopNetwork()
                StopBridge()
        End Select
    End Sub

    ''' <summary>Opens the network components (Hub.Network.vb); a port that cannot be opened is
    ''' traced and leaves the station's own clients served all the same.</summary>
    Partial Private Sub StartNetwork()
    End Sub

    Partial Private Sub StopNetwork()
    End Sub

    ''' <summary>
    ''' The station counts as healthy only when the network is available and PeersHeard is true. Any
    ''' exception is treated as unhealthy, so Pulse is still raised and TendBridge still runs on
    ''' that tick.
    ''' </summary>
    Private Sub OnPulseTimer(state As Object)
        Dim healthy As Boolean
        Try
            healthy = MyNetwork.GetInstance.IsAvailable AndAlso PeersHeard()
        Catch ex As Exception
            healthy = False
        End Try
        RaiseEvent Pulse(Me, New PulseEventArgs(healthy))
        TendBridge()
    End Sub
#End Region

#Region " Refresh "
    ''' <summary>
    ''' Fetches the site configuration (SiteConfigurationServer) and/or the licence (LicenceServer)
    ''' as options ask, keeps what comes and raises SettingsChanged. A failure is traced.
    ''' </summary>
    Public Sub Refresh(options As evtera.lib.Misc.RefreshOptions)
        ' changed gathers the result of both parts. SpreadRefresh and SettingsChanged then run
        ' once with the caller's full options, even when only one of the two parts kept anything.
        Dim changed As Boolean = False
        If (options And evtera.lib.Misc.RefreshOptions.SiteSettings) <> 0 Then
            Try
                Dim site = site_settings.Fetch
                Dim server As New SiteConfigurationServer(site.LastWriteTime)
                ' The server's data is kept only when it is newer than the local file's last write
                ' time. WriteSiteConfiguration then checks the file again in UTC before writing
                ' it.
                If server.Data IsNot Nothing AndAlso server.LastModified > site.LastWriteTime Then
                    changed = WriteSiteConfiguration(server.Data, server.LastModified.ToUniversalTime)
                End If
            Catch ex As Exception
                traceSource.TraceEvent(TraceEventType.Error, 0, "Hub.Refresh: site configuration: {0}", ex.Message)
            End Try
        End If
        If (options And evtera.lib.Misc.RefreshOptions.Licence) <> 0 Then
            Try
                ' Any licence that is fetched and persisted without an exception counts as a
                ' change, even if its contents are the same as before.
                Dim l = New LicenceServer().FetchLicence(Licence.Fetch)
                l.Persist()
                changed = True
            Catch ex As Exception
                traceSource.TraceEvent(TraceEventType.Error, 0, "Hub.Refresh: licence: {0}", ex.Message)
            End Try
        End If
        If changed Then
            SpreadRefresh(options)
            RaiseEvent SettingsChanged(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>Passes what Refresh, SetLicence or SetSiteConfiguration kept on to the other stations.</summary>
    Partial Private Sub SpreadRefresh(options As evtera.lib.Misc.RefreshOptions)
    End Sub

    ''' <summary>Writes site.xml unless the one there is as new; True when written.</summary>
    Private Function WriteSiteConfiguration(data As String, lastModifiedUtc As DateTime) As Boolean
        ' For example, if the file was written at 10:00 UTC and lastModifiedUtc is 09:59 or 10:00,
        ' nothing is written and False is returned. A stamp of 10:01 causes the file to be
        ' written.
        Dim path As String = site_settings.Fetch.FullPath
        If File.Exists(path) AndAlso File.GetLastWriteTimeUtc(path) >= lastModifiedUtc Then Return False
        File.WriteAllText(path, data)
        ' Stamping the file with the source's time means the same data offered again compares as
        ' equal and is not rewritten. ForceRefresh makes the next Fetch read the new file.
        File.SetLastWriteTimeUtc(path, lastModifiedUtc)
        site_settings.ForceRefresh()
        Return True
    End Function

    ''' <summary>
    ''' The new device id is persisted at once. It is the id that InstanceStart hands to clients and
    ''' that Colleagues uses to tag this station's sessions.
    ''' </summary>
    Public Sub RegenDeviceId()
        Dim station = station_settings.Fetch
        station.RegenDeviceId()
        station.Persist()
        traceSource.TraceEvent(TraceEventType.Information, 0, "Hub: new device id {0}", station.DeviceId)
    End Sub
#End Region

#Region " IPM: this station's clients "
    ''' <summary>
    ''' The key is the SID's string form, a slash and the process id. The same pid in two sessions
    ''' therefore gives two distinct keys.
    ''' </summary>
    Private Shared Function Key(sid As SecurityIdentifier, pid As Integer) As String
        Return sid.ToString & "/" & pid
    End Function

    ''' <summary>
    ''' Matches a pid in any session. Answer uses it for request types that are not read for a
    ''' SessionSID.
    ''' </summary>
    Private Function Registered(pid As Integer) As Boolean
        SyncLock _sessions
            Return _instances.Values.Any(Function(i) i.ProcessId = pid)
        End SyncLock
    End Function

    Private Function Registered(sid As SecurityIdentifier, pid As Integer) As Boolean
        SyncLock _sessions
            Return _instances.ContainsKey(Key(sid, pid))
        End SyncLock
    End Function

    ''' <summary>
    ''' The station's hosts are looked up before the site's, so a station entry hides a site entry
    ''' with the same name. An unknown host, or one with no recent location name, gives an empty
    ''' string.
    ''' </summary>
    Friend Shared Function LocationOf(hostName As String) As String
        Dim h As host = Nothing
        If station_settings.Fetch.Hosts.TryGetValue(hostName, h) OrElse site_settings.Fetch.Hosts.TryGetValue(hostName, h) Then
            Return If(h.MostRecentLocationName, String.Empty)
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' The lookup order is the reverse of LocationOf: the site's locations are checked first, then
    ''' the station's. An empty or unknown name gives the default group's id.
    ''' </summary>
    Friend Shared Function GroupOf(locationName As String) As Integer
        Dim l As location = Nothing
        If Not String.IsNullOrEmpty(locationName) AndAlso
            (site_settings.Fetch.Locations.TryGetValue(locationName, l) OrElse station_settings.Fetch.Locations.TryGetValue(locationName, l)) Then
            Return l.GroupId
        End If
        Return group.Default.Id
    End Function

    Private Sub OnInterProcessError(sender As Object, e As InterProcessMessageErrorEventArgs)
        traceSource.TraceEvent(TraceEventType.Warning, 0, "Hub IPM: {0}", e.Exception)
    End Sub

    ''' <summary>
    ''' Any exception while answering is traced with the request's type and turned into an Ack built
    ''' from the exception, so the client still gets a reply.
    ''' </summary>
    Private Sub OnInterProcessMessage(sender As Object, e As InterProcessMessageReceivedEventArgs)
        Try
            e.MsgOut = Answer(e.MsgIn)
        Catch ex As Exception
            traceSource.TraceEvent(TraceEventType.Error, 0, "Hub IPM {0}: {1}", e.MsgIn.GetType.Name, ex)
            e.MsgOut = IPMMessage.Ack.Prepare(ex)
        End Try
    End Sub

    ''' <summary>The reply to one request from a client.</summary>
    Private Function Answer(msg As IInterProcessMessage) As IInterProcessMessage
        ' InstanceStart is answered before the registration check, because it is the request that
        ' registers.
        If TypeOf msg Is IPMMessage.InstanceStart Then Return InstanceStart(CType(msg, IPMMessage.InstanceStart))

        Dim sid As SecurityIdentifier = Nothing
        ' Only these five types are read for a SessionSID and checked against the exact key. Every
        ' other type is checked by pid alone. SessionSID and ProcessId are late-bound, so a
        ' message without them throws, and OnInterProcessMessage catches that.
        If TypeOf msg Is IPMMessage.InstanceEnd OrElse TypeOf msg Is IPMMessage.LastUserActivity OrElse TypeOf msg Is IPMMessage.GetColleagueList _
            OrElse TypeOf msg Is IPMMessage.SetLocationName OrElse TypeOf msg Is IPMMessage.SetMode Then
            sid = CObj(msg).SessionSID
        End If
        Dim pid As Integer = CObj(msg).ProcessId
        If Not If(sid Is Nothing, Registered(pid), Registered(sid, pid)) Then
            traceSource.TraceEvent(TraceEventType.Warning, 0, "Hub IPM: {0} from unregistered instance {1}", msg.GetType.Name, pid)
            Return IPMMessage.Ack.PrepareInstanceNotRegistered
        End If

        Select Case True
            Case TypeOf msg Is IPMMessage.InstanceEnd
                InstanceEnd(sid, pid)
            Case TypeOf msg Is IPMMessage.LastUserActivity
                SyncLock _sessions
                    Dim ls As LogonSession = Nothing
                    ' LastActivity is set back by the reported idle time. A request carrying 30
                    ' seconds at 12:00:30 stores 12:00:00. A SID with no session is ignored.
                    If _sessions.TryGetValue(sid, ls) Then ls.LastActivity = Date.Now.AddSeconds(-CType(msg, IPMMessage.LastUserActivity).SecsSinceLastActivity)
                End SyncLock
            Case TypeOf msg Is IPMMessage.GetColleagueList
                Return IPMMessage.AckGetColleagueList.Prepare(Colleagues(), StationsViaBridge)
            Case TypeOf msg Is IPMMessage.GetStatus
                Return IPMMessage.AckGetStatus.Prepare(Master.Address, Master.Joker)
            Case TypeOf msg Is IPMMessage.PinMaster
                ' The joker is saved before TakeMaster runs.
                Joker.Play(CType(msg, IPMMessage.PinMaster).Duration).Save()
                TakeMaster()
            Case TypeOf msg Is IPMMessage.Refresh
                ' The fetches run while the request is being answered, so the client's success
                ' reply arrives only after Refresh has finished.
                Refresh(CType(msg, IPMMessage.Refresh).Options)
            Case TypeOf msg Is IPMMessage.SetLicence
                ' A licence sent by a client is persisted and spread every time. A site
                ' configuration, by contrast, is kept only when it is newer than the file already
                ' there.
                CType(msg, IPMMessage.SetLicence).Licence.Persist()
                SpreadRefresh(evtera.lib.Misc.RefreshOptions.Licence)
                RaiseEvent SettingsChanged(Me, EventArgs.Empty)
            Case TypeOf msg Is IPMMessage.SetSiteConfiguration
                With CType(msg, IPMMessage.SetSiteConfiguration)
                    If WriteSiteConfiguration(.SettingsData, .LastModified.ToUniversalTime) Then
                        SpreadRefresh(evtera.lib.Misc.RefreshOptions.SiteSettings)
                        RaiseEvent SettingsChanged(Me, EventArgs.Empty)
                    End If
                End With
            Case TypeOf msg Is IPMMessage.SettingsChanged
                ' Any File value other than Station or Site reloads nothing but still raises
                ' SettingsChanged.
                Select Case CType(msg, IPMMessage.SettingsChanged).File
                    Case evtera.lib.Misc.Files.Station : station_settings.ForceRefresh()
                    Case evtera.lib.Misc.Files.Site : site_settings.ForceRefresh()
                End Select
                RaiseEvent SettingsChanged(Me, EventArgs.Empty)
            Case TypeOf msg Is IPMMessage.SetLocationName
                Return SetLocationName(sid, pid, CType(msg, IPMMessage.SetLocationName).LocationName)
            Case TypeOf msg Is IPMMessage.SetMode
                _mode.Classification = CType(msg, IPMMessage.SetMode).Classification
                Return IPMMessage.AckSetMode.Prepare(_mode)
            ' When the network is unavailable, the message is refused and neither the local
            ' instances nor the other stations get it. Otherwise SendToInstances queues the sends
            ' and returns before delivery, and the message then goes to the stations.
            Case TypeOf msg Is IPMMessage.RaiseEmergency, TypeOf msg Is IPMMessage.AttendingEmergency, TypeOf msg Is IPMMessage.EmergencyOver
                If Not NetworkAvailable() Then Return IPMMessage.Ack.PrepareNetworkUnavailable
                SendToInstances(msg)
                SendToStations(msg)
            Case Else
                ' Only a request from a registered instance whose type is not listed above reaches
                ' this line.
                Return IPMMessage.Ack.Prepare(String.Format("{0} is not served", msg.GetType.Name))
        End Select
        Return IPMMessage.Ack.PrepareSuccess
    End Function

    Private Function InstanceStart(msg As IPMMessage.InstanceStart) As IInterProcessMessage
        Dim locationName As String = LocationOf(msg.HostName)
        SyncLock _sessions
            ' isNew is computed before the entry is overwritten. A repeated InstanceStart with the
            ' same SID and pid replaces the stored message without counting the process twice.
            Dim isNew As Boolean = Not _instances.ContainsKey(Key(msg.SessionSID, msg.ProcessId))
            _instances(Key(msg.SessionSID, msg.ProcessId)) = msg
            ' A logon session is created or updated only for instances that report a human
            ' present. The others are kept in _instances alone.
            If msg.HumanPresent Then
                Dim ls As LogonSession = Nothing
                If Not _sessions.TryGetValue(msg.SessionSID, ls) Then
                    ' A new session takes the location of its host. An existing session keeps its
                    ' own location, and that location, not the host's, is what the reply carries.
                    ls = New LogonSession With {.SID = msg.SessionSID, .LocationName = locationName, .GroupId = GroupOf(locationName)}
                    _sessions.Add(msg.SessionSID, ls)
                End If
                ls.HostName = msg.HostName
                ls.UserName = msg.UserName
                ls.TerminalServerSession = msg.TerminalServerSession
                ls.LastActivity = Date.Now
                If isNew Then ls.ProcessCount += 1
                locationName = ls.LocationName
            End If
        End SyncLock
        traceSource.TraceEvent(TraceEventType.Information, 0, "Hub: instance {0} of {1} registered", msg.ProcessId, msg.SessionSID)
        ' The group id in the reply is derived from the location name chosen above, so it matches
        ' what the session holds.
        Return IPMMessage.AckInstanceStart.Prepare(IPMMessage.Ack.OK, locationName, station_settings.Fetch.DeviceId, GroupOf(locationName))
    End Function

    Private Sub InstanceEnd(sid As SecurityIdentifier, pid As Integer)
        SyncLock _sessions
            ' An unknown key returns at once, so a repeated InstanceEnd cannot decrement the count
            ' twice. The session is dropped when its count falls to zero or below.
            If Not _instances.Remove(Key(sid, pid)) Then Return
            Dim ls As LogonSession = Nothing
            If _sessions.TryGetValue(sid, ls) Then
                ls.ProcessCount -= 1
                If ls.ProcessCount <= 0 Then _sessions.Remove(sid)
            End If
        End SyncLock
        traceSource.TraceEvent(TraceEventType.Information, 0, "Hub: instance {0} of {1} ended", pid, sid)
    End Sub

    ''' <summary>Every logon session of this station and of the other stations heard from.</summary>
    Private Function Colleagues() As ColleagueList
        Dim result As New ColleagueList
        SyncLock _sessions
            For Each ls In _sessions.Values
                ' This station's sessions are tagged with its own device id.
                result.Add(New ColleagueListEntry(station_settings.Fetch.DeviceId, ls))
            Next
        End SyncLock
        ' The snapshot from CopyForEnum is enumerated outside the lock. This station's entry is
        ' skipped by id, so its sessions, already added above, are not listed twice.
        For Each s In Stations.CopyForEnum.Values.Where(Function(st) Not st.ID.Equals(station_settings.Fetch.DeviceId))
            For Each ls In s.LogonSessions.Values
                result.Add(New ColleagueListEntry(s.ID, ls))
            Next
        Next
        Return result
    End Function

    Private Function SetLocationName(sid As SecurityIdentifier, pid As Integer, locationName As String) As IInterProcessMessage
        ' An invalid name is answered with an error, and neither the settings nor the session are
        ' changed.
        If Not evtera.lib.LocationName.Valid(locationName) Then Return IPMMessage.AckSetLocationName.Prepare(String.Format("'{0}' is not a valid location name", locationName))
        Dim groupId As Integer = GroupOf(locationName)
        Dim session As LogonSession = Nothing
        SyncLock _sessions
            ' Answer's registration check has already found this key for the requesting instance.
            Dim hostName As String = _instances(Key(sid, pid)).HostName
            Dim station = station_settings.Fetch
            ' The host is added to the station settings if it is missing, so
            ' RecordUseOfLocationName has an entry to update. The station file is then persisted
            ' on every call.
            If Not station.Hosts.ContainsKey(hostName) Then station.HostUpdated(New host With {.Name = hostName})
            station.Hosts(hostName).RecordUseOfLocationName(locationName)
            station.Persist()
            If _sessions.TryGetValue(sid, session) Then
                session.LocationName = locationName
                session.GroupId = groupId
                ' The event receives the object Clone returned while the lock was held. It is
                ' raised only after the lock is released, so handlers never run while holding
                ' _sessions.
                session = CType(session.Clone, LogonSession)
            End If
        End SyncLock
        If session IsNot Nothing Then RaiseEvent LocationNameChanged(Me, New LocationNameChangedEventArgs(session))
        Return IPMMessage.AckSetLocationName.Prepare(locationName, groupId)
    End Function

    ''' <summary>
    ''' Any exception from MyNetwork counts as an unavailable network.
    ''' </summary>
    Private Shared Function NetworkAvailable() As Boolean
        Try
            Return MyNetwork.GetInstance.IsAvailable
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>This station's logon sessions; SyncLock on it while using it.</summary>
    Friend ReadOnly Property LogonSessions As LogonSessionList
        Get
            Return _sessions
        End Get
    End Property

    ''' <summary>Sends msg to the pipe of every registered instance, each on a thread of its own.</summary>
    Friend Sub SendToInstances(msg As IInterProcessMessage)
        ' The pids are gathered under the lock and deduplicated, so a process registered under
        ' several SIDs gets one message. The pipe sends happen outside the lock.
        Dim pids As List(Of Integer)
        SyncLock _sessions
            pids = _instances.Values.Select(Function(i) i.ProcessId).Distinct.ToList
        End SyncLock
        For Each pid In pids
            Threading.ThreadPool.QueueUserWorkItem(
                Sub()
                    ' Each work item sends to its own pid's pipe. A Nothing reply is only traced,
                    ' with no retry.
                    If New IPMClient(IPMHelper.IPM_PIPENAME_INTO_INSTANCE(pid)).Send(msg) Is Nothing Then
                        traceSource.TraceEvent(TraceEventType.Warning, 0, "Hub: instance {0} did not take {1}", pid, msg.GetType.Name)
                    End If
                End Sub)
        Next
    End Sub

    ''' <summary>Sends a local client's alert, attend or all clear to the other stations (Hub.Network.vb).</summary>
    Partial Private Sub SendToStations(msg As IInterProcessMessage)
    End Sub
#End Region

#Region " IDisposable "
    Private disposedValue As Boolean = False

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the first Dispose(True) does the work. The timer is disposed before the layers are
        ' stopped, then Physical is stopped before Local, the reverse of the order in Start.
        If Not disposedValue AndAlso disposing Then
            If _pulseTimer IsNot Nothing Then _pulseTimer.Dispose()
            [Stop](Layers.Physical)
            [Stop](Layers.Local)
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class

''' <summary>A client of this station changed its location: Session holds the new name.</summary>
Public Class LocationNameChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Holds the object that SetLocationName passes in, carrying the new location name and group
    ''' id.
    ''' </summary>
    Public ReadOnly Property Session As LogonSession

    Public Sub New(session As LogonSession)
        Me.Session = session
    End Sub
End Class
