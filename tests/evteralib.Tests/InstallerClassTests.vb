Imports System.IO
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Xunit

''' <summary>
''' MyInstaller and MyEventLogInstaller run by InstallUtil (examples/InstallUtil) with the installer's
''' parameters; the licence server is the stand-in that refuses.
''' </summary>
Public Class InstallerClassTests
    Inherits InTempFolders
    ''' <summary>
    ''' This collects each line that InstallUtil passes to its callback, so the SITEID refusal can
    ''' be found in it.
    ''' </summary>
    Private ReadOnly _log As New List(Of String)

    Public Sub New()
        ' The event log and registry go under Root, so the base Dispose removes them with the data
        ' folders.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & Path.Combine(Root, "eventlog"))
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"))
        Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' The search walks up the folder tree from the binaries until it finds the folder holding
        ' stubs/LicenceServer/refusal.txt.
        Do Until File.Exists(Path.Combine(dir.FullName, "stubs", "LicenceServer", "refusal.txt"))
            dir = dir.Parent
        Loop
        ' download_licence_from is set to that file as a file URI. ForceRefresh then drops the
        ' cached settings so that the next Fetch reads this file.
        File.WriteAllText(global_settings.Fetch.FullPath, $"<global_settings><download_licence_from>{New Uri(Path.Combine(dir.FullName, "stubs", "LicenceServer", "refusal.txt"))}</download_licence_from></global_settings>")
        global_settings.ForceRefresh()
    End Sub

    Private Function Run(ParamArray args As String()) As Integer
        ' The switches come first and the assembly path last.
        Return InstallUtil.InstallUtil.Run(args.Append(GetType(MyInstaller).Assembly.Location).ToArray(), AddressOf _log.Add)
    End Function

    <Fact>
    Public Sub InstallWithASiteIdMakesTheFoldersStationEventSourceAndAsksTheLicenceServer()
        Dim logged = New FileInfo(Constants.PathToInstallationLog)
        ' The installation log may already hold earlier runs. Its length is kept so that only this
        ' run's text is read, through the Substring below.
        Dim before = If(logged.Exists, logged.Length, 0)
        ' The {siteid} placeholder is stored verbatim in global settings, not expanded.
        Assert.Equal(0, Run("/SITEID=10001", "/SITEFILE=file:///srv/sites/{siteid}/site.xml"))
        Assert.True(Directory.Exists(MyFolders.Upgrades))
        Assert.Equal("file:///srv/sites/{siteid}/site.xml", global_settings.Fetch.DownloadSiteConfigurationFrom.OriginalString)
        Assert.Equal("10001", Licence.Fetch().SiteId.Value)
        Assert.False(Licence.Fetch().IsValid)
        Assert.NotNull(station_settings.Fetch().DeviceId)
        Assert.Equal("EVTERA", EventLog.LogNameFromSourceName("EVTERA Service", "."))
        Dim log = File.ReadAllText(logged.FullName).Substring(CInt(before))
        Assert.Contains("The licence server refused site 10001", log)
        Assert.Contains("MyInstaller.Install: Success", log)

        ' Uninstalling through the installer class leaves the event source registered.
        Assert.Equal(0, Run("/u"))
        Assert.True(EventLog.SourceExists("EVTERA Service"))
    End Sub

    <Fact>
    Public Sub InstallTakesTheLicenceBesideThePackageAndRefusesABadSiteId()
        Dim package = Directory.CreateDirectory(Path.Combine(Root, "package")).FullName
        File.WriteAllBytes(Path.Combine(package, "licence.dat"), New Licence With {.SiteId = New SiteId("10002")}.ToBytes(Licence.ProtectionMeasure.LocalStorage))
        ' The /MSIFILE value begins with '|' and ends with a space. The licence.dat in that msi's
        ' folder is what gets stored.
        Assert.Equal(0, Run("/MSIFILE=|" & Path.Combine(package, "evtera.msi") & " "))
        Assert.Equal("10002", Licence.Fetch().SiteId.Value)

        ' A site id with a trailing letter gives exit code 1 and a "SITEID property invalid" log
        ' line.
        Assert.Equal(1, Run("/SITEID=10001x"))
        Assert.Contains(_log, Function(line) line.Contains("SITEID property invalid"))
    End Sub
End Class
