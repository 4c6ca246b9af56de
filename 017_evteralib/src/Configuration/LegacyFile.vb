' Reads a legacy INI file named config.ini from the directory of the executing assembly and
' carries its values into newer settings objects, one MigrateTo overload per target type. The site
' overload compares ports and broadcast addresses and records differences as text in
' MigrationWarnings rather than changing the settings. The licence overload runs migrate.exe and
' reads the "decode" file it leaves behind. The same file also holds emergency_category, a
' settings class that loads and persists its name, repeat interval and two tips as XML children of
' an element named after the class.
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports evtera.lib.Configuration
Imports LukeSkywalker.IPNetwork
Imports obrenix.extension

Namespace Configuration

    Public Class LegacyFile
        Public Const Filename As String = "config.ini"

        ''' <summary>
        ''' Only the site_settings overload writes here, and it clears the buffer first, so after
        ''' that call it holds only that run's warnings; the other overloads leave it as it was.
        ''' </summary>
        Private _migrationWarnings As New StringBuilder

        Public ReadOnly Property ClientVer As String
            Get
                ' Unlike the MigrateTo overloads, this property checks for the file first and
                ' throws FileNotFoundException naming the full path.
                If Not Exists() Then Throw New FileNotFoundException(FullPath)
                Return (New IniFile(FullPath)).GetString("config", "ClientVer", String.Empty)
            End Get
        End Property

        Public ReadOnly Property MigrationWarnings() As StringBuilder
            Get
                Return _migrationWarnings
            End Get
        End Property

        Private Sub WriteToLog(msg As String)
            _migrationWarnings.AppendLine(msg)
        End Sub

        Private Sub WriteHeadingToLog(msg As String)
            ' A blank line goes before a heading only when text is already present, so the PORTS
            ' and SUBNETS sections come out separated without a leading blank line.
            If _migrationWarnings.Length > 0 Then _migrationWarnings.AppendLine()
            _migrationWarnings.AppendLine(msg)
        End Sub

        Public Shared Function FullPath() As String
            ' The file is found next to the executing assembly, not in the current working
            ' directory.
            Return Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location), Filename)
        End Function

        Public Shared Function Exists() As Boolean
            Return File.Exists(FullPath())
        End Function

        Public Sub MigrateTo(settings As site_settings)
            If settings Is Nothing Then Throw New ArgumentNullException(NameOf(settings))

            _migrationWarnings.Length = 0
            Dim ini As New IniFile(FullPath)

            Const network_txt = "Networks"
            Const site_txt = "config"

            'UDPPort
            Const tags_port_txt = "PanicPort"

            Dim v2PanicPort As String = ini.GetString(site_txt, tags_port_txt, String.Empty)
            ' v2PanicPort is passed as the default for both keys. The values are compared as
            ' strings with UDPPort.ToString, so with PanicPort=5000, no Tx or Rx keys and UDPPort
            ' 5000 nothing is logged, while PanicTxPort=5001 logs a warning.
            Dim v2TxPort As String = ini.GetString(site_txt, "PanicTxPort", v2PanicPort)
            Dim V2RxPort As String = ini.GetString(site_txt, "PanicRxPort", v2PanicPort)

            If Not v2TxPort = settings.UDPPort.ToString() OrElse Not V2RxPort = settings.UDPPort.ToString Then
                WriteHeadingToLog("PORTS")
                WriteToLog(String.Format("v2 was configured to use PanicTxPort {0} and PanicRxPort {1} but new settings use UDP {2}", v2TxPort, V2RxPort, settings.UDPPort))
            End If

            'Broadcast addresses
            Dim v2BroadcastAddresses As New List(Of IPAddress)
            Dim index As Integer = 1
            ' Keys are numbered from 1 and the scan stops at the first empty Broadcast entry, so
            ' with Broadcast1 and Broadcast3 set but Broadcast2 empty, only Broadcast1 is read.
            While ini.GetString(network_txt, "Broadcast" & index, String.Empty) <> String.Empty
                Dim address As IPAddress
                Try
                    address = IPAddress.Parse(ini.GetString(network_txt, "Broadcast" & index, String.Empty))
                Catch ex As FormatException
                    ' An unparseable address becomes IPAddress.None, which the filter below
                    ' excludes, so a bad entry is dropped without ending the scan.
                    address = IPAddress.None
                End Try
                Dim subnet As IPAddress
                Try
                    subnet = IPAddress.Parse(ini.GetString(network_txt, "Subnet" & index, String.Empty))
                Catch ex As FormatException
                    subnet = IPAddress.None
                End Try
                If Not address.Equals(IPAddress.None) AndAlso Not address.IsLoopback AndAlso Not address.IsLinkLocal AndAlso Not address.IsBroadcastToCurrentNetwork Then
                    v2BroadcastAddresses.Add(address)
                End If
                index += 1
            End While
            ' With no usable v2 entries, the current network's broadcast address stands in, but
            ' only when MyNetwork reports it available.
            If v2BroadcastAddresses.Count = 0 Then

                With MyNetwork.GetInstance()
                    If .IsAvailable Then v2BroadcastAddresses.Add(.Subnet.Broadcast)
                End With
            End If

            'Subnets
            Dim v3BroadcastAddresses As New List(Of IPAddress)
            For Each subnet In settings.Subnets.Values
                v3BroadcastAddresses.Add(subnet.Address.Broadcast)
            Next

            ' The current network's broadcast is added to the v3 list as well, so a v2 list that
            ' holds only the fallback address is never reported as lost while the network is
            ' available.
            With MyNetwork.GetInstance()
                If .IsAvailable Then v3BroadcastAddresses.Add(.Subnet.Broadcast)
            End With

            Dim subnetsWereLost As Boolean = False
            For Each v2Broadcast In v2BroadcastAddresses
                ' Only the v2 broadcast addresses are compared. A subnet counts as lost when its
                ' broadcast address is not among the v3 ones, whatever its subnet mask.
                If Not v3BroadcastAddresses.Contains(v2Broadcast) Then
                    subnetsWereLost = True
                End If
            Next

            If subnetsWereLost Then
                WriteHeadingToLog("SUBNETS")
                WriteToLog("One (or more) subnet(s) from the v2 configuration are missing")
                WriteToLog(String.Format("{0,-2} {1,-15} {2,-15} {3,-5} {4,-5} {5,-15}", "#", "Subnet", "Broadcast", "DoB't", "DoI'l", "Migrated?"))
                WriteToLog(New String("-"c, 62))
                ' The report reads every numbered entry again instead of using the filtered list,
                ' so entries that were dropped above still get a row.
                index = 1
                While ini.GetString(network_txt, "Broadcast" & index, String.Empty) <> String.Empty
                    Dim address As IPAddress
                    Try
                        address = IPAddress.Parse(ini.GetString(network_txt, "Broadcast" & index, String.Empty))
                    Catch ex As FormatException
                        address = IPAddress.None
                    End Try
                    Dim disposition As String
                    If v2BroadcastAddresses.Contains(address) Then
                        If v3BroadcastAddresses.Contains(address) Then
                            disposition = "migrated"
                        Else
                            disposition = "missing from v3"
                        End If
                    Else
                        ' Entries that failed to parse or were filtered out as loopback,
                        ' link-local or current-network broadcast land here.
                        disposition = "safely ignored"

                    End If
                    ' Each row shows the raw INI text rather than the parsed values, padded to the
                    ' widths in the header line.
                    WriteToLog(String.Format("{0,-2} {1,-15} {2,-15} {3,-5} {4,-5} {5,-15}", index, ini.GetString(network_txt, "Subnet" & index, String.Empty), ini.GetString(network_txt, "Broadcast" & index, "."), ini.GetString(network_txt, "DoBroadcast" & index, "."), ini.GetString(network_txt, "DoIndividual" & index, "."), disposition))

                    index += 1
                End While

            End If

        End Sub

        Public Sub MigrateTo(settings As station_settings)
            If settings Is Nothing Then Throw New ArgumentNullException("settings")

            Dim ini As New IniFile(FullPath)
            Dim locationName As String = ini.GetString("config", "LocationStr", Nothing)
            ' A host is created only when LocationStr is non-empty. It is registered under the
            ' machine name and then looked up again by that name, so the location is recorded on
            ' whatever entry the settings hold for that name after HostUpdated.
            If Not String.IsNullOrEmpty(locationName) Then
                Dim myHost As New host
                myHost.Portability = Misc.PortabilityModes.Movable
                myHost.Name = My.Computer.Name
                settings.HostUpdated(myHost)
                settings.Hosts(myHost.Name).RecordUseOfLocationName(locationName)
            End If

            Dim remoteCom = ini.GetString("config", "RemoteCom", Nothing)
            ' An empty value or "0" means no switch. Otherwise the number becomes the port name,
            ' so RemoteCom=3 gives "COM3".
            If Not String.IsNullOrEmpty(remoteCom) AndAlso remoteCom <> "0" Then
                Dim switch As New hardware_switch
                switch.SwitchType = Misc.HardwareSwitchTypes.RS232
                switch.ConnectionParameters.Add("port", "COM" & remoteCom)
                switch.ShadowConsole()

                Dim remoteMode = ini.GetString("config", "RemoteMode", Nothing)
                ' Codes 2, 3 and 4 all select press-and-hold, with Within set to 1, 2 and 3
                ' seconds. Any other value, including a missing key, falls back to a single press.
                Select Case remoteMode
                    Case "0"
                        switch.Trigger = Misc.PressModes.SinglePress
                    Case "1"
                        switch.Trigger = Misc.PressModes.MultiplePress
                    Case "2"
                        switch.Trigger = Misc.PressModes.PressAndHold
                        switch.Within = TimeSpan.FromSeconds(1)
                    Case "3"
                        switch.Trigger = Misc.PressModes.PressAndHold
                        switch.Within = TimeSpan.FromSeconds(2)
                    Case "4"
                        switch.Trigger = Misc.PressModes.PressAndHold
                        switch.Within = TimeSpan.FromSeconds(3)
                    Case Else
                        switch.Trigger = Misc.PressModes.SinglePress
                End Select
                ' The switch is keyed by its own Id, so every run of this method adds one more
                ' switch whenever RemoteCom is set.
                settings.HardwareSwitches.Add(switch.Id, switch)
            End If
        End Sub

        Public Sub MigrateTo(licence As Licence)
            If licence Is Nothing Then
                Throw New ArgumentNullException(NameOf(licence))
            Else
                Dim base As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
                Dim migrateProgram As String = Path.Combine(base, "migrate.exe")
                Dim migrateCache As String = Path.Combine(base, "decode")
                ' The assembly directory is passed as the only argument. If the process is still
                ' running after 30 seconds, an exception is thrown and no licence field is
                ' changed.
                Using migrate As Process = Process.Start(migrateProgram, base)
                    If Not migrate.WaitForExit(30000) Then
                        Throw New Exception(String.Format("Timeout waiting for {0} to finish", Path.GetFileName(migrateProgram)))
                    End If
                End Using

                ' The output must hold at least three "|"-separated fields. For "120|x|ABC",
                ' ExpiryDay becomes 120 and SiteId is built from "ABC", and the middle field is
                ' not used.
                Dim licInfo = File.ReadAllText(migrateCache).Trim().Split("|"c)
                If licInfo.Length < 3 Then Throw New FormatException(String.Format("Unable to parse contents of decode"))

                licence.SiteId = New SiteId(licInfo(2))

                licence.ExpiryDay = Integer.Parse(licInfo(0))
                licence.Flags = Licence.InfoFlags.Verified

                ' The decode file is deleted only after every field has been parsed. If a parse
                ' throws, the file stays in place.
                File.Delete(migrateCache)
            End If
        End Sub

        Public Sub MigrateTo(settings As shared_user_settings)
            If settings Is Nothing Then Throw New ArgumentNullException(NameOf(settings))

            Const site_txt = "config"

            Dim ini As New IniFile(FullPath)
            Dim playSounds = ini.GetString(site_txt, "PlaySounds", Nothing)
            ' Only "0" turns the alarm sound off. A missing or unrecognised value turns it on.
            Select Case playSounds
                Case "0"
                    settings.PlayAlarmSound = False
                Case "1"
                    settings.PlayAlarmSound = True
                Case Else
                    settings.PlayAlarmSound = True
            End Select

            Dim hotKey = ini.GetString(site_txt, "HotKey", Nothing)

            ' Values "1" to "11" map to F1 to F11 with no modifiers. Any other value, including a
            ' missing key, leaves the existing hotkey setting unchanged.
            Select Case hotKey
                Case "1"
                    settings.TriggeredByHotkeyAndModifiers = New HotkeyAndModifiers(Keys.F1)

                Case "2"
                    settings.TriggeredByHotkeyAndModifiers = New HotkeyAndModifiers(Keys.F2)

                Case "3"
                    settings.TriggeredByHotkeyAndModifiers = New HotkeyAndModifiers(Keys.F3)

                Case "4"
                    settings.TriggeredByHotkeyAndModifiers = New HotkeyAndModifiers(Keys.F4)

                Case "5"
                    settings.TriggeredByHotkeyAndModifiers = New HotkeyAndModifiers(Keys.F5)

                Case "6"
                    settings.TriggeredByHotkeyAndModifiers = New HotkeyAndModifiers(Keys.F6)

                Case "7"
                    settings.TriggeredByHotkeyAndModifiers = New HotkeyAndModifiers(Keys.F7)

                Case "8"
                    settings.TriggeredByHotkeyAndModifiers = New HotkeyAndModifiers(Keys.F8)

                Case "9"
                    settings.TriggeredByHotkeyAndModifiers = New HotkeyAndModifiers(Keys.F9)

                Case "10"
                    settings.TriggeredByHotkeyAndModifiers = New HotkeyAndModifiers(Keys.F10)

                Case "11"
                    settings.TriggeredByHotkeyAndModifiers = New HotkeyAndModifiers(Keys.F11)
            End Select
        End Sub
    End Class

    ''' <summary>
    ''' The properties and their XML element names come in matching pairs, so Load and Persist read
    ''' and write the same keys and a persisted category loads back with the same values.
    ''' </summary>
    Public Class emergency_category
        Inherits abstract_settings
        Implements IPersistableSettings

        'Sequence here is the same as order in Config window on Emergency Categories tab.
        '-----------------------------------------------------------------------------------------------------

        Private _Name As String
        Property Name As String
            Get
                Return _Name
            End Get

            Set(value As String)
                _Name = value
            End Set
        End Property


        Private Const DEFAULT_SECS_BEFORE_REPEATING = 5
        Private Const MIN_SECS_BEFORE_REPEATING = 0
        Private Const MAX_SECS_BEFORE_REPEATING = 86400 '24 hours
        Private _secsBeforeRepeating As Integer = DEFAULT_SECS_BEFORE_REPEATING

        Property SecsBeforeRepeating As Integer
            Get
                Return _secsBeforeRepeating
            End Get

            Set(value As Integer)
                ' The value is passed to ValidateBetween with the range 0 to 86400 before it is
                ' stored, so the field is assigned only after that call returns. The same setter
                ' runs during Load.
                ValidateBetween("secs_before_repeating", value, MIN_SECS_BEFORE_REPEATING, MAX_SECS_BEFORE_REPEATING)
                _secsBeforeRepeating = value
            End Set
        End Property

        Const DEFAULT_TIP_WHEN_TRIGGERED As String = Nothing
        Private _tipWhenTriggered As String
        Property TipWhenTriggered As String
            Get
                Return _tipWhenTriggered
            End Get

            Set(value As String)
                _tipWhenTriggered = value
            End Set
        End Property

        Const DEFAULT_TIP_WHEN_TRIGGERED_IF_COLLEAGUES_UNAVAILABLE = "*"
        Private _tipWhenTriggeredIfColleaguesUnavailable As String
        Property TipWhenTriggeredIfColleaguesUnavailable As String
            Get
                Return _tipWhenTriggeredIfColleaguesUnavailable
            End Get

            Set(value As String)
                _tipWhenTriggeredIfColleaguesUnavailable = value
            End Set
        End Property


        Public Sub Load(nav As Xml.XPath.XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
            ' The navigator must sit on an element whose name is the class name,
            ' emergency_category, or loading fails before any property is touched.
            If nav.Name <> Me.GetType.Name Then Throw New Exception(String.Format("{0} element expected", Me.GetType.Name))

            Name = FetchString(nav, "name")
            '--------------------------------------------------------------------------
            'New for 4.5.0.267
            SecsBeforeRepeating = FetchInt(nav, "secs_before_repeating", DEFAULT_SECS_BEFORE_REPEATING)
            ' Missing elements take the DEFAULT_ constants, so an older document without these
            ' keys loads as a 5-second repeat, a Nothing tip and "*" for the
            ' colleagues-unavailable tip.
            TipWhenTriggered = FetchString(nav, "tip_when_triggered", DEFAULT_TIP_WHEN_TRIGGERED)
            TipWhenTriggeredIfColleaguesUnavailable = FetchString(nav, "tip_when_triggered_if_colleagues_unavailable", DEFAULT_TIP_WHEN_TRIGGERED_IF_COLLEAGUES_UNAVAILABLE)
            '--------------------------------------------------------------------------

        End Sub

        Public Sub Persist(nav As Xml.XPath.XPathNavigator) Implements IPersistableSettings.Persist

            ' Unlike Load, Persist does not check the element name, so it writes under whatever
            ' node it is given.
            If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

            Put(nav, "name", Name)
            '--------------------------------------------------------------------------
            'New for 4.5.0.267
            Put(nav, "secs_before_repeating", SecsBeforeRepeating)
            Put(nav, "tip_when_triggered", TipWhenTriggered)
            Put(nav, "tip_when_triggered_if_colleagues_unavailable", TipWhenTriggeredIfColleaguesUnavailable)
            '--------------------------------------------------------------------------
        End Sub


        ''' <summary>
        ''' SecsBeforeRepeating is not set here, so it keeps the field initializer's value of 5,
        ''' which matches what Load uses when the element is missing.
        ''' </summary>
        Public Shared Function SystemDefined() As emergency_category

            Dim cat As New emergency_category
            With cat
                .Name = "System-Defined"
                .TipWhenTriggered = DEFAULT_TIP_WHEN_TRIGGERED
                .TipWhenTriggeredIfColleaguesUnavailable = DEFAULT_TIP_WHEN_TRIGGERED_IF_COLLEAGUES_UNAVAILABLE
            End With

            Return cat

        End Function

    End Class

End Namespace
