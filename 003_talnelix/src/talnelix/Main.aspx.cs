/*
 * Console front end for the hub service, which runs one command from the program arguments or
 * reads commands at a prompt until QUIT or EXIT. Commands are dispatched to handlers that share
 * three static fields: the hub, the hardware switch controller and the console trace listener.
 * START creates and starts the hub, then the switch controller, and wires hub events to the
 * controller. STOP tears them down in reverse order. LIST, REFRESH and REGEN need START first, and
 * TRACE needs a listener, which only START creates.
 */
namespace talneLix;

using System;
using evtera.lib;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Configuration.Install;
using System.Diagnostics;
using belvotia.lib;
using belvotia.lib.Hardware;
using My;
using LukeSkywalker.IPNetwork;

internal static class Main
{
    #region Singletons
    /// <summary>
    /// Null means not started; LIST, REFRESH and REGEN print "Not started yet" while it is null.
    /// </summary>
    static Hub _hub;
    /// <summary>
    /// Created right after the hub in OnStart and cleared in OnStop before the hub is disposed.
    /// </summary>
    static HardwareSwitchController _switchController;
    #endregion

    #region Output
    /// <summary>
    /// Prints "TypeName: message" followed by the stack trace on the same output line; prints
    /// nothing for null.
    /// </summary>
    static void ShowLine(Exception ex)
    {
        if (ex != null)
        {
            Show(ex.GetType().Name);
            Show(": ");
            Show(ex.Message);
            ShowLine(ex.StackTrace);
        }
    }

    static void ShowLine(string s)
    {
        Show(s);
        Console.WriteLine();
    }

    static void ShowLine(string s, object[] @params)
    {
        Show(s, @params);
        Console.WriteLine();
    }

    static void ShowLine(string s, object param0)
    {
        Show(s, param0);
        Console.WriteLine();
    }

    static void Show(string s)
    {
        Console.Write(s);
    }

    static void Show(string s, object[] @params)
    {
        Console.Write(s, @params);
    }

    static void Show(string s, object param0)
    {
        Console.Write(s, param0);
    }
    #endregion

    #region Delegates
    /// <summary>
    /// Logged at Verbose, so the console shows it only after TRACE VERBOSE or ALL when OnStart
    /// installed its Information filter.
    /// </summary>
    static void OnPulse(object sender, PulseEventArgs e)
    {
        _hub.traceSource.TraceEvent(TraceEventType.Verbose, 0, "Hub.Pulse: Healthy={0}", e.Healthy);
    }
    #endregion

    #region Service Control
    static void OnStart()
    {
        try
        {
            // A second START only prints a notice, so the hub and controller are never created
            // twice.
            if (_hub != null)
            {
                ShowLine("Already started");
                return;
            }

            // Create console logging
            var hub = new Hub();
            // Reuses a listener named "Console" if the trace source already has one, and adds its
            // own only when none is found.
            _console = (ConsoleTraceListener)hub.traceSource.Listeners["Console"];
            if (_console == null)
            {
                _console = new ConsoleTraceListener();
                _console.Name = "Console";
                hub.traceSource.Listeners.Add(_console);
            }
            // A filter already set on the listener is kept; the Information default applies only
            // when none exists.
            if (_console.Filter == null)
            {
                _console.Filter = new EventTypeFilter(SourceLevels.Information);
            }
            hub.Start();
            // _hub is assigned only after Start returns, so an exception in Start leaves it null
            // and START can be tried again.
            _hub = hub;
            _hub.Pulse += OnPulse;

            // Start associated services
            _switchController = new();
            _switchController.Start();
            // The controller is started and bound to devices only after the hub is running.
            _switchController.BindToDevices();

            // Event bindings
            _hub.LocationNameChanged += _switchController.OnLocationNameChanged;
            // Together with the line above, this forwards the hub's location-name and settings
            // changes to the controller.
            _hub.SettingsChanged += _switchController.OnSettingsChanged;
        }
        catch (Exception ex)
        {
            ShowLine(ex);
        }
    }
    /// <summary>
    /// Unbinds and stops the controller before disposing the hub, the reverse of OnStart. Both
    /// fields are nulled, so a second STOP does nothing. _console is kept, so TRACE still works
    /// after STOP.
    /// </summary>
    static void OnStop()
    {
        try
        {
            if (_switchController != null)
            {
                _switchController.UnbindDevices();
                _switchController.Stop();
                _switchController = null;
            }

            if (_hub != null)
            {
                _hub.Dispose();
                _hub = null;
            }
        }
        catch (Exception ex)
        {
            ShowLine(ex);
        }
    }
    #endregion

