Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>talnelix run as its users run it: commands typed at its prompt, or one on its command line.</summary>
Public Class TalnelixTests

    ''' <summary>
    ''' Returns the first token after My Device Id:, or an empty string when the listing has none,
    ''' which then fails the format check.
    ''' </summary>
    Private Shared Function DeviceId(listing As String) As String
        Return Regex.Match(listing, "My Device Id: (\S+)").Groups(1).Value
    End Function

    <Fact>
    Public Sub CommandsAtThePromptStartListRefreshRegenTraceAndStopTheHub()
        ' Both resources are disposed on leaving, talnelix before the station, in reverse order of
        ' declaration.
        Using station As New Station, talnelix = station.Start("talnelix.exe")
            Dim pipe = Path.Combine(station.Pipes, "CoreFxPipe_Obrenix.EVTERA.IPM.0")
            talnelix.WaitFor("belvotia> ")
            Assert.Contains("Not started yet", talnelix.Command("LIST"))
            Assert.Contains("Cannot view/modify TRACE settings until started", talnelix.Command("TRACE"))

            Assert.Contains("Hub started", talnelix.Command("START"))
            Assert.Contains("Already started", talnelix.Command("START"))
            ' The pipe file exists only while the Hub runs: it appears on START and is gone again
            ' after STOP.
            Assert.True(File.Exists(pipe))
            Dim list = talnelix.Command("LIST")
            For Each heading In {"My Site:", "Master:", "Bridge:", "# Subnet", "Host Name", "Alert Type"}
                Assert.Contains(heading, list)
            Next
            Dim before = DeviceId(list)
            ' Six pairs of upper-case hex digits, each optionally followed by a hyphen, such as
            ' 0A-1B-2C-3D-4E-5F.
            Assert.Matches("^([0-9A-F]{2}-?){6}$", before)
            Assert.DoesNotContain("Host Name", talnelix.Command("list switches"))

            Assert.DoesNotContain("Exception", talnelix.Command("REGEN DEVICEID"))
            ' REGEN DEVICEID gives a new id, so the one listed afterwards differs from the earlier
            ' one; REGEN alone has no option and is refused.
            Assert.NotEqual(before, DeviceId(talnelix.Command("LIST STATUS")))
            Assert.Contains("Unrecognised option!", talnelix.Command("REGEN"))

            ' no site file at the site server's address yet; the licence server's stand-in refuses
            Dim missingSite = "No site configuration file at " & New Uri(Path.Combine(station.Root, "sites")).AbsoluteUri
            Dim refreshed = talnelix.Command("REFRESH")
            ' The full output is passed as the failure message, so a missing part shows what was
            ' actually printed.
            Assert.True(refreshed.Contains(missingSite) AndAlso refreshed.Contains("The licence server refused"), refreshed)
            Assert.Contains(missingSite, talnelix.Command("REFRESH SITE"))
            Assert.Contains("The licence server refused", talnelix.Command("REFRESH LICENCE"))

            Assert.Contains("Current trace level: Information", talnelix.Command("TRACE"))
            Assert.Contains("Current trace level: Verbose", talnelix.Command("trace verbose"))
            ' the Hub's pulse (every 10 s) is traced at Verbose
            talnelix.WaitFor("Hub.Pulse: Healthy=")
            Assert.Contains("ERROR: Use syntax TRACE", talnelix.Command("TRACE LOUD"))
            Assert.Contains("REGEN DEVICEID", talnelix.Command("?"))
            Assert.Contains("Unrecognised command", talnelix.Command("QUIT NOW"))

            talnelix.Command("STOP")
            Assert.False(File.Exists(pipe))
            Assert.Contains("Not started yet", talnelix.Command("LIST"))
            talnelix.Type("exit")
            ' After exit the process must end within 20 seconds.
            Assert.True(talnelix.Process.WaitForExit(20000))
        End Using
    End Sub

    <Fact>
    Public Sub OneCommandOnTheCommandLineRunsAndEndsAsTheEndOfInputDoes()
        Using station As New Station
            ' With a command given on the command line, talnelix runs it and returns without ever
            ' showing its prompt.
            Dim output = station.Run("talnelix.exe", "HELP")
            Assert.Contains("REFRESH SITE|LICENCE|*", output)
            Assert.DoesNotContain("belvotia> ", output)
            output = station.Run("talnelix.exe", "LIST", "STATUS")
            Assert.Contains("Not started yet", output)
            Assert.DoesNotContain("Exception", output)
            ' the end of its input (Ctrl-D) ends the prompt as QUIT does
            Assert.DoesNotContain("Exception", station.Run("talnelix.exe"))
        End Using
    End Sub
End Class
