' Keeps the station-wide settings stored in station.xml under the application data folder: a
' device id, the hardware switches keyed by id, and the hosts and locations keyed by name. Fetch
' hands out one shared instance. It rebuilds that instance from the file when the file's last
' write time moves past the last one recorded, or after ForceRefresh has flagged it. Load and
' Persist are the overrides the base settings class calls to read and write the XML, and they must
' mirror each other element for element. FromXML builds separate instances from text without
' touching the cached one.
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Xml.XPath
Imports evtera.lib.Configuration

Namespace Configuration
    ''' <summary>
    ''' Holds the information that the installer knows, but that the host/server (as opposed to the UI) can also see
    ''' </summary>
    Public Class station_settings
        Inherits abstract_settings_file

        ''' <summary>
        ''' PhysicalAddress.None marks an id that has not been assigned yet; the DeviceId getter and
        ''' Persist both test for it.
        ''' </summary>
        Private _deviceId As PhysicalAddress = PhysicalAddress.None

        Private Shared Function RandomBytes(ByVal numBytes As Integer) As Byte()
            ' numBytes - 1 is the upper bound, so the array holds exactly numBytes bytes.
            Dim buffer(numBytes - 1) As Byte
            Dim gen = New Random()
            gen.NextBytes(buffer)
            Return buffer
        End Function

        Public Shared Function RandomDeviceId() As System.Net.NetworkInformation.PhysicalAddress
            ' Six random bytes, the length of a MAC-style address.
            Return New PhysicalAddress(RandomBytes(6))
        End Function

        Public Sub RegenDeviceId()
            _deviceId = RandomDeviceId()
        End Sub

        ''' <summary>
        ''' this station's unique and unchanging id, to be input to the Windows Product Activation process
        ''' </summary>
        Public ReadOnly Property DeviceId() As PhysicalAddress
            Get
                ' The first read on an instance with no stored id makes a random one; that id
                ' reaches the file only when Persist next runs.
                If _deviceId.Equals(PhysicalAddress.None) Then
                    RegenDeviceId()
                End If
                Return _deviceId
            End Get
        End Property

        Private _hardwareSwitches As New Dictionary(Of String, hardware_switch)

        ''' <summary>
        ''' the hardware_switches attached to this host and to be monitored
        ''' </summary>
        Public ReadOnly Property HardwareSwitches() As Dictionary(Of String, hardware_switch)
            Get
                Return _hardwareSwitches
            End Get
        End Property

        ''' <summary>
        ''' Host names match ignoring case under the current culture, so "Desk1" and "desk1" share
        ''' one key; hardware switch ids use the default case-sensitive comparer.
        ''' </summary>
        Private _hosts As New Dictionary(Of String, Configuration.host)(StringComparer.CurrentCultureIgnoreCase)

        ''' <summary>
        ''' the hosts this station can monitor
        ''' </summary>
        Public ReadOnly Property Hosts() As Dictionary(Of String, Configuration.host)
            Get
                Return _hosts
            End Get
        End Property

        Private _locations As Dictionary(Of String, Configuration.location) _
            = New Dictionary(Of String, Configuration.location)(StringComparer.CurrentCultureIgnoreCase)

        ''' <summary>
        ''' the locations this station can access
        ''' </summary>
        Public ReadOnly Property Locations() As Dictionary(Of String, Configuration.location)
            Get
                Return _locations
            End Get
        End Property

        ''' <summary>
        ''' Shared by all instances: the file's write time as last seen by Fetch. It starts at
        ''' MinValue, so any existing file counts as newer.
        ''' </summary>
        Private Shared _fileLastWriteTimeUtc As DateTime = DateTime.MinValue
        Private Shared _instance As station_settings = Nothing
        ''' <summary>
        ''' Set by ForceRefresh and read by Fetch, which then replaces the whole instance, so the
        ''' flag never needs clearing.
        ''' </summary>
        Private _refreshOnNextFetch As Boolean

        Public Shared Function PathToFile() As String
            Return Path.Combine(MyFolders.ApplicationData(), "station.xml")
        End Function

        Public Overrides Function FullPath() As String
            Return PathToFile()
        End Function

        Public Shared Sub ForceRefresh()
            If _instance IsNot Nothing Then
                _instance._refreshOnNextFetch = True
            End If
        End Sub

        Public Shared Function Fetch() As station_settings
            ' The timestamp check runs only when an instance already exists. The first Fetch
            ' therefore leaves the timestamp at MinValue, and the next Fetch with the file present
            ' records it and loads once more.
            If _instance IsNot Nothing AndAlso _instance.Exists() Then
                Dim fi = New FileInfo(_instance.FullPath())
                If fi.LastWriteTimeUtc > _fileLastWriteTimeUtc Then
                    ForceRefresh()
                    _fileLastWriteTimeUtc = fi.LastWriteTimeUtc
                End If
            End If
            If _instance Is Nothing OrElse _instance._refreshOnNextFetch Then
                ' A new object is built rather than reloading in place, so callers still holding
                ' the old instance are not changed under them. If the file is absent, the defaults
                ' set up by New stand.
                _instance = New station_settings
                If _instance.Exists() Then
                    _instance.Load()
                End If
            End If
            Return _instance
        End Function

        Public Shared Shadows Function FromXML(ByVal xml As String) As station_settings
            ' Empty text is rejected the same way as Nothing.
            If String.IsNullOrEmpty(xml) Then
                Throw New ArgumentNullException("xml")
            End If
            Dim result = New station_settings()
            Using reader = New StringReader(xml)
                result.Load(reader)
                Return result
            End Using
        End Function

        Public Shared Shadows Function FromXML(ByVal reader As TextReader) As station_settings
            If reader Is Nothing Then
                Throw New ArgumentNullException("reader")
            End If
            Dim result = New station_settings()
            result.Load(reader)
            Return result
        End Function

        Protected Overrides Sub Load(ByVal nav As XPathNavigator)
            If nav Is Nothing Then
                Throw New ArgumentNullException("nav")
            End If
            ' The root element must be named after the class, i.e. <station_settings>.
            If nav.Name <> Me.GetType().Name Then
                Throw New Exception(String.Format("<{0}> element expected", Me.GetType().Name))
            End If

            ' A missing device_id element yields None, which DeviceId later replaces with a random
            ' id.
            _deviceId = FetchPhysicalAddress(nav, "device_id", PhysicalAddress.None)

            ' Clearing first discards the big green button added by New, so a file without
            ' hardware switches loads with none. Dictionary.Add throws on a repeated switch id, or
            ' on a host or location name repeated ignoring case.
            _hardwareSwitches.Clear()
            For Each hardwareSwitch As hardware_switch In FetchList(nav, GetType(hardware_switch))
                _hardwareSwitches.Add(hardwareSwitch.Id, hardwareSwitch)
            Next

            _hosts.Clear()
            For Each h As host In FetchList(nav, GetType(host))
                _hosts.Add(h.Name, h)
            Next

            Locations.Clear()
            For Each loc As location In FetchList(nav, GetType(location))
                Locations.Add(loc.Name, loc)
            Next
        End Sub

        Protected Overrides Sub Persist(ByVal nav As XPathNavigator)
            If nav Is Nothing Then
                Throw New ArgumentNullException("nav")
            End If

            ' The unassigned address is passed as Nothing rather than as an address value.
            Put(nav, "device_id", CType(IIf(PhysicalAddress.None.Equals(_deviceId), Nothing, _deviceId), PhysicalAddress))

            ' Upper bound Count - 1 gives an array of exactly Count items; with Count 0 the array
            ' is empty.
            Dim aHardwareSwitchArray(_hardwareSwitches.Count - 1) As hardware_switch
            _hardwareSwitches.Values.CopyTo(aHardwareSwitchArray, 0)
            PutList(nav, GetType(hardware_switch), aHardwareSwitchArray)

            Dim aHostArray(_hosts.Count - 1) As host
            _hosts.Values.CopyTo(aHostArray, 0)
            PutList(nav, GetType(host), aHostArray)

            Dim aLocationArray(Locations.Count - 1) As location
            Locations.Values.CopyTo(aLocationArray, 0)
            PutList(nav, GetType(location), aLocationArray)
        End Sub

        Public Sub HostUpdated(ByVal changedHost As host)
            If changedHost Is Nothing Then
                Throw New ArgumentNullException("changedHost")
            End If
            Dim hostUnderUpdateHere As host
            ' A host not yet known is added under the changed host's name, with only the two
            ' fields below copied into it.
            If Not _hosts.ContainsKey(changedHost.Name) Then
                hostUnderUpdateHere = New host()
                hostUnderUpdateHere.Name = changedHost.Name
                _hosts.Add(hostUnderUpdateHere.Name, hostUnderUpdateHere)
            Else
                hostUnderUpdateHere = _hosts(changedHost.Name)
            End If
            ' Only portability and location permissions are merged; the existing host's other
            ' fields are kept.
            hostUnderUpdateHere.Portability = changedHost.Portability
            hostUnderUpdateHere.LocationNameUserPermissions = changedHost.LocationNameUserPermissions
        End Sub

        Public Sub New()
            ' A new instance always starts with the big green button switch; Load replaces it with
            ' the file's list.
            MyBase.New(Options.verifyXMLForProperSyntax)
            Dim bgb = hardware_switch.BigGreenButton()
            _hardwareSwitches.Add(bgb.Id, bgb)
        End Sub

    End Class

End Namespace
