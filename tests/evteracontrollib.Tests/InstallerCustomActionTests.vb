Imports System.IO
Imports evtera.control.lib.InstallerCustomAction
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Xunit

''' <summary>
''' Inheriting Station, each test reads and writes station settings and the media folder under the
''' Station base class.
''' </summary>
Public Class InstallerCustomActionTests
    Inherits Station

    <Fact>
    Public Sub PrepareLocationStoresTheDefaultLocationAndThisComputersPortability()
        ' An empty location name stores no location, even when a number, position and portability
        ' are supplied.
        Assert.Equal(0, PrepareLocation.OnInstall("", "555 0100", "1", "2", "True"))
        Assert.Empty(station_settings.Fetch().Locations)

        ' The arguments are name, telephone, latitude, longitude and portability text, and "False"
        ' gives a Fixed host.
        Assert.Equal(0, PrepareLocation.OnInstall("Office", "555 0100", "51.5", "-0.12", "False"))
        ' Refresh first, so the checks see the settings as OnInstall stored them.
        station_settings.ForceRefresh()
        Dim station = station_settings.Fetch()
        With station.Locations("Office")
            Assert.Equal("555 0100", .TelephoneNumber)
            Assert.Equal(SpatialReferenceId.GPS, .SRID)
            Assert.Equal(-0.12, CDbl(.Position.Long), 6)
        End With
        Assert.Equal(Misc.PortabilityModes.Fixed, station.Hosts(Environment.MachineName).Portability)
        Assert.Equal("Office", station.Hosts(Environment.MachineName).MostRecentLocationName)
    End Sub

    <Fact>
    Public Sub PrepareLocationMergesTheInstallersDetailsIntoAStoredLocation()
        ' The existing Office location carries GroupId 3, which the installer never supplies, so
        ' its survival shows the details are merged rather than replaced.
        station_settings.Fetch().Locations.Add("Office", New location With {.Name = "Office", .GroupId = 3, .TelephoneNumber = "555 0100"})
        station_settings.Fetch().Persist()

        ' Half a position is dropped; "1" is no Boolean, so portability stays as it was.
        Assert.Equal(0, PrepareLocation.OnInstall("Office", "555 0199", "51.5", "", "1"))
        station_settings.ForceRefresh()
        With station_settings.Fetch()
            Assert.Equal("555 0199", .Locations("Office").TelephoneNumber)
            Assert.Equal(3, .Locations("Office").GroupId)
            ' The longitude was empty, so no position is stored from the latitude alone.
            Assert.True(.Locations("Office").Position.IsNull)
            ' Movable is what the host had before, so the non-Boolean "1" left it unchanged.
            Assert.Equal(Misc.PortabilityModes.Movable, .Hosts(Environment.MachineName).Portability)
        End With
    End Sub

    <Fact>
    Public Sub PrepareMediaFolderCopiesTheInstallersMediaFolder()
        ' A source folder with no media subfolder still returns 0; having nothing to copy is not a
        ' failure.
        Dim source = Path.Combine(Root, "msi")
        Directory.CreateDirectory(source)
        Assert.Equal(0, PrepareMediaFolder.OnInstall(source))

        Directory.CreateDirectory(Path.Combine(source, "media", "extra"))
        File.WriteAllText(Path.Combine(source, "media", "fire.wav"), "RIFF")
        File.WriteAllText(Path.Combine(source, "media", "extra", "flood.wav"), "RIFF")
        ' The second run copies the nested media tree, subfolders included, into ApplicationMedia.
        Assert.Equal(0, PrepareMediaFolder.OnInstall(source))
        Assert.True(File.Exists(Path.Combine(MyFolders.ApplicationMedia(), "fire.wav")))
        Assert.True(File.Exists(Path.Combine(MyFolders.ApplicationMedia(), "extra", "flood.wav")))
    End Sub
End Class
