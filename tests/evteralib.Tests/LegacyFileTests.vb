Imports System.IO
Imports System.Windows.Forms
Imports evtera.lib
Imports evtera.lib.Configuration
Imports LukeSkywalker.IPNetwork
Imports Xunit

''' <summary>A version 2 config.ini beside evtera.lib.dll. The licence migration needs migrate.exe and is left out.</summary>
Public Class LegacyFileTests
    Inherits InTempFolders

    Public Overrides Sub Dispose()
        ' The legacy file sits beside the library, outside Root, so it is deleted here before the
        ' base class removes Root.
        File.Delete(LegacyFile.FullPath)
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub AVersion2ConfigMigratesIntoStationAndUserSettings()
        ' RemoteCom=3 becomes the RS232 port COM3, LocationStr becomes this machine's last
        ' location, PlaySounds=0 turns the alarm sound off, and HotKey=5 becomes F5.
        File.WriteAllLines(LegacyFile.FullPath, {"[config]", "ClientVer=2.7.1", "LocationStr=Reception", "RemoteCom=3", "RemoteMode=3", "PlaySounds=0", "HotKey=5"})
        Dim legacy As New LegacyFile
        Assert.Equal("2.7.1", legacy.ClientVer)
        ' One legacy file migrates into both the station settings and the shared user settings.
        legacy.MigrateTo(station_settings.Fetch())
        legacy.MigrateTo(shared_user_settings.Fetch())
        station_settings.Fetch().Persist()
        shared_user_settings.Fetch().Persist()

        ' The cached copies are dropped so the checks read what Persist wrote to disk.
        station_settings.ForceRefresh()
        shared_user_settings.ForceRefresh()
        Dim station = station_settings.Fetch()
        Assert.Equal(Misc.PortabilityModes.Movable, station.Hosts(Environment.MachineName).Portability)
        Assert.Equal("Reception", station.Hosts(Environment.MachineName).MostRecentLocationName)
        Dim serial = station.HardwareSwitches.Values.Single(Function(s) s.SwitchType = Misc.HardwareSwitchTypes.RS232)
        Assert.Equal("COM3", serial.ConnectionParameters("port"))
        Assert.Equal(Misc.PressModes.PressAndHold, serial.Trigger)
        Assert.Equal(TimeSpan.FromSeconds(2), serial.Within)
        Assert.False(shared_user_settings.Fetch().PlayAlarmSound)
        Assert.Equal(Keys.F5, shared_user_settings.Fetch().TriggeredByHotkeyAndModifiers.Combined)
    End Sub

    <Fact>
    Public Sub PortsAndSubnetsTheNewSiteLacksAreReported()
        ' The file holds a panic port of 999 and two networks, each given as a broadcast address
        ' and mask.
        File.WriteAllLines(LegacyFile.FullPath, {"[config]", "PanicPort=999", "[Networks]",
            "Broadcast1=10.99.255.255", "Subnet1=255.255.0.0", "Broadcast2=127.255.255.255", "Subnet2=255.0.0.0"})
        ' The new site starts with no subnets, and UDPPort has not yet been assigned.
        Dim site As New site_settings
        Dim legacy As New LegacyFile
        legacy.MigrateTo(site)
        Dim report = legacy.MigrationWarnings.ToString()
        ' No PORTS section yet. Of the two networks, only 1 is reported as missing; 2 is reported
        ' as ignored.
        Assert.DoesNotContain("PORTS", report)
        Assert.StartsWith("SUBNETS", report)
        Assert.Matches("1 +255\.255\.0\.0 +10\.99\.255\.255 .*missing from v3", report)
        Assert.Matches("2 +255\.0\.0\.0 .*safely ignored", report)

        Dim ward As New subnet With {.Name = "ward", .Address = IPNetwork.Parse("10.99.0.0/16")}
        site.Subnets.Add(ward.Address, ward)
        site.UDPPort = 1999
        ' Migrating again rebuilds the warnings. The port now differs, 999 against 1999, so PORTS
        ' heads the report and SUBNETS is gone.
        legacy.MigrateTo(site)
        report = legacy.MigrationWarnings.ToString()
        Assert.StartsWith("PORTS", report)
        Assert.Contains("PanicRxPort 999 but new settings use UDP 1999", report)
        Assert.DoesNotContain("SUBNETS", report)
    End Sub
End Class
