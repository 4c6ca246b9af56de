Imports System.IO
Imports Xunit

''' <summary>The service as mono-service runs it: started, serving its clients, and ended through its lock file.</summary>
Public Class BelvotiaTests

    <Fact>
    Public Sub TheServiceRunsTheHubUntilItIsEnded()
        ' The station gives the test its own root, pipe and data folders, and it is disposed only
        ' after the service's process has exited.
        Using station As New Station
            Dim lockFile = Path.Combine(station.Root, "belvotia.lock")
            ' The Hub's pipe shows up as a file in the station's pipe folder, so the test checks
            ' the file: it must exist while the Hub serves and be gone after the Hub stops.
            Dim pipe = Path.Combine(station.Pipes, "CoreFxPipe_Obrenix.EVTERA.IPM.0")
            ' --no-daemon keeps mono-service in the foreground, so the test holds the process and
            ' its output; -l names the lock file that receives the service's process id.
            Using service = station.Launch("mono-service", {"--no-daemon", "-l:" & lockFile, Path.Combine(AppContext.BaseDirectory, "belvotia.exe")})
                ' what it traces goes to its log file
                Assert.True(Threading.SpinWait.SpinUntil(Function() Directory.GetFiles(Path.Combine(station.Data, "Logs")).Any(
                    Function(log) File.ReadAllText(log).Contains("Hub started")), 30000), service.Output)
                Assert.True(File.Exists(pipe))
                Dim output = station.Run("beldavel.exe", "list", "colleagues")
                Assert.Contains("Registered with service", output)
                Assert.Contains("COLLEAGUES", output)

                ' The service is ended by signalling the pid written in the lock file, so its own
                ' stop path runs rather than the test killing the process object.
                Process.Start("sh", $"-c ""kill $(cat {lockFile})""").WaitForExit()
                Assert.True(service.Process.WaitForExit(30000), service.Output)
                Assert.False(File.Exists(pipe))
                ' Any exception traced during start or stop fails the test, even when the exit
                ' itself was clean.
                Assert.DoesNotContain("Exception", service.Output)
            End Using
            ' Once the service has ended, a client run must fail to reach it, which shows that
            ' nothing else answers on the pipe.
            Assert.Contains("Failed to contact service", station.Run("beldavel.exe", "list"))
        End Using
    End Sub
End Class
