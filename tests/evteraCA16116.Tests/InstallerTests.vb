Imports System.IO
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Xunit

''' <summary>
''' The default location and host portability that InstallUtil (examples/InstallUtil) hands the
''' Installer as /ln /tn /lat /long /lp, in a data folder of its own.
''' </summary>
Public Class InstallerTests
    Inherits InTempFolders
    Private ReadOnly _log As New List(Of String)

    Private Function Install(ParamArray parameters As String()) As station_settings
        ' The options come before the assembly path, and the helper asserts exit code 0 itself.
        Assert.Equal(0, InstallUtil.InstallUtil.Run(parameters.Append(GetType(evtera.CA16116.Installer).Assembly.Location).ToArray(), AddressOf _log.Add))
        ' The settings are refreshed so that Fetch reads what the installer wrote instead of an
        ' earlier copy.
        station_settings.ForceRefresh()
        Return station_settings.Fetch()
    End Function

    <Fact>
    Public Sub InstallStoresTheLocationAndLocksThisHostWhenItIsToPrompt()
        ' The surrounding pipes and the trailing space are stripped from the name, which is stored
        ' as Front Desk. /lp=True makes this host Fixed.
        Dim settings = Install("/ln=|Front Desk| ", "/tn=0207", "/lat=51.5", "/long=-0.1", "/lp=True")
        Dim desk = settings.Locations("Front Desk")
        Assert.Equal("0207", desk.TelephoneNumber)
        Assert.Equal({51.5, -0.1}, {desk.Position.Lat.Value, desk.Position.Long.Value})
        Assert.Equal(Misc.PortabilityModes.Fixed, settings.Hosts(Environment.MachineName).Portability)
    End Sub

    <Fact>
    Public Sub ALaterInstallMergesIntoTheLocationAndMovesTheHostUnlessThePromptIsNoBoolean()
        Install("/ln=Front Desk", "/tn=0207", "/lat=51.5", "/long=-0.1", "/lp=True")
        ' A later install replaces the telephone number. "north" does not parse, so the latitude
        ' stays 51.5, and /lp=False makes the host Movable.
        Dim settings = Install("/ln=Front Desk", "/tn=999", "/lat=north", "/long=-0.1", "/lp=False")
        Dim desk = settings.Locations("Front Desk")
        Assert.Equal("999", desk.TelephoneNumber)
        Assert.Equal(51.5, desk.Position.Lat.Value)
        Assert.Equal(Misc.PortabilityModes.Movable, settings.Hosts(Environment.MachineName).Portability)

        ' "1" is not read as a boolean, so the portability stays Movable. Repeating the name
        ' merges into the existing location instead of adding another.
        settings = Install("/ln=Front Desk", "/lp=1")
        Assert.Equal(Misc.PortabilityModes.Movable, settings.Hosts(Environment.MachineName).Portability)
        Assert.Equal(1, settings.Locations.Count)
    End Sub

    <Fact>
    Public Sub WithoutALocationNameNothingIsStored()
        ' With no /ln, neither a location nor a host record is written, even though /lp=True is
        ' given.
        Dim settings = Install("/tn=0207", "/lp=True")
        Assert.Empty(settings.Locations)
        Assert.Empty(settings.Hosts)
    End Sub
End Class
