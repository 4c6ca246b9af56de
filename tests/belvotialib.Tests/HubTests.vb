Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Security.Principal
Imports belvotia.lib
Imports belvotia.lib.Hardware
Imports evtera.lib
Imports evtera.lib.Configuration
Imports evtera.lib.IPM
Imports evtera.lib.IPM.Message
Imports Microsoft.SqlServer.Types
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A Hub of this process on the pipe Obrenix.EVTERA.IPM.0 (in this process's TMPDIR), with its data
''' in a fresh folder and site ports of its own; clients are IPM servers on the instance pipes of
''' made-up process ids, registered through the Hub's pipe as a client registers.
''' </summary>
Public MustInherit Class WithAHub
    Inherits InTempFolders
    ''' <summary>
    ''' Every request goes through this one client on the Hub's pipe, and each message names the
    ''' instance it speaks for by its own ProcessId (and SessionSID where set), not by the test
    ''' process's id.
    ''' </summary>
    Protected ReadOnly Service As New IPMClient(IPMHelper.IPM_PIPENAME_INTO_SERVICE)
    ''' <summary>
    ''' Stays Nothing until StartHub runs, and Dispose relies on that.
    ''' </summary>
    Protected Hub As Hub
    ''' <summary>
    ''' Instance pipes opened by Client, all disposed before the Hub.
    ''' </summary>
    Private ReadOnly _clients As New List(Of IPMServer)

    ''' <summary>
    ''' The site settings are persisted in the constructor, before any test calls StartHub, so a Hub
    ''' reads them when it starts.
    ''' </summary>
    Protected Sub New()
        Dim site = site_settings.Fetch
        ' Random.Next(20000) gives 0 to 19999, so the shared UDP and TCP port falls between 20000
        ' and 39999.
        Dim port = CUShort(20000 + New Random().Next(20000))
        site.UDPPort = port
        site.TCPPort = port
        ' no bridge: the default site's are the vendor's servers
        site.SuppressConnectionToBridge = True
        site.Persist()
    End Sub

    ''' <summary>Starts the Hub and waits until its pipe answers.</summary>
    Protected Sub StartHub()
        Hub = New Hub
        Hub.Start()
        ' Send returns Nothing while the pipe does not answer, so this waits up to 10 s for a
        ' GetStatus reply before any test request can race the Hub's start.
        Assert.True(Threading.SpinWait.SpinUntil(Function() Service.Send(GetStatus.Prepare) IsNot Nothing, 10000))
    End Sub

    ''' <summary>A client instance: its pipe keeps what the Hub sends it.</summary>
    Protected Function Client(pid As Integer) As ConcurrentQueue(Of IInterProcessMessage)
        Dim received As New ConcurrentQueue(Of IInterProcessMessage)
        ' The pipe name is derived from the pid, so whatever the Hub addresses to that made-up
        ' process lands on this server.
        Dim server As New IPMServer(IPMHelper.IPM_PIPENAME_INTO_INSTANCE(pid), 10)
        AddHandler server.OnMessageReceivedEvent,
            Sub(s, e)
                ' Messages are kept in arrival order, and tests search them by type and id rather
                ' than by position.
                received.Enqueue(e.MsgIn)
                ' Each incoming message is answered with a success ack, so the Hub's delivery to
                ' this instance is accepted.
                e.MsgOut = Ack.PrepareSuccess
            End Sub
        _clients.Add(server)
        Return received
    End Function

    ''' <summary>
    ''' Registers the pid and SID as an instance. Until this call, requests carrying that pid are
    ''' refused with INSTANCE_NOT_REGISTERED, as H1 shows.
    ''' </summary>
    Protected Function Register(pid As Integer, sid As SecurityIdentifier, user As String) As AckInstanceStart
        Dim start = InstanceStart.Prepare(True, user, Misc.PresentationTypes.Software)
        start.ProcessId = pid
        start.SessionSID = sid
        Return Assert.IsType(Of AckInstanceStart)(Service.Send(start))
    End Function

    ''' <summary>
    ''' Polls the queue for up to 10 s for the first message of type T whose ID matches, skipping
    ''' all others; on timeout the failure names T.
    ''' </summary>
    Protected Shared Function Arrived(Of T As IInterProcessMessage)(queue As ConcurrentQueue(Of IInterProcessMessage), id As Guid) As T
        Dim found As T = Nothing
        Assert.True(Threading.SpinWait.SpinUntil(Function()
                                                     ' CObj lets ID be read late-bound on whatever
                                                     ' concrete message type T turns out to be.
                                                     found = queue.OfType(Of T).FirstOrDefault(Function(m) CObj(m).ID = id)
                                                     Return found IsNot Nothing
                                                 End Function, 10000), GetType(T).Name & " did not arrive")
        Return found
    End Function

    ''' <summary>
    ''' The alert is raised at this station's device id by the given session, and the ProcessId set
    ''' below is the one the Hub checks for registration.
    ''' </summary>
    Protected Shared Function Raise(pid As Integer, sid As SecurityIdentifier, location As String) As RaiseEmergency
        Dim msg = RaiseEmergency.Prepare(Guid.NewGuid, "customalert.default", station_settings.Fetch.DeviceId, sid, location, "alice",
                                         SpatialReferenceId.Null, SqlGeography.Null, "0123", Misc.Platforms.Windows, 0, New AssistanceGroupIdList, False)
        msg.ProcessId = pid
        Return msg
    End Function

    ''' <summary>
    ''' The attend copies the alert's id, category, station, session, location and target groups
    ''' from the raised alert, and only the responder's SID comes from the arguments.
    ''' </summary>
    Protected Shared Function Attend(raised As RaiseEmergency, pid As Integer, sid As SecurityIdentifier) As AttendingEmergency
        Dim msg = AttendingEmergency.Prepare(raised.ID, raised.CategoryName, raised.RaisedAtStationId, raised.RaisedBySessionId, raised.AtLocationName,
                                             0, raised.TargetGroups, "alice", "0123", SpatialReferenceId.Null, SqlGeography.Null,
                                             station_settings.Fetch.DeviceId, sid, "Desk", "bob", Nothing, SpatialReferenceId.Null, SqlGeography.Null,
                                             Misc.Platforms.Windows, Misc.Platforms.Windows, False)
        msg.ProcessId = pid
        Return msg
    End Function

    ''' <summary>
    ''' The all clear refers to the alert only by its id; its location is fixed as "Reception".
    ''' </summary>
    Protected Shared Function Over(id As Guid, pid As Integer) As EmergencyOver
        Dim msg = EmergencyOver.Prepare(id, "Reception", False)
        msg.ProcessId = pid
        Return msg
    End Function

    ''' <summary>
    ''' Client pipes are closed first, then the Hub if one was started, then the base class cleans
    ''' up.
    ''' </summary>
    Public Overrides Sub Dispose()
        For Each c In _clients
            c.Dispose()
        Next
        If Hub IsNot Nothing Then Hub.Dispose()
        MyBase.Dispose()
    End Sub
End Class

Public Class HubTests
    Inherits WithAHub

    ''' <summary>
    ''' The two random pids lie between 4000000 and 4099999 and are one apart, so their instance
    ''' pipe names are unlikely to meet real processes or a previous run.
    ''' </summary>
    Private Shared ReadOnly PidA As Integer = 4000000 + New Random().Next(100000)
    Private Shared ReadOnly PidB As Integer = PidA + 1
    Private Shared ReadOnly Alice As New SecurityIdentifier("S-1-5-21-7-7-7-1001")
    Private Shared ReadOnly Bob As New SecurityIdentifier("S-1-5-21-7-7-7-1002")

    ''' <summary>H1: two clients of one station, through the Hub's pipe and theirs.</summary>
    <Fact>
    Public Sub H1_TheHubServesItsClientsAndEchoesAlertsToAll()
        StartHub()
        ' Both instance pipes exist before registration, so nothing the Hub sends them is missed.
        Dim a = Client(PidA), b = Client(PidB)

        ' an unregistered sender is refused
        Assert.Equal(Ack.INSTANCE_NOT_REGISTERED, Assert.IsType(Of Ack)(Service.Send(Raise(PidA, Alice, "Reception"))).Message)

        ' register: the station id is this station's device id
        Dim ackA = Register(PidA, Alice, "alice")
        Assert.Equal(Ack.OK, ackA.Message)
        Assert.Equal(station_settings.Fetch.DeviceId, ackA.StationId)
        Register(PidB, Bob, "bob")

        ' location: a valid name is recorded for the host and told to the Hub's listeners
        Dim moved As LocationNameChangedEventArgs = Nothing
        ' Keeps the last event's arguments, so the location the Hub reported can be checked after
        ' the reply.
        AddHandler Hub.LocationNameChanged, Sub(s, e) moved = e
        Dim setLocation = SetLocationName.Prepare("Reception")
        setLocation.ProcessId = PidA
        setLocation.SessionSID = Alice
        Dim located = Assert.IsType(Of AckSetLocationName)(Service.Send(setLocation))
        Assert.True(located.Success)
        Assert.Equal("Reception", located.LocationName)
        Assert.Equal("Reception", moved.Session.LocationName)
        ' Station settings are reread from disk, so the check sees what the Hub persisted for this
        ' host rather than a cached copy.
        station_settings.ForceRefresh()
        Assert.Equal("Reception", station_settings.Fetch.Hosts(My.Computer.Name).MostRecentLocationName)
        ' The same message is reused with only the name changed; a name containing '|' is refused.
        setLocation.LocationName = "Front|Desk"
        Assert.False(Assert.IsType(Of AckSetLocationName)(Service.Send(setLocation)).Success)

        ' colleague list: both sessions, Alice's at her new location
        Dim getColleagues = GetColleagueList.Prepare(Bob)
        getColleagues.ProcessId = PidB
        Dim colleagues = Assert.IsType(Of AckGetColleagueList)(Service.Send(getColleagues)).Colleagues
        Assert.Equal(2, colleagues.Count)
        Assert.Equal("Reception", colleagues.Single(Function(c) c.LogonSessionId = Alice).LocationName)

        ' mode
        Dim setMode = Message.SetMode.Prepare(Misc.Classifications.JustTesting)
        setMode.ProcessId = PidA
        setMode.SessionSID = Alice
        Dim mode = Assert.IsType(Of AckSetMode)(Service.Send(setMode))
        Assert.True(mode.Success)
        Assert.Equal(Misc.Classifications.JustTesting, mode.Classification)
        ' A mode set to JustTesting comes back with an end time.
        Assert.NotNull(mode.LastsUntil)

        ' an alert, its attend and its all clear reach both clients, the sender's included
        Dim raised = Raise(PidA, Alice, "Reception")
        Assert.True(Assert.IsType(Of Ack)(Service.Send(raised)).IsOk)
        Assert.Equal("Reception", Arrived(Of RaiseEmergency)(a, raised.ID).AtLocationName)
        Arrived(Of RaiseEmergency)(b, raised.ID)
        ' Bob's attend comes from PidB and reaches Alice's client with Bob as the responder.
        Assert.True(Assert.IsType(Of Ack)(Service.Send(Attend(raised, PidB, Bob))).IsOk)
        Assert.Equal(Bob, Arrived(Of AttendingEmergency)(a, raised.ID).ResponseFromSessionSID)
        Arrived(Of AttendingEmergency)(b, raised.ID)
        Assert.True(Assert.IsType(Of Ack)(Service.Send(Over(raised.ID, PidA))).IsOk)
        Arrived(Of EmergencyOver)(a, raised.ID)
        Arrived(Of EmergencyOver)(b, raised.ID)

        ' once ended, an instance is refused again and leaves the colleague list
        Dim ending = InstanceEnd.Prepare()
        ending.ProcessId = PidA
        ending.SessionSID = Alice
        Assert.True(Assert.IsType(Of Ack)(Service.Send(ending)).IsOk)
        ' After InstanceEnd, PidA counts as unregistered again, so even an all clear for its own
        ' alert is refused.
        Assert.Equal(Ack.INSTANCE_NOT_REGISTERED, Assert.IsType(Of Ack)(Service.Send(Over(raised.ID, PidA))).Message)
        Assert.Single(Assert.IsType(Of AckGetColleagueList)(Service.Send(getColleagues)).Colleagues)

        ' a stopped Hub serves no more
        Hub.Stop(Hub.Layers.Local)
        ' A fresh client with a 500 ms connect timeout gets Nothing once the Hub's local layer has
        ' stopped.
        Assert.Null(New IPMClient(IPMHelper.IPM_PIPENAME_INTO_SERVICE) With {.ConnectTimeout = 500}.Send(GetStatus.Prepare))
    End Sub

    ''' <summary>The other requests of a registered client, and what they change.</summary>
    <Fact>
    Public Sub StatusActivityMasterAndSettingsRequestsAreServed()
        StartHub()
        Client(PidA)
        Register(PidA, Alice, "alice")
        Dim changes As Integer = 0
        ' Counts the Hub's SettingsChanged events; two of the three settings requests below must
        ' raise one.
        AddHandler Hub.SettingsChanged, Sub(s, e) changes += 1

        Dim getStatus = Message.GetStatus.Prepare()
        getStatus.ProcessId = PidA
        Assert.IsType(Of AckGetStatus)(Service.Send(getStatus))

        ' Reporting 600 s of inactivity makes the colleague list show about 600 s since the last
        ' activity; 595 to 605 allows for clock steps.
        Dim activity = LastUserActivity.Prepare(Alice, 600)
        activity.ProcessId = PidA
        Assert.True(Assert.IsType(Of Ack)(Service.Send(activity)).IsOk)
        Dim getColleagues = GetColleagueList.Prepare(Alice)
        getColleagues.ProcessId = PidA
        Assert.InRange(Assert.IsType(Of AckGetColleagueList)(Service.Send(getColleagues)).Colleagues.Single.SecsSinceLastActivity, 595, 605)

        ' Pinning the master for 30 minutes leaves the joker file in play.
        Dim pin = PinMaster.Prepare(TimeSpan.FromMinutes(30))
        pin.ProcessId = PidA
        Assert.True(Assert.IsType(Of Ack)(Service.Send(pin)).IsOk)
        Assert.True(Joker.FromFile.InPlay)

        ' a site configuration older than the one in place is not taken; a newer one is
        Dim site = site_settings.Fetch
        site.Name = "Pushed"
        ' The configuration is dated a day before the site file's last write, so the Hub answers
        ' OK but keeps its own settings.
        Dim setSite = SetSiteConfiguration.Prepare(site.ToXML, site.LastWriteTime.ToUniversalTime.AddDays(-1))
        setSite.ProcessId = PidA
        Assert.True(Assert.IsType(Of Ack)(Service.Send(setSite)).IsOk)
        site_settings.ForceRefresh()
        Assert.NotEqual("Pushed", site_settings.Fetch.Name)
        ' A minute from now is newer than the file in place, so this push is taken.
        setSite.LastModified = Date.UtcNow.AddMinutes(1)
        Assert.True(Assert.IsType(Of Ack)(Service.Send(setSite)).IsOk)
        Assert.Equal("Pushed", site_settings.Fetch.Name)
        Dim stationChanged = SettingsChanged.Prepare(Misc.Files.Station, "")
        stationChanged.ProcessId = PidA
        Assert.True(Assert.IsType(Of Ack)(Service.Send(stationChanged)).IsOk)
        Assert.Equal(2, changes)
    End Sub

    ''' <summary>Without a licence the Hub runs (empty site id); a refresh asks the licence server,
    ''' whose stand-in refuses, and the licence stays as it was.</summary>
    <Fact>
    Public Sub RefreshFetchesTheSiteConfigurationAndTheRefusedLicenceStaysOut()
        ' The served copy is stamped a minute ahead, so it stays newer than the local file
        ' rewritten later as "Old".
        Dim served = Path.Combine(Root, "served-site.xml")
        Dim site = site_settings.Fetch
        site.Name = "Served"
        site.Persist()
        File.Copy(site.FullPath, served)
        File.SetLastWriteTime(served, Date.Now.AddMinutes(1))
        ' The licence URL points at the refusal file of the stub licence server, relative to the
        ' build output.
        Dim refusal As New Uri(Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../stubs/LicenceServer/refusal.txt")))
        File.WriteAllText(global_settings.Fetch.FullPath, $"<global_settings><download_licence_from>{refusal}</download_licence_from>" &
                          $"<download_site_configuration_from>{New Uri(served)}</download_site_configuration_from></global_settings>")
        global_settings.ForceRefresh()
        ' The local name is changed after copying, so "Served" can only come from the download.
        site.Name = "Old"
        site.Persist()
        site_settings.ForceRefresh()

        StartHub()
        Dim changes As Integer = 0
        AddHandler Hub.SettingsChanged, Sub(s, e) changes += 1
        ' A licence refresh whose download is refused raises no settings change and leaves no
        ' licence in place.
        Hub.Refresh(Misc.RefreshOptions.Licence)
        Assert.Equal(0, changes)
        Assert.False(Licence.Fetch.Exists)
        ' A site refresh takes the newer served file and raises exactly one change.
        Hub.Refresh(Misc.RefreshOptions.SiteSettings)
        Assert.Equal(1, changes)
        Assert.Equal("Served", site_settings.Fetch.Name)
    End Sub
End Class
