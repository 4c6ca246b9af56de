' Picks one local network adapter and IPv4 address for this machine and keeps it as a process-wide
' cached instance. GetInstance builds the instance on first use. The constructor runs Reload,
' which reads the configured selection strategy and dispatches to SelectFirstUsableIPv4 or
' SelectPrimaryRoutableInterface. Either strategy ends in Initialise, which records the address,
' its subnet, the adapter's MAC as station id and a seed derived from that MAC; the selection
' reason is set just before that call. ForceRefresh only flags the cached instance, so the new
' selection happens on the next GetInstance call, and IsAvailable re-checks the live adapter list
' against the stored choice.
Imports System.Diagnostics
Imports System.Linq
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Text
Imports LukeSkywalker.IPNetwork

Public Class MyNetwork
    ''' <summary>
    ''' The trace source is named after the class's namespace, so the switch level that enables the
    ''' Verbose adapter dumps is configured under that name.
    ''' </summary>
    Private _myTraceSource As TraceSource = New TraceSource(Me.GetType().Namespace)

    ''' <summary>
    ''' Set to PhysicalAddress.None at the start of every selection and replaced only by Initialise,
    ''' so None means no adapter was chosen.
    ''' </summary>
    Private _stationId As System.Net.NetworkInformation.PhysicalAddress
    Private _ipAddress As System.Net.IPAddress
    Private _subnet As LukeSkywalker.IPNetwork.IPNetwork
    ''' <summary>
    ''' Taken from bytes 2 through 5 of the MAC in Initialise; it stays 0 when nothing is selected.
    ''' </summary>
    Private _randomisationSeed As Integer
    Private _selectionReason As String
    ''' <summary>
    ''' Set only by ForceRefresh. A new instance starts with False, so one flag causes exactly one
    ''' rebuild.
    ''' </summary>
    Private _refreshOnNextFetch As Boolean = False

    Public Shared Function AnyNetworkAvailable() As Boolean
        Return System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable
    End Function

    Public ReadOnly Property IsAvailable As Boolean
        Get
            ' If the None sentinels from Reload are still in place, nothing was selected, and the
            ' result is False without enumerating adapters.
            If _stationId.Equals(PhysicalAddress.None) OrElse _ipAddress.Equals(IPAddress.None) Then Return False

            ' The stored choice counts as available only if an adapter with the same MAC is still
            ' up and still carries the same address as a non-loopback, non-link-local IPv4 unicast
            ' address. An address change or the adapter going down makes this False until a
            ' refresh.
            For Each nic As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                If nic.GetPhysicalAddress.Equals(_stationId) Then ' grab the correct adapter based on the MAC address
                    If nic.OperationalStatus = OperationalStatus.Up Then
                        For Each intf As UnicastIPAddressInformation In nic.GetIPProperties.UnicastAddresses
                            If intf.Address.Equals(_ipAddress) Then
                                If intf.Address.AddressFamily = AddressFamily.InterNetwork AndAlso
                                   Not (IPAddress.IsLoopback(intf.Address) OrElse intf.Address.IsLinkLocal()) Then
                                    Return True
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            Return False
        End Get
    End Property

    Public ReadOnly Property StationId As System.Net.NetworkInformation.PhysicalAddress
        Get
            Return _stationId
        End Get
    End Property

    Public ReadOnly Property IPAddress As System.Net.IPAddress
        Get
            Return _ipAddress
        End Get
    End Property

    Public ReadOnly Property Subnet As LukeSkywalker.IPNetwork.IPNetwork
        Get
            Return _subnet
        End Get
    End Property

    ''' <summary>
    ''' The integer seed is returned through the language's implicit conversion to String, so a seed
    ''' of 1234 reads as "1234".
    ''' </summary>
    Public ReadOnly Property RandomisationSeed As String
        Get
            Return _randomisationSeed
        End Get
    End Property

    Public ReadOnly Property SelectionReason As String
        Get
            Return _selectionReason
        End Get
    End Property

    Protected Sub Initialise(nic As System.Net.NetworkInformation.NetworkInterface, inf As UnicastIPAddressInformation)

        _ipAddress = inf.Address
        Dim convertedNetwork = IPNetwork.Parse(inf.Address, inf.IPv4Mask)
        _subnet = IPNetwork.Parse(convertedNetwork.ToString)

        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Selected adapter: {0}", Describe(nic))
        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Selected interface: {0}", Describe(inf))

        _stationId = nic.GetPhysicalAddress
        ' ToInt32 at offset 2 reads four bytes, so the MAC needs at least six bytes. For a
        ' six-byte MAC, the seed comes from its last four bytes in the machine's byte order.
        _randomisationSeed = System.BitConverter.ToInt32(nic.GetPhysicalAddress.GetAddressBytes, 2)
    End Sub


    ''' <summary>
    ''' Produces a one-line trace description of an adapter. The HasMacAddress, IsOperational and
    ''' IsPreferredType flags mirror the filters used during selection, and HasIPv4Gateway mirrors
    ''' the gateway part of the score, so a log shows why an adapter was kept, skipped or ranked.
    ''' </summary>
    Private Function Describe(adapter As NetworkInterface) As String
        If adapter Is Nothing Then Throw New ArgumentNullException(NameOf(adapter))

        Dim ipProps As IPInterfaceProperties = adapter.GetIPProperties()
        Dim mac As PhysicalAddress = adapter.GetPhysicalAddress()
        Dim hasMac As Boolean = (mac IsNot Nothing AndAlso Not PhysicalAddress.None.Equals(mac))
        Dim isOperational As Boolean = (adapter.OperationalStatus = OperationalStatus.Up)
        Dim isPreferredType As Boolean =
            (adapter.NetworkInterfaceType = NetworkInterfaceType.Ethernet OrElse
             adapter.NetworkInterfaceType = NetworkInterfaceType.Wireless80211)
        Dim hasIPv4Gateway As Boolean = ipProps.GatewayAddresses.Any(
            Function(g) g.Address.AddressFamily = AddressFamily.InterNetwork
        )

        ' Build a friendly string of IPv4 default gateways
        Dim v4GatewaysBuilder As New StringBuilder()
        ' Only IPv4 gateways are listed, joined with "; ". An adapter with none shows
        ' IPv4Gateways: [].
        For Each gw As GatewayIPAddressInformation In ipProps.GatewayAddresses
            If gw.Address.AddressFamily = AddressFamily.InterNetwork Then
                If v4GatewaysBuilder.Length > 0 Then v4GatewaysBuilder.Append("; ")
                v4GatewaysBuilder.Append(gw.Address.ToString())
            End If
        Next
        Dim ipv4GatewaysDescription As String = v4GatewaysBuilder.ToString()

        Dim s As New StringBuilder()
        s.AppendFormat("Name: {0}, ", adapter.Name)
        s.AppendFormat("Description: {0}, ", adapter.Description)
        If mac Is Nothing Then
            s.Append("PhysicalAddress: [null], ")
        ElseIf PhysicalAddress.None.Equals(mac) Then
            s.Append("PhysicalAddress: [none], ")
        Else
            s.AppendFormat("PhysicalAddress: {0}, ", mac)
        End If
        s.AppendFormat("OperationalStatus: {0}, ", adapter.OperationalStatus)
        s.AppendFormat("NetworkInterfaceType: {0}, ", adapter.NetworkInterfaceType)
        s.AppendFormat(
            "Supports(NetworkSelection): HasMacAddress={0}; IsOperational={1}; IsPreferredType={2}; HasIPv4Gateway={3}, ",
            hasMac, isOperational, isPreferredType, hasIPv4Gateway
        )
        s.AppendFormat("IPv4Gateways: [{0}], ", ipv4GatewaysDescription)
        s.AppendFormat("UnicastAddressCount: {0}", ipProps.UnicastAddresses.Count)
        Return s.ToString()
    End Function

    ''' <summary>
    ''' Describes one unicast address with the same tests the selectors apply: IsUsableIPv4 is the
    ''' IPv4, non-loopback, non-link-local filter, and IsPrivateIPv4 is the value that feeds the
    ''' score.
    ''' </summary>
    Private Function Describe(intf As UnicastIPAddressInformation) As String
        If intf Is Nothing Then Throw New ArgumentNullException(NameOf(intf))

        Dim isIPv4 As Boolean = (intf.Address.AddressFamily = AddressFamily.InterNetwork)
        Dim isLoop As Boolean = IPAddress.IsLoopback(intf.Address)
        Dim isLinkLocal As Boolean = intf.Address.IsLinkLocal()
        Dim isUsableIPv4 As Boolean = isIPv4 AndAlso Not isLoop AndAlso Not isLinkLocal
        Dim isPrivateAddress As Boolean = isIPv4 AndAlso IsPrivateIpv4(intf.Address)

        Dim s As New StringBuilder()
        s.AppendFormat("Address: {0}, ", intf.Address)
        s.AppendFormat("AddressFamily: {0}, ", intf.Address.AddressFamily)
        s.AppendFormat("IsLoopback: {0}, ", isLoop)
        s.AppendFormat("IsLinkLocal: {0}, ", isLinkLocal)
        s.AppendFormat("IsUsableIPv4: {0}, ", isUsableIPv4)
        s.AppendFormat("IsPrivateIPv4: {0}, ", isPrivateAddress)
        ' Uses the same two-step parse as Initialise, so the logged subnet matches what would be
        ' stored for this address.
        If isIPv4 Then
            ' Surface the prefix/mask and subnet for quick manual validation
            Dim net As IPNetwork = IPNetwork.Parse(intf.Address, intf.IPv4Mask)
            s.AppendFormat("IPv4Mask: {0}, ", intf.IPv4Mask)
            s.AppendFormat("Subnet: {0}, ", IPNetwork.Parse(net.ToString()))
        End If
        s.AppendFormat("PrefixOrigin: {0}, ", PrefixOriginOf(intf))
        s.AppendFormat("IsDnsEligible: {0}, ", intf.IsDnsEligible)
        s.AppendFormat("IsTransient: {0}", intf.IsTransient)
        Return s.ToString()
    End Function

    ''' <summary>
    ''' Resets the selection to the None sentinels and a default reason before dispatching, so a
    ''' strategy that finds nothing leaves the instance unavailable with "No suitable interface
    ''' found". The strategy is read from site settings on every reload. An unhandled value throws,
    ''' and because Reload runs in the constructor, the exception surfaces from GetInstance and the
    ''' cached instance is not replaced.
    ''' </summary>
    Private Sub Reload()

        _ipAddress = IPAddress.None
        _stationId = PhysicalAddress.None
        _selectionReason = "No suitable interface found"

        Dim strategy As Misc.NetworkSelectionStrategies = Configuration.site_settings.Fetch.NetworkSelectionStrategy
        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "NetworkSelectionStrategy: {0}", strategy)

        Select Case strategy
            Case Misc.NetworkSelectionStrategies.FirstUsableIPv4
                SelectFirstUsableIPv4()

            Case Misc.NetworkSelectionStrategies.PrimaryRoutableInterface
                SelectPrimaryRoutableInterface()

            Case Else
                Throw New Exception($"Missing handler for NetworkSelectionStrategy: {strategy}")
        End Select

    End Sub

    ''' <summary>
    ''' Walks adapters in the order the OS enumerates them and keeps only up adapters with a MAC,
    ''' and only their IPv4, non-loopback, non-link-local addresses. With no configured subnets, the
    ''' first such address wins at once. Otherwise the first one inside any configured subnet wins;
    ''' failing that, the first survivor overall is used with a reason saying it lies outside the
    ''' configured subnets. Any adapter type is accepted here.
    ''' </summary>
    Private Sub SelectFirstUsableIPv4()
        Dim bestNic As NetworkInterface
        Dim bestInf As UnicastIPAddressInformation

        _ipAddress = IPAddress.None
        _stationId = PhysicalAddress.None

        ' The verbose dump enumerates adapters separately and only when the switch allows Verbose,
        ' since Describe queries IP properties for each adapter.
        If _myTraceSource.Switch.ShouldTrace(TraceEventType.Verbose) Then
            For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "Found adapter: {0}", Describe(nic))
            Next
        End If

        bestNic = Nothing
        bestInf = Nothing
        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()

            If _myTraceSource.Switch.ShouldTrace(TraceEventType.Verbose) Then
                _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "Considering NIC: {0} ({1})", nic.Name, nic.Id)
            End If

            If nic.OperationalStatus <> OperationalStatus.Up Then
                Continue For
            End If

            If PhysicalAddress.None.Equals(nic.GetPhysicalAddress()) Then
                ' Technically if the NIC is up I'm not sure how this is possible, but for good measure -- skip NICs with no address
                Continue For
            End If

            For Each inf As UnicastIPAddressInformation In nic.GetIPProperties.UnicastAddresses

                If inf.Address.AddressFamily <> AddressFamily.InterNetwork Then
                    Continue For
                End If

                If IPAddress.IsLoopback(inf.Address) Then
                    Continue For
                End If

                If inf.Address.IsLinkLocal Then
                    Continue For
                End If

                ' OK this is a candidate. If we have a subnet list, make sure this address is in it.
                If Configuration.site_settings.Fetch.Subnets.Count = 0 Then
                    ' No subnets configured. Take the first candidate.
                    _selectionReason = "First usable IPv4"
                    Initialise(nic, inf)
                    Exit Sub
                Else
                    ' No short-lived or well-known addresses. See if it is on a wanted subnet.
                    For Each candidateSubnet As IPNetwork In Configuration.site_settings.Fetch.Subnets.Keys
                        If IPNetwork.Contains(candidateSubnet, inf.Address) Then
                            _selectionReason = $"Matched preferred subnet {candidateSubnet}"
                            Initialise(nic, inf)
                            Exit Sub
                        End If
                    Next
                    ' This address is not within a designated subnet. Remember this as a candidate, but keep going.
                    If bestNic Is Nothing AndAlso bestInf Is Nothing Then
                        bestNic = nic
                        bestInf = inf
                    End If
                End If
            Next
        Next

        ' bestNic is set only when subnets are configured and no address matched them. If nothing
        ' survived the filters, the None sentinels and Reload's default reason remain.
        If bestNic IsNot Nothing AndAlso bestInf IsNot Nothing Then
            _selectionReason = "First usable IPv4 (outside configured subnets)"
            Initialise(bestNic, bestInf)
        End If
    End Sub

    ''' <summary>
    ''' Chooses among up Ethernet and Wi-Fi adapters that have a MAC, in four stages that each end
    ''' the search on success. The stages are a configured-subnet match, then the address the OS
    ''' would use to reach the first IPv4 gateway found, then the highest ScoreLanCandidate total,
    ''' and finally SelectFirstUsableIPv4 when no candidate exists at all.
    ''' </summary>
    Private Sub SelectPrimaryRoutableInterface()
        Dim nics As NetworkInterface()
        Dim subnets As Dictionary(Of IPNetwork, Configuration.subnet).KeyCollection
        Dim candidates As List(Of Tuple(Of NetworkInterface, UnicastIPAddressInformation))
        Dim probeTarget As IPAddress
        Dim routeResolved As Boolean
        Dim resolvedAddress As IPAddress
        Dim bestNic As NetworkInterface
        Dim bestInf As UnicastIPAddressInformation
        Dim bestScore As Integer
        Dim scoreBreakdown As String
        Dim score As Integer

        _ipAddress = IPAddress.None
        _stationId = PhysicalAddress.None
        nics = NetworkInterface.GetAllNetworkInterfaces
        ' The keys of the configured subnet dictionary are read once for the whole selection.
        subnets = Configuration.site_settings.Fetch.Subnets.Keys

        If _myTraceSource.Switch.ShouldTrace(TraceEventType.Verbose) Then
            For Each nic As NetworkInterface In nics
                _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "Found adapter: {0}", Describe(nic))
            Next
        End If

        candidates = New List(Of Tuple(Of NetworkInterface, UnicastIPAddressInformation))

        ' Keep a candidate list of usable LAN addresses.
        For Each nic As NetworkInterface In nics
            If nic.OperationalStatus <> OperationalStatus.Up Then Continue For
            If PhysicalAddress.None.Equals(nic.GetPhysicalAddress()) Then Continue For
            If nic.NetworkInterfaceType <> NetworkInterfaceType.Ethernet AndAlso nic.NetworkInterfaceType <> NetworkInterfaceType.Wireless80211 Then
                Continue For
            End If

            Dim props As IPInterfaceProperties = nic.GetIPProperties
            For Each inf As UnicastIPAddressInformation In props.UnicastAddresses
                If inf.Address.AddressFamily <> AddressFamily.InterNetwork Then Continue For
                If IPAddress.IsLoopback(inf.Address) Then Continue For
                If inf.Address.IsLinkLocal Then Continue For

                candidates.Add(Tuple.Create(nic, inf))
            Next
        Next

        ' Preferred subnets short-circuit the ranking.
        If subnets.Count > 0 Then
            ' Candidate order takes precedence over subnet order: the first candidate lying in any
            ' configured subnet wins, even if a later candidate matches an earlier-listed subnet.
            For Each candidate In candidates
                For Each candidateSubnet As IPNetwork In subnets
                    If IPNetwork.Contains(candidateSubnet, candidate.Item2.Address) Then
                        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "PrimaryRoutable: selected by preferred subnet. NIC={0}, IP={1}, Subnet={2}",
                                                  candidate.Item1.Name, candidate.Item2.Address, candidateSubnet)
                        _selectionReason = $"Matched preferred subnet {candidateSubnet}"
                        Initialise(candidate.Item1, candidate.Item2)
                        Exit Sub
                    End If
                Next
            Next
        End If

        probeTarget = Nothing
        ' The probe target is the first IPv4 gateway of the first candidate adapter that has one;
        ' other adapters' gateways are not probed.
        For Each candidate In candidates
            Dim gateway As GatewayIPAddressInformation
            gateway = candidate.Item1.GetIPProperties().GatewayAddresses.
                                      FirstOrDefault(Function(g) g.Address.AddressFamily = AddressFamily.InterNetwork)
            If gateway IsNot Nothing Then
                probeTarget = gateway.Address
                Exit For
            End If
        Next

        routeResolved = False
        resolvedAddress = Nothing
        If probeTarget IsNot Nothing Then
            routeResolved = TryGetRoutedLocalIPv4(probeTarget, resolvedAddress)
        End If
        _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "PrimaryRoutable: route probe target={0}, success={1}, routedAddress={2}",
                                  If(probeTarget Is Nothing, "[none]", probeTarget.ToString()),
                                  routeResolved,
                                  If(resolvedAddress Is Nothing, "[none]", resolvedAddress.ToString()))

        ' The routed address only counts if it belongs to a candidate. If the OS would route
        ' through an adapter filtered out above, such as one that is neither Ethernet nor Wi-Fi,
        ' selection falls through to scoring.
        If routeResolved Then
            ' OS route probing is authoritative when available.
            For Each candidate In candidates
                If Object.Equals(candidate.Item2.Address, resolvedAddress) Then
                    _myTraceSource.TraceEvent(TraceEventType.Information, 0, "PrimaryRoutable: selected by route probe. NIC={0}, IP={1}",
                                              candidate.Item1.Name, candidate.Item2.Address)
                    _selectionReason = "OS routing decision (route probe)"
                    Initialise(candidate.Item1, candidate.Item2)
                    Exit Sub
                End If
            Next
        End If

        bestNic = Nothing
        bestInf = Nothing
        ' Every score is at least 0, so starting at Integer.MinValue means the first candidate is
        ' always taken. The strict greater-than keeps the earliest candidate on a tie.
        bestScore = Integer.MinValue
        For Each candidate In candidates
            scoreBreakdown = Nothing
            score = ScoreLanCandidate(candidate.Item1, candidate.Item2, scoreBreakdown)
            _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "PrimaryRoutable: candidate NIC={0}, IP={1}, Score={2}, Breakdown={3}",
                                      candidate.Item1.Name, candidate.Item2.Address, score, scoreBreakdown)
            If score > bestScore Then
                bestScore = score
                bestNic = candidate.Item1
                bestInf = candidate.Item2
            End If
        Next

        If bestNic IsNot Nothing Then
            _myTraceSource.TraceEvent(TraceEventType.Information, 0, "PrimaryRoutable: selected by score. NIC={0}, IP={1}, Score={2}",
                                      bestNic.Name, bestInf.Address, bestScore)
            _selectionReason = $"Highest LAN score ({bestScore})"
            Initialise(bestNic, bestInf)
            Exit Sub
        End If

        ' Only reached when no Ethernet or Wi-Fi candidate exists. The fallback resets the
        ' sentinels again and may pick an adapter of another type; if nothing qualifies there
        ' either, Reload's default reason stays in place.
        _myTraceSource.TraceEvent(TraceEventType.Warning, 0, "PrimaryRoutable: no candidate selected; falling back to SelectFirstUsableIPv4.")
        SelectFirstUsableIPv4()
    End Sub

    ''' <summary>
    ''' Returns the first adapter, in OS enumeration order, that carries the given address among its
    ''' unicast addresses, or Nothing. IPAddress equality compares address values, not references.
    ''' </summary>
    Public Shared Function FindNetworkInterface(Address As IPAddress) As System.Net.NetworkInformation.NetworkInterface
        If Address Is Nothing Then Throw New ArgumentNullException(NameOf(Address))

        For Each candidate As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            For Each inf As UnicastIPAddressInformation In candidate.GetIPProperties.UnicastAddresses
                If Object.Equals(Address, inf.Address) Then
                    Return candidate
                End If
            Next
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Protected, so instances come from GetInstance or a subclass; construction performs the full
    ''' selection immediately.
    ''' </summary>
    Protected Sub New()
        Reload()
    End Sub

    ''' <summary>
    ''' Does nothing before the first GetInstance. After that, the existing instance keeps answering
    ''' until the next GetInstance replaces it.
    ''' </summary>
    Public Shared Sub ForceRefresh()
        If _instance IsNot Nothing Then _instance._refreshOnNextFetch = True
    End Sub

    ''' <summary>
    ''' The single cached selection shared by all callers of GetInstance.
    ''' </summary>
    Private Shared _instance As MyNetwork
    Public Shared Function GetInstance() As MyNetwork
        If _instance Is Nothing OrElse _instance._refreshOnNextFetch Then
            _instance = New MyNetwork
        End If
        Return _instance
    End Function

    ''' <summary>
    ''' Lets the OS choose the local source address for a route to probeTarget. A loopback or
    ''' link-local result, or any exception, yields False with localAddress left as Nothing;
    ''' exceptions are logged at Verbose level only.
    ''' </summary>
    Private Function TryGetRoutedLocalIPv4(probeTarget As IPAddress, ByRef localAddress As IPAddress) As Boolean
        localAddress = Nothing
        Try
            Using socket As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                ' UDP connect performs route lookup and source-address selection without sending traffic.
                socket.Connect(probeTarget, Constants.DNS_PORT)
                Dim localEndpoint As IPEndPoint = TryCast(socket.LocalEndPoint, IPEndPoint)
                If localEndpoint Is Nothing OrElse localEndpoint.Address Is Nothing Then Return False
                If IPAddress.IsLoopback(localEndpoint.Address) OrElse localEndpoint.Address.IsLinkLocal Then Return False
                localAddress = localEndpoint.Address
                Return True
            End Using
        Catch e As Exception
            _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "PrimaryRoutable: route probe failed: {0}: {1}", e.GetType().Name, e.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds fixed weights: IPv4 gateway 40, private address 30, DHCP origin 20, manual origin 10,
    ''' DNS eligible 10, not transient 5. DHCP and manual exclude each other, so the maximum is 105.
    ''' For example, a DHCP private address on an adapter with a gateway, DNS eligible and not
    ''' transient scores 40+30+20+10+5 = 105, and the same with a manual address scores 95. The
    ''' breakdown lists the inputs, not the points.
    ''' </summary>
    Private Shared Function ScoreLanCandidate(nic As NetworkInterface, inf As UnicastIPAddressInformation, ByRef breakdown As String) As Integer
        Dim total As Integer
        Dim props As IPInterfaceProperties
        Dim hasIPv4Gateway As Boolean
        Dim isPrivateAddress As Boolean
        Dim isDhcp As Boolean
        Dim isManual As Boolean
        Dim isDnsEligible As Boolean
        Dim isNonTransient As Boolean

        total = 0
        props = nic.GetIPProperties
        hasIPv4Gateway = props.GatewayAddresses.Any(Function(g) g.Address.AddressFamily = AddressFamily.InterNetwork)
        isPrivateAddress = IsPrivateIpv4(inf.Address)
        isDhcp = PrefixOriginOf(inf) = PrefixOrigin.Dhcp
        isManual = PrefixOriginOf(inf) = PrefixOrigin.Manual
        isDnsEligible = inf.IsDnsEligible
        isNonTransient = Not inf.IsTransient

        If hasIPv4Gateway Then total += 40
        If isPrivateAddress Then total += 30
        If isDhcp Then total += 20
        If isManual Then total += 10
        If isDnsEligible Then total += 10
        If isNonTransient Then total += 5

        breakdown = $"HasIPv4Gateway={hasIPv4Gateway}; IsPrivateIPv4={isPrivateAddress}; PrefixOrigin={PrefixOriginOf(inf)}; IsDnsEligible={isDnsEligible}; IsTransient={inf.IsTransient}"
        Return total
    End Function

    ''' <summary>
    ''' Mono does not implement PrefixOrigin; there it counts as Other.
    ''' </summary>
    Private Shared Function PrefixOriginOf(inf As UnicastIPAddressInformation) As PrefixOrigin
        ' Only NotImplementedException is mapped; other exceptions from the property propagate to
        ' the caller.
        Try
            Return inf.PrefixOrigin
        Catch ex As NotImplementedException
            Return PrefixOrigin.Other
        End Try
    End Function

    Private Shared Function IsPrivateIpv4(address As IPAddress) As Boolean
        Dim bytes As Byte()
        If address Is Nothing OrElse address.AddressFamily <> AddressFamily.InterNetwork Then Return False

        bytes = address.GetAddressBytes()
        Return bytes(0) = &HA OrElse
               (bytes(0) = &HAC AndAlso bytes(1) >= &H10 AndAlso bytes(1) <= &H1F) OrElse
               (bytes(0) = &HC0 AndAlso bytes(1) = &HA8)
    End Function
End Class
