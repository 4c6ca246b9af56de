Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Threading
Imports belvotia.lib.ISM
Imports belvotia.lib.ISM.Message
Imports evtera.lib
Imports LukeSkywalker.IPNetwork
Imports Xunit

''' <summary>
''' Stations of one site on this machine (as root): each a network namespace of its own on the subnet
''' it is given (10.77.n.0/24), whose programs run in a mount namespace with its own folders, as
''' examples/stations/stations.sh sets them up; each station's data folder holds the site.xml given.
''' </summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Passing the network-namespace type to setns makes the call join only the network namespace.
    ''' </summary>
    Private Const CLONE_NEWNET As Integer = &H40000000
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath, "site-" & Guid.NewGuid.ToString("N").Substring(0, 8))
    ''' <summary>
    ''' Names this site's namespaces. The script gets it via EVTERA_NETNS, and Within opens
    ''' /var/run/netns/&lt;prefix&gt;-&lt;station&gt;.
    ''' </summary>
    Private ReadOnly _prefix As String = "evt" & New Random().Next(100000, 999999)
    ''' <summary>
    ''' Programs started through Start, disposed before the namespaces are torn down.
    ''' </summary>
    Private ReadOnly _programs As New List(Of Running)

    <DllImport("libc", SetLastError:=True)>
    Private Shared Function setns(fd As Integer, nstype As Integer) As Integer
    End Function

    ''' <param name="stations">name:subnet, e.g. "a:1"</param>
    Public Sub New(siteXml As String, ParamArray stations As String())
        ' The "up" run creates every station's namespaces and folders; a nonzero exit fails with
        ' the script's stderr as the message.
        Using p = Process.Start(Script({"up", Root}.Concat(stations)))
            p.WaitForExit()
            Assert.True(p.ExitCode = 0, p.StandardError.ReadToEnd)
        End Using
        For Each s In stations
            ' The station name is the part before ':'; its Logs folder and site.xml exist before
            ' any program starts there.
            Directory.CreateDirectory(Path.Combine(Data(s.Split(":"c)(0)), "Logs"))
            File.WriteAllText(Path.Combine(Data(s.Split(":"c)(0)), "site.xml"), siteXml)
        Next
    End Sub

    ''' <summary>The station's data folder (MyFolders.ApplicationData).</summary>
    Public Function Data(station As String) As String
        Return Path.Combine(Root, station, "share", "Obrenix-Amps", "EVTERA3")
    End Function

    Private Function Script(args As IEnumerable(Of String)) As ProcessStartInfo
        ' The arguments are joined with single spaces and no quoting, so none of them may contain
        ' a space. All three streams are redirected, so Running can read output and type input.
        Dim psi As New ProcessStartInfo("sh", String.Join(" ", {Path.Combine(AppContext.BaseDirectory, "stations.sh")}.Concat(args))) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("EVTERA_NETNS") = _prefix
        Return psi
    End Function

    ''' <summary>Starts a program of the output folder with mono in the station.</summary>
    Public Function Start(station As String, program As String) As Running
        ' MONO_IOMAP=all makes mono ignore case and backslashes in file paths inside the station.
        Dim p As New Running(Process.Start(Script({"run", Root, station, "env", "MONO_IOMAP=all", "mono", Path.Combine(AppContext.BaseDirectory, program)})))
        _programs.Add(p)
        Return p
    End Function

    ''' <summary>Runs make on a thread in the station's network namespace: the sockets it opens stay there.</summary>
    Public Function Within(Of T)(station As String, make As Func(Of T)) As T
        Dim result As T
        Dim failure As Exception = Nothing
        Dim worker As New Thread(
            Sub()
                Try
                    Using ns = File.OpenRead("/var/run/netns/" & _prefix & "-" & station)
                        ' setns returns nonzero on failure, and the error code goes into the
                        ' exception message.
                        If setns(ns.SafeFileHandle.DangerousGetHandle.ToInt32, CLONE_NEWNET) <> 0 Then Throw New IOException("setns: " & Marshal.GetLastWin32Error)
                    End Using
                    result = make()
                Catch ex As Exception
                    failure = ex
                End Try
            End Sub)
        worker.Start()
        worker.Join()
        If failure IsNot Nothing Then Throw failure
        Return result
    End Function

    ''' <summary>
    ''' Programs are stopped first, then "down" removes the namespaces, then the whole root is
    ''' deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In _programs
            p.Dispose()
        Next
        Using p = Process.Start(Script({"down", Root}))
            p.WaitForExit()
        End Using
        Directory.Delete(Root, True)
    End Sub