    #region Command Line
    static string AboutMsg()
    {
        // {1:yyyy} prints the current year and {3} the assembly's file version.
        return string.Format("Sample Vendor Service{0}Copyright Sample Vendor {1:yyyy} (http://www.vendor.example){0}CLR {2}{0}Version {3}", Environment.NewLine, DateTime.Now, Environment.Version, VersionInfo.MyFileVersion());
    }

    static string HelpMsg()
    {
        return "QUIT (or EXIT): Ends program" + Environment.NewLine + "? (or HELP) displays command line help" + Environment.NewLine + "START" + Environment.NewLine + "STOP" + Environment.NewLine + "LIST STATUS|SUBNETS|STATIONS|SWITCHES|*" + Environment.NewLine + "REFRESH SITE|LICENCE|*" + Environment.NewLine + "REGEN DEVICEID" + Environment.NewLine + "TRACE OFF|ERROR|WARNING|INFO|VERBOSE";
    }

    /// <summary>
    /// Without an option every section is shown. Each section is tested on its own, so "*" matches
    /// all four and an unknown option prints nothing.
    /// </summary>
    static void OnList(string[] arguments)
    {
        string option = "*";

        if (arguments.Length > 1)
        {
            option = arguments[1];
        }

        if (_hub == null)
        {
            ShowLine("Not started yet");
            return;
        }

        // Case-insensitive matches
        option = Strings.LCase(option);

        // The non-short-circuit | gives the same result as || here, since both sides are plain
        // comparisons.
        if (option == "status" | option == "*")
        {
            var LicenceInfo = Licence.Fetch();
            // A missing GraceDays value is shown as 0.
            ShowLine("My Site:      {0} expires {1} +{2}", new[] { LicenceInfo.SiteId.ToString(), Conversions.ToString(LicenceInfo.ExpiryDate), Conversions.ToString(LicenceInfo.GraceDays.GetValueOrDefault()) });
            ShowLine("Licence:      {0}", LicenceInfo.ToString());
            LicenceInfo = null;
            ShowLine("My Device Id: {0}", evtera.lib.Configuration.station_settings.Fetch().DeviceId);
            ShowLine("My SID:       {0}", obrenix.lib.ComputerSID.Fetch());
            ShowLine("My IP:        {0}", MyNetwork.GetInstance().IPAddress);
            ShowLine("My Subnet:    {0}", MyNetwork.GetInstance().Subnet);
            // Show is used without a newline so the joker note can be appended; the empty ShowLine
            // below ends the line.
            if (_hub.Master.IsMe)
            {
                Show("Master:       ME");
            }
            else if (_hub.Master.IsKnown)
            {
                Show("Master:       {0}", _hub.Master.Address);
            }
            else
            {
                Show("Master:       NONE");
            }

            if (_hub.Master.IsKnown)
            {
                if (_hub.Master.Joker != null)
                {
                    if (_hub.Master.Joker.InPlay)
                    {
                        Show(" (played joker: {0})", _hub.Master.Joker);
                    }
                }
            }

            ShowLine("");

            ShowLine("Bridge:       {0}", _hub.BridgeStatus());
            var SiteConfig = evtera.lib.Configuration.site_settings.Fetch();
            ShowLine("site.xml:     {0}", SiteConfig.LastWriteTime);
            SiteConfig = null;
        }

        if (option == "subnets" | option == "*")
        {
            ShowLine("");
            ShowLine("{0,-1} {1,-19} {2,-15} {3,-9} {4,-8}", new object[] { "#", "Subnet", "Master", "Status", "Last" });
            ShowLine("- ------------------- --------------- --------- --------");
            if (_hub.Master.IsMe == false)
            {
                ShowLine("Subnet information available only at master");
            }
            else if (_hub.Subnets.Count == 0)
            {
                ShowLine("No remote subnets");
            }

            int n = 0;
            foreach (var subnet in _hub.Subnets.Values)
            {
                n += 1;
                // The span's ticks are turned into a DateTime so HH:mm:ss can format it. For
                // example, 90 seconds prints 00:01:30; any whole days are dropped.
                ShowLine("{0,-1} {1,-19} {2,-15} {3,-9} {4,-8:HH:mm:ss}", new object[] { n, subnet.Address, subnet.Master, subnet.Status, new System.DateTime(subnet.PeriodSinceLastAttemptToContact.Ticks) });
            }
        }

        if (option == "stations" | option == "*")
        {
            ShowLine("");
            ShowLine("{0,-3} {1,-12} {2,-15} {3,-20} {4,-15} {5,-3} {6,-4}", new object[] { "#", "ID", "IP", "Host Name", "Version", "Ses", "Last" });
            ShowLine("--- ------------ --------------- -------------------- --------------- --- ----", new object[] { "#", "ID", "IP", "Host Name", "Version", "Ses" });
            if (_hub.Stations == null || _hub.Stations.Count == 0)
            {
                ShowLine("No stations");
            }
            else
            {
                int n = 0;
                foreach (var station in _hub.Stations.Values)
                {
                    n += 1;
                    // Seconds since the last heartbeat are rounded and right-aligned in three
                    // places, so 4.6 s prints as "  5s".
                    ShowLine("{0,-3} {1,-12} {2,-15} {3,-20} {4,-15} {5,-3} {6,3:d}s", new object[] { n, station.ID, station.IP, station.HostName, station.Version, station.LogonSessions.Count, (int)System.Math.Round(station.PeriodSinceLastHeartbeat.TotalSeconds) });
                }
            }

        }

        if (option == "switches" | option == "*")
        {
            ShowLine("");
            ShowLine("{0,-20} {1,-30} {2,-3} {3,-3}", new object[] { "Id", "Loc", "SC?", "App" });
            ShowLine("{0,-20} {1,-30} {2,-3} {3,-3}", new object[] { "--------------------", "------------------------------", "---", "---" });
            if (_switchController.Switches.Count == 0)
            {
                ShowLine("No hardware switches");
            }

            foreach (IHardwareSwitch H in _switchController.Switches)
            {
                // Appearance is printed as its numeric value.
                ShowLine("{0,-20} {1,-30} {2,-3} {3,3}", new object[] { H.Id, H.LocationName, H.ShadowsConsole ? "Yes" : "No", (int)H.Appearance });
            }
        }
    }

