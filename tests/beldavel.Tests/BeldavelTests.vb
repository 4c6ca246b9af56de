Imports System.IO
Imports Xunit

''' <summary>
''' beldavel run as its users run it (at its prompt, or one command on its command line) against a
''' Hub that the test starts in talnelix, each test in a station of its own.
''' </summary>
Public Class BeldavelTests
    ''' <summary>
    ''' This is the console's prompt. Command waits for it, so each reply is the text written since
    ''' the previous prompt.
    ''' </summary>
    Private Const Prompt As String = "beldavel> "

    ''' <summary>
    ''' The Hub prints its own prompt before it accepts START. Waiting for that prompt first keeps
    ''' START from being typed too early.
    ''' </summary>
    Private Shared Function StartHub(station As Station) As Running
        Dim hub = station.Start("talnelix.exe")
        hub.WaitFor("belvotia> ")
        Assert.Contains("Hub started", hub.Command("START"))
        Return hub
    End Function

    ''' <summary>
    ''' The console registers as it starts up. Setting a location that no group owns gives each
    ''' console a distinct location, which the alert test relies on.
    ''' </summary>
    Private Shared Function StartConsole(station As Station, location As String) As Running
        Dim console = station.Start("beldavel.exe")
        Assert.Contains("Registered with service", console.WaitFor(Prompt))
        Assert.Contains($"Location {location} does not belong to a specific group", console.Command("setlocationname " & location, Prompt))
        Return console
    End Function

    <Fact>
    Public Sub StartAndEndRegisterWithTheHubAndCommandsNeedIt()
        ' Using disposes in reverse order, so the console and then the Hub are killed before
        ' Station deletes their folders.
        Using station As New Station, hub = StartHub(station), console = station.Start("beldavel.exe")
            Dim started = console.WaitFor(Prompt)
            ' The start-up reply carries twelve hex digits between the ¬ separators.
            Assert.Matches("AckInstanceStart: OK¬¬[0-9A-F]{12}¬", started)
            Assert.Contains("Already registered with service", console.Command("start", Prompt))
            Assert.Contains("Deregistered from service", console.Command("end", Prompt))
            ' Once deregistered, every one of these commands is refused, including a second end.
            For Each line In {"list", "emergency", "attend 1", "over 1", "lua", "mode JT", "pinmaster 1", "refresh", "setlocationname Hall", "setusername Bob", "end"}
                Assert.Contains("Not registered with service", console.Command(line, Prompt))
            Next
            Assert.Contains("Registered with service", console.Command("start", Prompt))
            console.Type("QUIT")
            ' Finish closes the input and returns everything written since the start, not just the
            ' text after the last wait.
            Assert.Contains("Deregistered from service", console.Finish())
        End Using
    End Sub

    <Fact>
    Public Sub AnAlertIsSeenAttendedAndEndedOnTwoConsolesAtDifferentLocations()
        Using station As New Station, hub = StartHub(station), raiser = StartConsole(station, "Reception"), colleague = StartConsole(station, "Office")
            raiser.Type("emergency")
            Assert.Contains("customalert.default emergency.  Escalated to level 1, group(s) 0", raiser.WaitFor("group(s) 0"))
            ' The expected text is user@location, with the current user name in place of root.
            colleague.WaitFor("ASSISTANCE REQUIRED: root@Reception.".Replace("root", Environment.UserName))
            ' the escalator sends it again until someone attends
            colleague.WaitFor("ASSISTANCE REQUIRED")
            Assert.Matches("1 +\S+ +-- +\[LOCAL\] +\[LOCAL\] .*customalert.default +!", raiser.Command("list emergencies", Prompt))
            Assert.Contains("Ack: OK", colleague.Command("attend 1", Prompt))
            raiser.WaitFor($"{Environment.UserName}@Office is attending customalert.default raised by {Environment.UserName}@Reception")
            Assert.Contains("A1", colleague.Command("list emergencies", Prompt))
            ' attended: the escalator stops sending it
            Threading.Thread.Sleep(6000)
            ' This reply holds everything the colleague wrote during the six-second sleep, so any
            ' resend during that time would show here.
            Assert.DoesNotContain("ASSISTANCE REQUIRED", colleague.Command("list emergencies", Prompt))

            Assert.Contains("Ack: OK", raiser.Command("over 1", Prompt))
            colleague.WaitFor("ASSISTANCE NO LONGER REQUIRED")
            Assert.Matches("customalert.default +Over", raiser.Command("list emergencies", Prompt))
            Assert.Matches("customalert.default +Over", colleague.Command("list emergencies", Prompt))
        End Using
    End Sub

    <Fact>
    Public Sub ListsShowAlertTypesEmergenciesAndColleagues()
        Using station As New Station, hub = StartHub(station), console = StartConsole(station, "Reception")
            Dim types = console.Command("list types", Prompt)
            Assert.Contains("You are", types)
            Assert.Matches("customalert.default +Assistance Required +Yes +tell \[0\]", types)
            Assert.DoesNotContain("RECENT EMERGENCIES", types)
            Assert.Contains("No emergencies :-)", console.Command("list emergencies", Prompt))
            ' The only colleague is the console itself: row 1 at Reception, group -1, seen under
            ' ten seconds ago.
            Assert.Matches("1 +Reception +-1 +Ungrouped Locations +00:00:0", console.Command("list colleagues", Prompt))
            Dim all = console.Command("list", Prompt)
            For Each heading In {"RAISABLE ALERT TYPES", "RECENT EMERGENCIES", "COLLEAGUES"}
                Assert.Contains(heading, all)
            Next
            ' An unknown list argument gives the usage line, not an empty list.
            Assert.Contains("Syntax error.  Use list types|emergencies|colleagues|*", console.Command("list everything", Prompt))
        End Using
    End Sub

    <Fact>
    Public Sub SettingsModesAndTheOtherCommandsDoWhatTheySay()
        Using station As New Station, hub = StartHub(station), console = StartConsole(station, "Reception")
            ' setlocationname, called in StartConsole, is persisted in station.xml under the
            ' station's Data folder.
            Assert.Contains("Reception", File.ReadAllText(Path.Combine(station.Data, "station.xml")))
            Assert.Contains("OK", console.Command("setusername Bob  Smith", Prompt))
            ' The two spaces typed between the words come back as one.
            Assert.Contains("You are Bob Smith at Reception", console.Command("list types", Prompt))

            ' Mode letters are matched regardless of case: jt works as well as JT.
            Assert.Contains("Mode: JustTesting until", console.Command("mode jt", Prompt))
            Assert.Contains("Mode: ForReal", console.Command("mode FR", Prompt))
            Assert.Contains("To change mode it's ... mode FR|JT", console.Command("mode", Prompt))
            Assert.Contains("Syntax error.  Use mode FR|JT", console.Command("mode XX", Prompt))

            Assert.Contains("Ack: OK", console.Command("pinmaster 5", Prompt))
            Assert.True(File.Exists(Path.Combine(station.Data, "joker.dat")))
            Assert.Contains("Syntax error.  Use DoPinMaster nnn", console.Command("pinmaster -1", Prompt))
            Assert.Contains("Ack: OK", console.Command("refresh site", Prompt))
            Assert.Contains("Syntax error.  Use DoRefresh site|licence|*", console.Command("refresh all", Prompt))
            Assert.Contains("Ack: OK", console.Command("lua", Prompt))
            ' The dump is written into the Dumps folder that Station created.
            Assert.Contains("Written to " & Path.Combine(station.Data, "Dumps"), console.Command("makedumpfile", Prompt))
            Assert.Contains("setlocationname xxx", console.Command("help", Prompt))
            Assert.Contains("Unrecognised command", console.Command("frobnicate", Prompt))
            console.Type("exit")
            Assert.DoesNotContain("Exception", console.Finish())

            ' one command on the command line: registered, run, deregistered
            Dim output = station.Run("beldavel.exe", "list", "colleagues")
            Assert.Contains("Registered with service", output)
            Assert.Contains("COLLEAGUES", output)
            Assert.Contains("Deregistered from service", output)
            Assert.DoesNotContain("Exception", output)
        End Using
    End Sub

    <Fact>
    Public Sub ErrorPathsBadRowsARefusedSenderAndNoService()
        Using station As New Station
            Using hub = StartHub(station), console = StartConsole(station, "Reception")
                ' A missing row, a row that does not exist, a non-number and row 0 all give the
                ' same syntax error.
                For Each line In {"attend", "attend 1", "attend x", "over 0", "over 1"}
                    Assert.Contains("Syntax error.  Use Do", console.Command(line, Prompt))
                Next
                ' a Hub started again has forgotten the console: its replies are a plain refusal
                hub.Command("STOP")
                hub.Command("START")
                ' The restarted Hub no longer knows the console, so any command that needs
                ' registration gets this refusal.
                Assert.Contains("Ack: INSTANCE_NOT_REGISTERED", console.Command("setlocationname Hall", Prompt))
                Assert.Contains("Ack: INSTANCE_NOT_REGISTERED", console.Command("mode JT", Prompt))
                ' mode JT was refused, so the console still reports ForReal.
                Assert.Contains("Mode: ForReal", console.Command("list types", Prompt))
                ' The Hub is killed rather than stopped, so its pipe file stays behind.
                hub.Process.Kill()
                hub.Process.WaitForExit()
            End Using
            ' the dead Hub left its pipe behind: the service is seen not running at once
            Assert.True(File.Exists(Path.Combine(station.Pipes, "CoreFxPipe_Obrenix.EVTERA.IPM.0")))
            Dim watch = Stopwatch.StartNew()
            Dim output = station.Run("beldavel.exe", "list")
            ' Seeing the stale pipe, the console must give up within four seconds instead of
            ' waiting out a long timeout.
            Assert.InRange(watch.ElapsedMilliseconds, 0, 4000)
            Assert.Contains("Failed to contact service", output)
            Assert.Contains("Not registered with service", output)
        End Using
    End Sub
End Class