End Class

''' <summary>
''' Hubs (talnelix) and their clients (beldavel) on stations of one site, each station in its own
''' network namespace, on the site's ports.
''' </summary>
Public Class NetworkTests
    Private Const Subnets As String = "<secs_before_station_is_considered_inactive>60</secs_before_station_is_considered_inactive><subnet_list>" &
        "<subnet><name>One</name><address>10.77.1.0/24</address><threads_during_discovery>255</threads_during_discovery></subnet>" &
        "<subnet><name>Two</name><address>10.77.2.0/24</address><threads_during_discovery>255</threads_during_discovery></subnet></subnet_list>"

    ''' <summary>The site.xml that ships with the service, with more settings.</summary>
    Private Shared Function SiteXml(Optional settings As String = "") As String
        ' Extra settings are inserted right after the opening tag of the shipped file.
        Return File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "site.xml")).Replace("<site_settings>", "<site_settings>" & settings)
    End Function

    ''' <summary>
    ''' Waits for "Hub started" and then for the next prompt, so later commands go to a ready Hub.
    ''' </summary>
    Private Shared Function Hub(site As Site, station As String) As Running
        Dim t = site.Start(station, "talnelix.exe")
        t.WaitFor("belvotia> ")
        t.Type("START")
        t.WaitFor("Hub started")
        t.WaitFor("belvotia> ")
        Return t
    End Function

    ''' <summary>
    ''' Registration and the prompt come first, so the location command reaches a registered client.
    ''' </summary>
    Private Shared Function Client(site As Site, station As String, location As String) As Running
        Dim c = site.Start(station, "beldavel.exe")
        c.WaitFor("Registered with service")
        c.WaitFor("beldavel> ")
        c.Command("setlocationname " & location)
        Return c
    End Function

    ''' <summary>What LIST STATUS says after "label:".</summary>
    Private Shared Function Status(hub As Running, label As String) As String
        Dim listing = hub.Command("LIST STATUS")
        ' For "Master" and the line "Master:       ME", at points just past the colon, and the
        ' text up to the line feed, trimmed, is "ME".
        Dim at = listing.IndexOf(label & ":", StringComparison.Ordinal) + label.Length + 1
        Return listing.Substring(at, listing.IndexOf(vbLf, at) - at).Trim
    End Function

    <Fact>
    Public Sub AnAlertOnOneStationAppearsOnTheOtherTheAttendAndAllClearComeBackAndARefreshSpreads()
        ' Both stations are on subnet 1.
        Using site As New Site(SiteXml, "a:1", "b:1")
            Dim a = Hub(site, "a"), b = Hub(site, "b")
            Dim alice = Client(site, "a", "Office"), bob = Client(site, "b", "Kitchen")
            alice.Type("emergency")
            Assert.Contains("@Office", bob.WaitFor("customalert.default in progress"))
            bob.Type("attend 1")
            Assert.Contains("@Kitchen is attending", alice.WaitFor("raised by"))
            alice.Type("over 1")
            bob.WaitFor("ASSISTANCE NO LONGER REQUIRED")

            ' a newer site configuration that one station fetches reaches the other
            Dim newer = Path.Combine(site.Root, "sites", "site.xml")
            Directory.CreateDirectory(Path.GetDirectoryName(newer))
            File.WriteAllText(newer, SiteXml("<name>Refreshed</name>"))
            ' Stamped a minute ahead, so it is newer than either station's site.xml.
            File.SetLastWriteTimeUtc(newer, Date.UtcNow.AddMinutes(1))
            ' Only station a gets the download address; its {siteid} is left for the program to
            ' fill in. b's copy changing therefore shows that the refresh spread from a.
            File.WriteAllText(Path.Combine(site.Data("a"), "global.xml"), "<global_settings><download_site_configuration_from>" &
                New Uri(Path.Combine(site.Root, "sites")).AbsoluteUri & "/{siteid}/site.xml</download_site_configuration_from></global_settings>")
            a.Command("REFRESH SITE")
            b.WaitFor("settings refreshed by station")
            Assert.Contains("<name>Refreshed</name>", File.ReadAllText(Path.Combine(site.Data("b"), "site.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub StationsAreListedByHeartbeatAndOneMasterIsElectedUnlessTheJokerPinsIt()
        Using site As New Site(SiteXml("<secs_before_station_is_considered_inactive>60</secs_before_station_is_considered_inactive>"), "a:1", "b:1")
            Dim a = Hub(site, "a"), b = Hub(site, "b")
            Dim masterA = Status(a, "Master")
            ' Polls every 500 ms until both stations report a master; the loop itself has no time
            ' limit.
            Do While masterA = "NONE" OrElse Status(b, "Master") = "NONE"
                Thread.Sleep(500)
                masterA = Status(a, "Master")
            Loop
            ' The station that reports ME is the master.
            Dim master = If(masterA = "ME", a, b), other = If(masterA = "ME", b, a)
            Dim otherIP = Status(other, "My IP").Split(" "c)(0)
            ' The other station's Master field must equal the first word of the master's "My IP".
            Assert.Equal(Status(master, "My IP").Split(" "c)(0), Status(other, "Master"))
            Assert.Contains(Status(other, "My Device Id"), master.Command("LIST STATIONS"))
            Assert.Contains(Status(master, "My Device Id"), other.Command("LIST STATIONS"))

            ' their heartbeats tell each station the other's colleagues
            Client(site, If(other Is a, "b", "a"), "Kitchen")
            Dim pinner = Client(site, If(other Is a, "a", "b"), "Office")
            pinner.CommandUntil("list colleagues", "Kitchen")

            ' a joker played on the other station makes it master
            pinner.Command("pinmaster 10")
            ' Pinning from the other station makes it master and shows the joker, and the former
            ' master then names the other's IP.
            Assert.Contains("(played joker", other.CommandUntil("LIST STATUS", "Master:       ME"))
            master.CommandUntil("LIST STATUS", "Master:       " & otherIP)
        End Using
    End Sub

    <Fact>
    Public Sub ARequestForALicenceIsAnsweredWithAnOfferOverTcp()
        ' Station r runs no Hub; it only holds the sockets made through Within.
        Using site As New Site(SiteXml, "a:1", "r:1")
            Hub(site, "a")
            Dim offers As New ConcurrentQueue(Of IInterStationMessage)
            ' Port 0 takes any free port, which the request carries so that the offer comes back
            ' over TCP.
            Dim listener = site.Within("r", Function() New TCPIn(IPAddress.Any, 0, SiteId.AllSites))
            AddHandler listener.OnMessageReceivedEvent, Sub(s, e) offers.Enqueue(e.MsgIn)
            Dim sender = site.Within("r", Function() New UDPOut(IPAddress.Any, 0))
            Try
                Dim request = RequestLicence.Prepare(CUShort(listener.ClientEndPoint.Port))
                request.SiteSpecific = False
                ' 0 repeats: one datagram, broadcast by UDP.
                sender.Send(request, New IPEndPoint(IPAddress.Broadcast, 999), 0US, TimeSpan.Zero)
                Assert.True(SpinWait.SpinUntil(Function() offers.Count > 0, 10000), "no offer")
                ' the station has no licence: what it offers is no valid one
                Assert.False(Assert.IsType(Of OfferLicence)(offers.First).Licence.IsValid)
            Finally
                listener.Close()
                sender.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TheMasterFindsTheOtherSubnetsMasterAndAlertsAreRelayedBothWays()
        ' a and b share subnet 1, and c alone is on subnet 2.
        Using site As New Site(SiteXml(Subnets), "a:1", "b:1", "c:2")
            Dim a = Hub(site, "a"), b = Hub(site, "b"), c = Hub(site, "c")
            ' c must be connected to subnet 1 before the alert, or it would not be relayed.
            c.CommandUntil("LIST SUBNETS", "Connected")
            Dim alice = Client(site, "c", "Office"), bob = Client(site, "b", "Kitchen")
            alice.Type("emergency")
            Assert.Contains("@Office", bob.WaitFor("customalert.default in progress"))
            bob.Type("attend 1")
            Assert.Contains("@Kitchen is attending", alice.WaitFor("raised by"))
            ' b comes to list the subnet 2 station at 10.77.2.10.
            b.CommandUntil("LIST STATIONS", "10.77.2.10")
        End Using
    End Sub

    <Fact>
    Public Sub ARelayThatIsNotAcknowledgedInTimeLeavesTheSubnetToBeFoundAgain()
        ' A relay counts as unacknowledged after 1000 ms.
        Using site As New Site(SiteXml(Subnets & "<period_to_wait_for_relay_response>1000</period_to_wait_for_relay_response>"), "a:1", "f:2")
            Dim a = Hub(site, "a")
            ' f stands for the master of subnet 2: it welcomes, and acknowledges relays while asked to
            Dim relays As New ConcurrentQueue(Of Relay)
            Dim acknowledge As Boolean = True
            ' The fake listens inside f's namespace, where a's Hub looks for subnet 2's master.
            Dim fake = site.Within("f", Function() New TCPIn(IPAddress.Any, 999, SiteId.AllSites))
            AddHandler fake.OnMessageReceivedEvent,
                Sub(s, e)
                    If TypeOf e.MsgIn Is HelloSubnet Then e.MsgOut = New WelcomeToSubnet With {.Subnet = IPNetwork.Parse("10.77.2.0/24")}
                    If TypeOf e.MsgIn Is Relay Then
                        relays.Enqueue(CType(e.MsgIn, Relay))
                        ' When not acknowledging, the handler replies nothing and holds the
                        ' connection for 3 s, longer than the 1000 ms wait.
                        If acknowledge Then e.MsgOut = New AckRelay With {.ID = CType(e.MsgIn, Relay).ID} Else Thread.Sleep(3000)
                    End If
                End Sub
            Try
                a.CommandUntil("LIST SUBNETS", "Connected")
                Dim alice = Client(site, "a", "Office")
                alice.Type("emergency")
                Assert.True(SpinWait.SpinUntil(Function() relays.Any(Function(r) TypeOf r.Message Is belvotia.lib.ISM.Message.Emergency), 10000), "no relay")
                ' 1500 ms passes the 1000 ms wait, and the subnet still shows Connected because
                ' the relay was acknowledged.
                Thread.Sleep(1500)
                Assert.Contains("Connected", a.Command("LIST SUBNETS"))
                acknowledge = False
                alice.Type("over 1")
                ' The unacknowledged all clear sends subnet 2 back to Undiscovered within 10 s.
                a.CommandUntil("LIST SUBNETS", "Undiscovered", 10000)
            Finally
                fake.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RepeatsOfABroadcastArePassedOnOnceWhenDuplicatesAreIgnored()
        For Each ignore In {True, False}
            Dim port = New Random().Next(20000, 60000)
            Dim heard As New ConcurrentQueue(Of IInterStationMessage)
            ' The filter is given only in the ignoring round.
            Dim listener As New UDPIn(IPAddress.Loopback, port, SiteId.AllSites, If(ignore, New FilterByEP, Nothing))
            AddHandler listener.OnMessageReceivedEvent, Sub(s, e) heard.Enqueue(e.MsgIn)
            Dim sender As New UDPOut(IPAddress.Loopback, 0)
            Try
                ' 2 repeats 100 ms apart make 3 datagrams within about 200 ms, inside the
                ' duplicate window, so the filter passes one and no filter passes all 3.
                sender.Send(New Goodbye, New IPEndPoint(IPAddress.Loopback, port), 2US, TimeSpan.FromMilliseconds(100))
                ' 500 ms lets every repeat arrive before counting.
                Thread.Sleep(500)
                Assert.Equal(If(ignore, 1, 3), heard.Count)
            Finally
                sender.Close()
                listener.Close()
            End Try
        Next
    End Sub
End Class
