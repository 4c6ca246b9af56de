' A console front end that starts and stops a Hub and a hardware switch controller, and lets an
' operator inspect or adjust them. Run either executes one command taken from the process
' arguments or enters a prompt loop; both paths reach HandleCommand, which dispatches to the On*
' handlers. The fields _hub, _switchController and _console are shared by all handlers. OnStart
' fills them and OnStop clears the first two. LIST, REFRESH, REGEN and TRACE refuse to act until
' START has run. Output goes through the Show/ShowLine overloads, which wrap Console.Write
' composite formatting.
Imports belvotia.lib
Imports belvotia.lib.Hardware
Imports evtera.lib
Imports evtera.lib.Misc
Imports obrenix.lib

Namespace talnelix
    Module Main

        ''' <summary>
        ''' Assigned only after H.Start() returns, so a start that throws leaves this Nothing and
        ''' the handlers keep answering "Not started yet".
        ''' </summary>
        Private _hub As Hub
        Private _switchController As HardwareSwitchController
        ''' <summary>
        ''' OnStop never clears this, so TRACE keeps working after STOP on the listener from the
        ''' last START.
        ''' </summary>
        Private _console As ConsoleTraceListener

        Private Sub Show(ByVal s As String)
            Console.Write(s)
        End Sub

        ''' <summary>
        ''' Lets callers pass a String() as the whole argument list, as the status section of OnList
        ''' does.
        ''' </summary>
        Private Sub Show(ByVal s As String, ByVal ParamArray params() As Object)
            Console.Write(s, params)
        End Sub

        Private Sub Show(ByVal s As String, ByVal param0 As Object)
            Console.Write(s, param0)
        End Sub

        Private Sub ShowLine(ByVal s As String)
            Show(s)
            Console.WriteLine()
        End Sub

        Private Sub ShowLine(ByVal s As String, ByVal ParamArray params() As Object)
            Show(s, params)
            Console.WriteLine()
        End Sub

        Private Sub ShowLine(ByVal s As String, ByVal param0 As Object)
            Show(s, param0)
            Console.WriteLine()
        End Sub

        ''' <summary>
        ''' Writes type name, message and stack trace, then a newline. Nothing is ignored, so catch
        ''' blocks can call it without checking.
        ''' </summary>
        Private Sub ShowLine(ByVal ex As Exception)
            If ex Is Nothing Then Exit Sub
            Show(ex.GetType.Name)
            Show(": ")
            Show(ex.Message)
            ShowLine(ex.StackTrace)
        End Sub

        Private Function AboutMsg() As String
            ' {0} is the CRLF between lines and {1:yyyy} prints only the current year.
            Return String.Format("Contoso Alert Service{0}Copyright Contoso Alert {1:yyyy} (http://www.contoso-alert.example){0}CLR {2}{0}Version {3}",
                vbCrLf, DateTime.Now, Environment.Version, VersionInfo.MyFileVersion)
        End Function

        ''' <summary>
        ''' Printed for HELP or ?, and after an unrecognised REGEN option.
        ''' </summary>
        Private Function HelpMsg() As String
            Dim sb As String
            sb = "QUIT (or EXIT): Ends program" & vbCrLf
            sb &= "? (or HELP) displays command line help" & vbCrLf
            sb &= "START" & vbCrLf
            sb &= "STOP" & vbCrLf
            sb &= "LIST STATUS|SUBNETS|STATIONS|SWITCHES|*" & vbCrLf
            sb &= "REFRESH SITE|LICENCE|*" & vbCrLf
            sb &= "REGEN DEVICEID" & vbCrLf
            sb &= "TRACE OFF|ERROR|WARNING|INFO|VERBOSE"
            Return sb
        End Function

        ''' <summary>
        ''' Written at Verbose level, so the console listener shows it only once its filter admits
        ''' Verbose, for example after TRACE VERBOSE.
        ''' </summary>
        Private Sub OnPulse(ByVal sender As Object, ByVal e As PulseEventArgs)
            _hub.traceSource.TraceEvent(TraceEventType.Verbose, 0, "Hub.Pulse: Healthy={0}", e.Healthy)
        End Sub

        ''' <summary>
        ''' arguments(0) is the command word and arguments(1) picks a section. A missing section
        ''' means "*", which prints status, subnets, stations and switches in that order. Further
        ''' words are ignored.
        ''' </summary>
        Private Sub OnList(ByVal arguments() As String)
            Dim s As String = "*"
            If arguments.Length > 1 Then s = arguments(1)

            If _hub Is Nothing Then
                ShowLine("Not started yet")
                Exit Sub
            End If

            ' Lowercasing makes the section word case-insensitive, so "Stations" and "STATIONS"
            ' both match.
            s = LCase(s)

            If s = "status" Or s = "*" Then
                With Licence.Fetch()
                    ' GraceDays is nullable; GetValueOrDefault prints 0 when it has no value.
                    ShowLine("My Site:      {0} expires {1} +{2}", New String() {.SiteId.ToString, CStr(.ExpiryDate), CStr(.GraceDays.GetValueOrDefault)})
                    ShowLine("Licence:      {0}", .ToString)
                End With
                ShowLine("My Device Id: {0}", evtera.lib.Configuration.station_settings.Fetch.DeviceId)
                ShowLine("My SID:       {0}", ComputerSID.Fetch)
                ShowLine("My IP:        {0} ({1} following {2})", evtera.lib.MyNetwork.GetInstance.IPAddress, evtera.lib.MyNetwork.GetInstance.SelectionReason, evtera.lib.Configuration.site_settings.Fetch.NetworkSelectionStrategy)
                ShowLine("My Subnet:    {0}", evtera.lib.MyNetwork.GetInstance.Subnet)
                ' The Master line is written without a newline so the joker suffix can join it.
                ' The ShowLine("") below ends the line in every case.
                If _hub.Master.IsMe Then
                    Show("Master:       ME")
                ElseIf _hub.Master.IsKnown Then
                    Show("Master:       {0}", _hub.Master.Address)
                Else
                    Show("Master:       NONE")
                End If
                If _hub.Master.IsKnown Then
                    If _hub.Master.Joker IsNot Nothing AndAlso _hub.Master.Joker.InPlay Then
                        Show(" (played joker: {0})", _hub.Master.Joker)
                    End If
                End If
                ShowLine("")
                ShowLine("Bridge:       {0}", _hub.BridgeStatus)
                With evtera.lib.Configuration.site_settings.Fetch()
                    ShowLine("site.xml:     {0}", .LastWriteTime)
                End With
            End If

            If s = "subnets" Or s = "*" Then
                ShowLine("")
                ShowLine("{0,-1} {1,-19} {2,-15} {3,-9} {4,-8}", "#", "Subnet", "Master", "Status", "Last")
                ShowLine("- ------------------- --------------- --------- --------")
                If Not _hub.Master.IsMe Then
                    ShowLine("Subnet information available only at master")
                Else
                    If _hub.Subnets.Count = 0 Then
                        ShowLine("No remote subnets")
                    End If
                End If
                Dim i As Integer = 0
                For Each subnet In _hub.Subnets.Values
                    i += 1
                    ' The elapsed span is turned into a DateTime from its ticks so HH:mm:ss can
                    ' print it. For example, 90 seconds shows 00:01:30; only the time-of-day part
                    ' appears, so whole days are dropped.
                    ShowLine("{0,-1} {1,-19} {2,-15} {3,-9} {4,-8:HH:mm:ss}", i, subnet.Address, subnet.Master, subnet.Status,
                        New DateTime(subnet.PeriodSinceLastAttemptToContact.Ticks))
                Next
            End If

            If s = "stations" Or s = "*" Then
                ShowLine("")
                ShowLine("{0,-3} {1,-12} {2,-15} {3,-20} {4,-15} {5,-3} {6,-4}", "#", "ID", "IP", "Host Name", "Version", "Ses", "Last")
                ShowLine("--- ------------ --------------- -------------------- --------------- --- ----", "#", "ID", "IP", "Host Name", "Version", "Ses")
                If _hub.Stations Is Nothing OrElse _hub.Stations.Count = 0 Then
                    ShowLine("No stations")
                Else
                    Dim i As Integer = 0
                    For Each station In _hub.Stations.Values
                        i += 1
                        ' CInt rounds the seconds since the last heartbeat to the nearest whole
                        ' number, so 12.6 prints as " 13s".
                        ShowLine("{0,-3} {1,-12} {2,-15} {3,-20} {4,-15} {5,-3} {6,3:d}s", i, station.ID, station.IP, station.HostName, station.Version, station.LogonSessions().Count,
                                 CInt(station.PeriodSinceLastHeartbeat.TotalSeconds))
                    Next
                End If
            End If

            If s = "switches" Or s = "*" Then
                ShowLine("")
                ShowLine("{0,-20} {1,-30} {2,-3} {3,-3} {4,-20}", "Id", "Loc", "SC?", "App", "Alert Type")
                ShowLine("-------------------- ------------------------------ --- --- --------------------")
                If _switchController.Switches.Count = 0 Then
                    ShowLine("No hardware switches")
                End If
                For Each hs As IHardwareSwitch In _switchController.Switches
                    ' Appearance is printed as its integer value, right-aligned in three columns.
                    ShowLine("{0,-20} {1,-30} {2,-3} {3,3} {4,-20}", hs.Id, hs.LocationName, If(hs.ShadowsConsole, ("Yes"), ("No")), CInt(hs.Appearance), hs.CustomAlertKey)
                Next
            End If
        End Sub

        Private Sub OnRefresh(ByVal arguments() As String)
            Dim s As String = "*"
            If arguments.Length > 1 Then s = arguments(1)

            If _hub Is Nothing Then
                ShowLine("Not started yet")
                Exit Sub
            End If

            s = LCase(s)

            ' The flags start at zero and "*" ORs in both options. An unknown word leaves zero,
            ' and Refresh is still called with no flags set.
            Dim refresh As RefreshOptions
            If s = "site" OrElse s = "*" Then refresh = refresh Or RefreshOptions.SiteSettings
            If s = "licence" OrElse s = "*" Then refresh = refresh Or RefreshOptions.Licence
            _hub.Refresh(refresh)

        End Sub

        Private Sub OnRegen(ByVal arguments() As String)
            ' Unlike LIST and REFRESH there is no default, so a bare REGEN falls to Case Else and
            ' prints the help.
            Dim s As String = Nothing
            If arguments.Length > 1 Then s = arguments(1)

            If _hub Is Nothing Then
                ShowLine("Not started yet")
                Exit Sub
            End If

            s = LCase(s)

            Select Case s
                Case "deviceid"
                    _hub.RegenDeviceId()
                Case Else
                    ShowLine("Unrecognised option!")
                    ShowLine(HelpMsg)
            End Select
        End Sub


        ''' <summary>
        ''' The steps run in a set order. The console listener is prepared before H.Start so
        ''' start-up traces can reach the console. The hub is published to _hub only after Start
        ''' succeeds. The switch controller is bound to devices before it is wired to the hub's
        ''' change events.
        ''' </summary>
        Private Sub OnStart()
            Try
                If _hub IsNot Nothing Then
                    ShowLine("Already started")
                    Return
                End If
                Dim H As New Hub
                ' A listener named "Console" from configuration is reused when present; otherwise
                ' one is created and added under that name.
                _console = CType(H.traceSource.Listeners("Console"), ConsoleTraceListener)
                If _console Is Nothing Then
                    _console = New ConsoleTraceListener
                    _console.Name = "Console"
                    H.traceSource.Listeners.Add(_console)
                End If
                ' A filter supplied by configuration is kept; otherwise the console shows
                ' Information and more severe events.
                If _console.Filter Is Nothing Then _console.Filter = New EventTypeFilter(SourceLevels.Information)
                H.Start()
                _hub = H
                AddHandler _hub.Pulse, AddressOf OnPulse
                _switchController = New HardwareSwitchController()
                _switchController.Start()
                _switchController.BindToDevices()
                AddHandler _hub.LocationNameChanged, AddressOf _switchController.OnLocationNameChanged
                AddHandler _hub.SettingsChanged, AddressOf _switchController.OnSettingsChanged
            Catch ex As Exception
                ShowLine(ex)
            End Try
        End Sub

        ''' <summary>
        ''' The switch controller is unbound and stopped before the hub is disposed. Each field is
        ''' reset to Nothing so a later START builds fresh instances.
        ''' </summary>
        Private Sub OnStop()
            Try
                If _switchController IsNot Nothing Then
                    _switchController.UnbindDevices()
                    _switchController.Stop()
                    _switchController = Nothing
                End If
                If _hub IsNot Nothing Then
                    _hub.Dispose()
                    _hub = Nothing
                End If
            Catch ex As Exception
                ShowLine(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Changes only the console listener's filter; other listeners on the hub's trace source
        ''' keep their own settings.
        ''' </summary>
        Private Sub OnTrace(ByVal arguments() As String)
            If _console Is Nothing Then
                ShowLine("Cannot view/modify TRACE settings until started")
                Exit Sub
            End If

            If arguments.Length < 2 Then
                ShowLine("Current trace level: {0}", CType(_console.Filter, EventTypeFilter).EventType)
                ShowLine("To modify: TRACE OFF|CRITICAL|ERROR|WARNING|INFORMATION|VERBOSE|ALL")
                Exit Sub
            End If

            Try
                ' Enum.Parse ignores case, so "warning" gives SourceLevels.Warning. A name that is
                ' not a SourceLevels member throws ArgumentException, which the catch below
                ' reports.
                CType(_console.Filter, EventTypeFilter).EventType = CType([Enum].Parse(GetType(SourceLevels), arguments(1), True), SourceLevels)
                ShowLine("Current trace level: {0}", CType(_console.Filter, EventTypeFilter).EventType)
            Catch ex As ArgumentException
                ShowLine("ERROR: Use syntax TRACE OFF|CRITICAL|ERROR|WARNING|INFORMATION|VERBOSE|ALL")
            End Try

        End Sub

        ''' <summary>
        ''' Needs at least one element. Interactive never passes an empty line, and Run calls this
        ''' only when a word follows the program path.
        ''' </summary>
        Private Sub HandleCommand(ByVal Arguments() As String)
            Select Case Arguments(0).ToLower
                Case "start" : OnStart()
                Case "stop" : OnStop()
                Case "list" : OnList(Arguments)
                Case "trace" : OnTrace(Arguments)
                Case "refresh" : OnRefresh(Arguments)
                Case "regen" : OnRegen(Arguments)
                Case "?", "help"
                    ShowLine(HelpMsg)
                Case Else
                    ShowLine("Unrecognised command")
            End Select
        End Sub

        Private Sub Interactive()
            ShowLine("QUIT or EXIT to finish.  HELP or ? for information")
            Do
                Show("belvotia> ")
                ' The end of input (Ctrl-D, or commands piped in) ends the loop like QUIT.
                Dim s As String = Console.ReadLine()?.Trim
                If s Is Nothing Then Exit Do

                If String.IsNullOrEmpty(s) Then
                    Continue Do
                End If

                If String.Compare(s, "quit", True) = 0 OrElse String.Compare(s, "exit", True) = 0 Then
                    Exit Do
                End If

                ' RemoveEmptyEntries collapses repeated spaces, so "list   stations" becomes
                ' {"list", "stations"}.
                HandleCommand(s.Split(CommandLineSepChars, StringSplitOptions.RemoveEmptyEntries))

            Loop
        End Sub

        ''' <summary>
        ''' Only the space character separates words; a tab stays inside a word.
        ''' </summary>
        Private CommandLineSepChars() As Char = {" "c}

        ''' <summary>
        ''' The first item of the command line is the program, so words after it are one command.
        ''' </summary>
        Public Sub Main()
            ' GetCommandLineArgs includes the program path as element zero, and Run strips it.
            Run(Environment.GetCommandLineArgs())
        End Sub

        <MTAThread>
        Public Sub Run(ByVal arguments() As String)
            Try
                ' The shared listeners of the "belvotia.lib" source are set up before any output
                ' or command runs.
                Traces.finishSetupOfSharedListeners(New Diagnostics.TraceSource("belvotia.lib").Listeners)
                ShowLine(AboutMsg)
                If arguments.Length > 1 Then
                    ' Skipping the program path leaves the command word first; "prog list
                    ' stations" becomes {"list", "stations"}. Only that one command runs, so LIST
                    ' alone prints "Not started yet" because no START preceded it.
                    arguments = arguments.Skip(1).ToArray()
                    HandleCommand(arguments)
                Else
                    Interactive()
                End If
            Catch ex As Exception
                ' An exception escaping any command or the prompt loop ends up here. Console.Read
                ' then blocks until input before Run returns.
                ShowLine(ex)
                ShowLine("Press any key to continue")
                Console.Read()
            End Try
        End Sub

    End Module

End Namespace
