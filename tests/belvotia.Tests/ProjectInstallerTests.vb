Imports System.IO
Imports Xunit

''' <summary>The service's installer run by InstallUtil (examples/InstallUtil), the firewall rules kept in a file of the station's.</summary>
Public Class ProjectInstallerTests

    <Fact>
    Public Sub InstallAddsTheFirewallRuleAndStartsTheServiceAndUninstallRemovesTheRule()
        Using station As New Station
            Dim store = Path.Combine(station.Root, "firewall.xml")
            ' The firewall rules the installer adds go to this file, so the asserts below can read
            ' them from it.
            Environment.SetEnvironmentVariable("NETFWTYPELIB_STORE", store)
            Dim service = Path.Combine(AppContext.BaseDirectory, "belvotia.exe")
            ' The installed service's lock file is expected in the pipes folder, and its
            ' appearance is one sign that the install also started the service.
            Dim lockFile = Path.Combine(station.Pipes, "belvotia.lock")
            Try
                Assert.Contains("The install has completed.", station.Run("InstallUtil.exe", service))
                ' The rule is found by the service executable's full path.
                Assert.Contains($"applicationName=""{service}""", File.ReadAllText(store))
                ' mono-service runs the service, which traces to its log file
                Assert.True(Threading.SpinWait.SpinUntil(Function() File.Exists(lockFile) AndAlso Directory.GetFiles(Path.Combine(station.Data, "Logs")).Any(
                    Function(log) File.ReadAllText(log).Contains("Hub started")), 30000))
            Finally
                ' The kill sits in Finally, so a service that was started does not outlive the
                ' test even when an assert above failed.
                If File.Exists(lockFile) Then Process.Start("sh", $"-c ""kill $(cat {lockFile})""").WaitForExit()
            End Try
            Assert.Contains("The uninstall has completed.", station.Run("InstallUtil.exe", "/u", service))
            ' After the uninstall, the rule's name no longer appears in the store.
            Assert.DoesNotContain("Little Green Button", File.ReadAllText(store))
            ' The lock file going away shows that the service has stopped.
            Assert.True(Threading.SpinWait.SpinUntil(Function() Not File.Exists(lockFile), 30000))
        End Using
    End Sub
End Class