    /// <summary>
    /// Builds a flag set from the option: "site" adds Config, "licence" adds Licence and "*" (the
    /// default) adds both. An unknown option leaves the set empty, and Refresh is still called with
    /// it.
    /// </summary>
    static void OnRefresh(string[] arguments)
    {
        string option = "*";
        if (arguments.Length > 1)
        {
            option = arguments[1];
        }

        if (_hub == null)
        {
            ShowLine("Not started yet");
            return;
        }

        // Case-insensitive matches
        option = Strings.LCase(option);

        // Zero means no refresh flags set.
        Misc.RefreshOptions RO = 0;
        if (option == "site" | option == "*")
        {
        RO |= Misc.RefreshOptions.Config;
        }

        if (option == "licence" | option == "*")
        {
        RO |= Misc.RefreshOptions.Licence;
        }

        _hub.Refresh(RO);
    }

    /// <summary>
    /// Only the exact option "deviceid" (in any case) regenerates the device id; anything else
    /// prints an error and the help text.
    /// </summary>
    static void OnRegen(string[] arguments)
    {
        string option = null;
        if (arguments.Length > 1)
        {
            option = arguments[1];
        }

        if (_hub == null)
        {
            ShowLine("Not started yet");
            return;
        }

        // Case-insensitive matches
        option = Strings.LCase(option);

        if (option == "deviceid" == true)
        {
            _hub.RegenDeviceId();
            return;
        }

        ShowLine("Unrecognised option!");
        ShowLine(HelpMsg());
    }

    /// <summary>
    /// Set by OnStart and never cleared, so TRACE works from the first START onward.
    /// </summary>
    static ConsoleTraceListener _console;

