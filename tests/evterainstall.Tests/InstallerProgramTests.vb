Imports System.IO
Imports evtera.lib
Imports Microsoft.Win32
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' evterainstall and evterauninstall run as the installer runs them (mono with their options, from
''' one install folder), each test with a data folder, event log and registry of its own. No valid
''' licence or activation code is made: the package's licence files hold a site id alone.
''' </summary>
Public Class InstallerProgramTests
    Implements IDisposable
    ''' <summary>
    ''' Each instance gets its own folder under the temp path, named with a fresh Guid in "N" form
    ''' (32 hex digits, no hyphens). Everything the install writes is placed under it, so Dispose
    ''' can remove it with one recursive delete.
    ''' </summary>
    Private ReadOnly _root As String = Path.Combine(Path.GetTempPath(), "evterainstall.Tests." & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Fields initialise in declaration order, so _root is already set here. CreateDirectory also
    ''' makes _root itself, because it creates any missing parent folders.
    ''' </summary>
    Private ReadOnly _package As String = Directory.CreateDirectory(Path.Combine(_root, "package")).FullName
    ''' <summary>
    ''' This path is what --msifile receives. The constructor creates it as an empty file.
    ''' </summary>
    Private ReadOnly _msi As String = Path.Combine(_package, "evtera.msi")
    ''' <summary>
    ''' This file sits beside the test binaries, not under _root, so Dispose deletes it on its own.
    ''' The install writes it and the uninstall takes it away.
    ''' </summary>
    Private ReadOnly _protected As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "protected-image-files.txt")

    ''' <summary>
    ''' The variables are set on this process before anything runs. The mono children started by Run
    ''' inherit them, and so do the in-process checks (Licence.Fetch, EventLog, Registry). Mono's
    ''' local event log and registry emulation therefore both land under _root.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(_root, "data"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(_root, "config"))
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & Path.Combine(_root, "eventlog"))
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(_root, "registry"))
        ' This writes an empty file, which is enough for the path to exist. The test that omits
        ' --msifile shows that the file is required.
        File.WriteAllText(_msi, "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' File.Delete does not throw when the file is absent. A test that never installed still
        ' disposes cleanly.
        File.Delete(_protected)
        Directory.Delete(_root, True)
    End Sub

    ''' <summary>The exit code, 8 bits as on Linux (1603 is 67).</summary>
    Private Function Run(program As String, ParamArray args As String()) As Integer
        ' Every argument is wrapped in double quotes so that a value with spaces stays one
        ' argument; the program path is prepended after quoting and so stays bare. Run("x.exe",
        ' "--a", "b c") gives the command line: mono <base>/x.exe "--a" "b c".
        Dim psi As New ProcessStartInfo("mono", String.Join(" ", args.Select(Function(a) """" & a & """").Prepend(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, program)))) With {.UseShellExecute = False}
        Using p = Process.Start(psi)
            ' WaitForExit has no timeout here, so a child that hangs holds the test. ExitCode is
            ' read before the Using disposes the process.
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' With Nothing, the shipped licence holds a site id alone. With a date, it also carries a site
    ''' config password stamped with that date, which is what the replacement test compares against
    ''' the local licence.
    ''' </summary>
    Private Sub ShipLicence(site As String, passwordSetOn As Date?)
        Dim l As New Licence With {.SiteId = New SiteId(site)}
        If passwordSetOn.HasValue Then l.SetSiteConfigPassword("shipped", passwordSetOn.Value)
        File.WriteAllBytes(Path.Combine(_package, "licence.dat"), l.ToBytes(Licence.ProtectionMeasure.LocalStorage))
    End Sub

    Private Function StationXml() As XElement
        ' The file is read fresh from disk on every call, so it reflects what the child process
        ' wrote.
        Return XElement.Load(Path.Combine(MyFolders.ApplicationData, "station.xml"))
    End Function

    <Fact>
    Public Sub InstallRunsEveryStepAndUninstallTakesTheEventLogAndProtectionAway()
        Directory.CreateDirectory(Path.Combine(_package, "media"))
        File.WriteAllText(Path.Combine(_package, "media", "alarm.wav"), "RIFF")
        ' The site is shipped with a leading zero. It reads back below as "10001".
        ShipLicence("010001", Nothing)

        ' --locationPrompt True is what turns into the Movable portability checked below.
        Assert.Equal(0, Run("evterainstall.exe", "--msifile", _msi, "--locationName", "Reception", "--locationTel", "0207", "--locationLat", "51.5", "--locationLong", "-0.12", "--locationPrompt", "True", "--minimised"))

        Dim station = StationXml()
        Assert.Equal("SHADOWSCONSOLE", station...<hardware_switch>.Single(Function(s) s.<switch_type>.Value = "BigGreenButton").<location_name>.Value)
        ' The device id must be exactly 12 upper-case hex digits.
        Assert.Matches("^[0-9A-F]{12}$", station.<device_id>.Value)
        Dim reception = station...<location>.Single()
        ' The position is WKT with longitude first, and Z is 0 because no altitude is given.
        ' --locationLong -0.12 and --locationLat 51.5 therefore give "POINT (-0.12 51.5 0)".
        Assert.Equal({"Reception", "0207", "POINT (-0.12 51.5 0)"}, {reception.<name>.Value, reception.<telephone_number>.Value, reception.<position>.Value})
        Assert.Equal("Movable", station...<host>.Single().<portability>.Value)
        Assert.True(File.Exists(Path.Combine(MyFolders.ApplicationMedia, "alarm.wav")))
        Assert.Equal("10001", Licence.Fetch().SiteId.Value)
        Assert.False(Licence.Fetch().IsValid)
        Assert.Equal("EVTERA", EventLog.LogNameFromSourceName("EVTERA Service", "."))
        ' The protected file is a '|'-separated list of program names.
        Assert.Contains("evterainstall.exe", File.ReadAllText(_protected).Split("|"c))
        Const options = "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Image File Execution Options\"
        Assert.Equal(-1, Registry.LocalMachine.OpenSubKey(options & "evterauninstall.exe").GetValue("CWDIllegalInDllSearch"))

        ' Uninstall takes no arguments. The event source and the protected file must both be gone
        ' afterwards.
        Assert.Equal(0, Run("evterauninstall.exe"))
        Assert.False(EventLog.SourceExists("EVTERA Service"))
        Assert.False(File.Exists(_protected))
    End Sub

    <Fact>
    Public Sub WithoutTheMsiFileNothingRuns()
        ' The exit code is 1 and the data folder is never created. This shows the msi check comes
        ' before every other step.
        Assert.Equal(1, Run("evterainstall.exe", "--activationCode", "010001"))
        Assert.False(Directory.Exists(MyFolders.ApplicationData))
    End Sub

    <Fact>
    Public Sub TheStepsStopAtTheFirstFailure()
        ' a site id alone is no activation code: the licence step fails, the device id and media steps never run
        Directory.CreateDirectory(Path.Combine(_package, "media"))
        File.WriteAllText(Path.Combine(_package, "media", "alarm.wav"), "RIFF")
        ' Exit codes are cut to 8 bits: 1603 is 0x643, and its low byte 0x43 is 67.
        Assert.Equal(1603 And &HFF, Run("evterainstall.exe", "--msifile", _msi, "--activationCode", "010001"))
        ' The event source exists even though the run failed. That step therefore runs before the
        ' licence step.
        Assert.True(EventLog.SourceExists("EVTERA Service"))
        ' station.xml is present, since StationXml would throw otherwise, but it has no device_id
        ' element.
        Assert.Empty(StationXml().<device_id>)
        Assert.False(File.Exists(Path.Combine(MyFolders.ApplicationMedia, "alarm.wav")))
        Assert.False(Licence.Fetch().Exists)
    End Sub

    <Fact>
    Public Sub AShippedLicenceReplacesTheLocalOneUnlessThatIsNewerForTheSameSite()
        Dim local As New Licence With {.SiteId = New SiteId("10001")}
        local.SetSiteConfigPassword("local", Date.UtcNow)
        ' No install has run yet in this test, so the data folder is created here before Persist
        ' writes into it.
        Directory.CreateDirectory(MyFolders.ApplicationData)
        local.Persist()

        ' The shipped licence is for the same site but its password date is a day older. The local
        ' licence must survive unchanged, and ToString is used to compare the whole licence.
        ShipLicence("10001", Date.UtcNow.AddDays(-1))
        Assert.Equal(0, Run("evterainstall.exe", "--msifile", _msi))
        Assert.Equal(local.ToString(), Licence.Fetch().ToString())

        ' Now the shipped password date is a day newer than the local one, so the shipped licence
        ' replaces it.
        ShipLicence("10001", Date.UtcNow.AddDays(1))
        Assert.Equal(0, Run("evterainstall.exe", "--msifile", _msi))
        Assert.NotEqual(local.ToString(), Licence.Fetch().ToString())

        ' A different site replaces the local licence even though this one carries no password
        ' date at all.
        ShipLicence("10002", Nothing)
        Assert.Equal(0, Run("evterainstall.exe", "--msifile", _msi))
        Assert.Equal("10002", Licence.Fetch().SiteId.Value)
    End Sub
End Class
