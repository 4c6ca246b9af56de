Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Security.Principal
Imports evtera.lib
Imports evtera.lib.Configuration
Imports LukeSkywalker.IPNetwork
Imports Xunit

Public Class NetworkTests

    <Fact>
    Public Sub EachStrategyPicksAnAddressOfThisMachine()
        ' The test needs at least one network on the machine.
        Assert.True(MyNetwork.AnyNetworkAvailable)
        Try
            For Each strategy In {Misc.NetworkSelectionStrategies.FirstUsableIPv4, Misc.NetworkSelectionStrategies.PrimaryRoutableInterface}
                site_settings.ForceRefresh()
                ' The site settings are refreshed and the strategy is set first.
                ' MyNetwork.ForceRefresh then makes GetInstance choose again under that strategy.
                site_settings.Fetch.NetworkSelectionStrategy = strategy
                MyNetwork.ForceRefresh()
                Dim net = MyNetwork.GetInstance
                ' SelectionReason serves as the failure message.
                Assert.True(net.IsAvailable, net.SelectionReason)
                ' The station id is the MAC of the interface that holds the chosen address.
                Assert.Equal(net.StationId, MyNetwork.FindNetworkInterface(net.IPAddress).GetPhysicalAddress)
                Assert.True(IPNetwork.Contains(net.Subnet, net.IPAddress))
                ' An AckGetStatus prepared with Nothing reports the same address.
                Assert.Equal(net.IPAddress, IPM.Message.AckGetStatus.Prepare(Nothing, Nothing).IPAddress)
            Next
        Finally
            ' The cached settings and network are reset whatever happens, so later tests start
            ' from the defaults.
            site_settings.ForceRefresh()
            MyNetwork.ForceRefresh()
        End Try
    End Sub

    Private Shared Function NewStation(n As Integer, ip As String, ParamArray sessions As LogonSession()) As Station
        ' The MAC is 02-00-00-00-00-n, so each n gives a distinct station.
        Dim st As New Station With {.ID = New PhysicalAddress({2, 0, 0, 0, 0, CByte(n)}), .IP = IPAddress.Parse(ip)}
        For Each s In sessions
            st.LogonSessions.Add(s.SID, s)
        Next
        Return st
    End Function

    Private Shared Function Session(rid As Integer, group As Integer, secsIdle As Integer?) As LogonSession
        ' Without secsIdle, LastActivity stays at Nothing, the default date.
        Return New LogonSession With {.SID = New SecurityIdentifier("S-1-5-21-" & rid), .GroupId = group, .LocationName = "Desk",
                                      .LastActivity = If(secsIdle.HasValue, Date.Now.AddSeconds(-secsIdle.Value), Nothing)}
    End Function

    <Fact>
    Public Sub StationsBySessionHeartbeatAndSubnet()
        Dim here = IPNetwork.Parse("192.0.2.0/24"), there = IPNetwork.Parse("198.51.100.0/24")
        ' Station a holds three sessions: 1001 in group 3 idle 10 s, 1002 in group 5 idle 100 s,
        ' and 1003 in group 3 with no activity.
        Dim a = NewStation(1, "192.0.2.10", Session(1001, 3, 10), Session(1002, 5, 100), Session(1003, 3, Nothing)), b = NewStation(2, "192.0.2.11"), c = NewStation(3, "198.51.100.7")
        Dim stations As New StationList
        For Each st In {a, b, c}
            stations.Add(st.ID, st)
        Next
        ' With a 30 s limit only 1001 can respond. 1002 has been idle 100 s, and 1003 has no
        ' activity at all.
        Assert.Equal("S-1-5-21-1001", a.LogonSessions.WhereAvailableToRespond(30).Keys.Single.Value)
        ' Group 3 matches 1001 and 1003. Including ALL_GROUPS_GROUP_ID in the filter matches all
        ' three sessions.
        Assert.Equal(2, a.LogonSessions.WhereGroupMatches({3}).Count)
        Assert.Equal(3, a.LogonSessions.WhereGroupMatches({5, Constants.ALL_GROUPS_GROUP_ID}).Count)

        ' Two minutes without a heartbeat exceeds the one-minute limit, so b is a ghost until
        ' HeartbeatDetected resets it.
        b.PeriodSinceLastHeartbeat = TimeSpan.FromMinutes(2)
        Assert.Same(b, stations.GetGhosts(TimeSpan.FromMinutes(1)).Values.Single)
        b.HeartbeatDetected()
        Assert.Empty(stations.GetGhosts(TimeSpan.FromMinutes(1)))
        Assert.Same(c, stations.InSubnet(there).Values.Single)

        ' copies are independent down to the sessions
        Dim copy = stations.CopyForEnum(here)
        Assert.Equal(2, copy.Count)
        ' Changing the copy's session leaves the original session's location unchanged.
        copy(a.ID).LogonSessions.Values.First.LocationName = "Elsewhere"
        Assert.Equal("Desk", a.LogonSessions.Values.First.LocationName)

        ' the other subnet's master now reports d only: c goes, d comes, this subnet stays
        Dim d = NewStation(4, "198.51.100.8")
        stations.MergeStationsInSubnet(there, New StationList From {{d.ID, d}})
        Assert.Equal({a.ID, b.ID, d.ID}, stations.Values.OrderBy(Function(st) st.IP.ToString).Select(Function(st) st.ID))
    End Sub

End Class