    /// <summary>
    /// With no level given, shows the current filter level. Otherwise the argument is parsed
    /// case-insensitively as a SourceLevels name, e.g. "verbose" becomes SourceLevels.Verbose.
    /// </summary>
    static void OnTrace(string[] arguments)
    {
        if (_console == null)
        {
            ShowLine("Cannot view/modify TRACE settings until started");
            return;
        }

        if (arguments.Length < 2)
        {
            ShowLine("Current trace level: {0}", ((EventTypeFilter)_console.Filter).EventType);
            ShowLine("To modify: TRACE OFF|CRITICAL|ERROR|WARNING|INFORMATION|VERBOSE|ALL");
            return;
        }

        try
        {
            ((EventTypeFilter)_console.Filter).EventType = (SourceLevels)Enum.Parse(typeof(SourceLevels), arguments[1], true);
        }
        catch (ArgumentException argEx)
        {
            // Enum.Parse throws ArgumentException for a name that is not in SourceLevels; the
            // filter is then left unchanged.
            ShowLine("ERROR: Use syntax TRACE OFF|CRITICAL|ERROR|WARNING|INFORMATION|VERBOSE|ALL");
        }
    }
    #endregion

    #region Command Line Parser
    // Do something with the command
    static char[] CommandLineSepChars = new[] { ' ' };

    /// <summary>
    /// The first token, lowercased, picks the handler, and the whole array is passed on so handlers
    /// read their option from index 1. Callers ensure at least one token: Interactive skips blank
    /// lines, and Run checks that arguments is not empty.
    /// </summary>
    static void HandleCommand(string[] Arguments)
    {
        switch (Arguments[0].ToLower())
        {
            case "start":
                {
                    OnStart();
                    break;
                }

            case "stop":
                {
                    OnStop();
                    break;
                }

            case "list":
                {
                    OnList(Arguments);
                    break;
                }

            case "trace":
                {
                    OnTrace(Arguments);
                    break;
                }

            case "refresh":
                {
                    OnRefresh(Arguments);
                    break;
                }

            case "regen":
                {
                    OnRegen(Arguments);
                    break;
                }

            case "?":
            case "help":
                {
                    ShowLine(HelpMsg());
                    break;
                }

            default:
                {
                    ShowLine("Unrecognised command");
                    break;
                }
        }
    }

    /// <summary>
    /// The whole trimmed line must equal quit or exit, so "quit now" is passed to HandleCommand and
    /// prints "Unrecognised command".
    /// </summary>
    static void Interactive()
    {
        ShowLine("QUIT or EXIT to finish.  HELP or ? for information");

        while (true)
        {
            Show("belvotia> ");

            string cmd = Console.ReadLine().Trim();

            // Check
            if (string.IsNullOrEmpty(cmd) == true)
                continue;
            if (string.Compare(cmd, "quit", ignoreCase: true) == 0 | string.Compare(cmd, "exit", true) == 0)
            {
                break;
            }

            // Splitting on spaces while dropping empty entries turns "list   stations" into
            // ["list", "stations"].
            HandleCommand(cmd.Split(CommandLineSepChars, StringSplitOptions.RemoveEmptyEntries));
        }
    }
    #endregion

    #region Entry Point
    /// <summary>
    /// Loads the SQL Server native assemblies from the application's base directory, then prints
    /// the about text. Given arguments, it runs that single command and returns without prompting.
    /// </summary>
    internal static void Run(string[] arguments)
    {
        try
        {
            SqlServerTypes.Utilities.LoadNativeAssemblies(AppDomain.CurrentDomain.BaseDirectory);
            ShowLine(AboutMsg());

            if (arguments.Length > 0)
            {
                HandleCommand(arguments);
            }
            else
            {
                Interactive();
            }
        }
        catch (Exception ex)
        {
            // Any exception escaping setup or the command loop is printed, and the program then
            // waits for a key before returning.
            ShowLine(ex);
            ShowLine("Press any key to continue");
            Console.Read();
        }
    }
    #endregion
}

internal static class Program
{
    /// <summary>
    /// Runs the entry thread in a multithreaded apartment.
    /// </summary>
    [MTAThread()]
    static void Main(string[] arguments)
    {
        // The class is fully qualified because inside Program the name Main resolves to this
        // method.
        talneLix.Main.Run(arguments);
    }
}
