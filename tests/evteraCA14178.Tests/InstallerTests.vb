Imports System.IO
Imports evtera.lib
Imports Xunit

''' <summary>
''' The station.xml migration 14178 run by InstallUtil (examples/InstallUtil) in a data folder of its
''' own.
''' </summary>
Public Class InstallerTests
    Inherits InTempFolders
    ''' <summary>
    ''' Each line that InstallUtil reports is collected here through the callback passed to Run.
    ''' </summary>
    Private ReadOnly _log As New List(Of String)

    Private ReadOnly Property StationFile As String
        Get
            Return Path.Combine(MyFolders.ApplicationData, "station.xml")
        End Get
    End Property

    Private Function Install() As Integer
        ' Run is given the installer assembly's path and returns an exit code, where 0 means
        ' success.
        Return InstallUtil.InstallUtil.Run({GetType(evtera.CA14178.Installer).Assembly.Location}, AddressOf _log.Add)
    End Function

    <Fact>
    Public Sub InstallMovesPortNamesIntoRS232SwitchesAndAddsTheBigGreenButtonOnce()
        ' This is the old layout, with port_name directly on the switch element and no
        ' switch_type.
        File.WriteAllText(StationFile, "<station_settings><hardware_switch_list><hardware_switch><port_name>COM3</port_name><location_name>Desk</location_name></hardware_switch></hardware_switch_list></station_settings>")
        Assert.Equal(0, Install())
        Dim switches = XElement.Load(StationFile)...<hardware_switch>.ToList()
        ' The existing switch becomes RS232, and exactly one BigGreenButton switch is appended
        ' after it.
        Assert.Equal({"RS232", "BigGreenButton"}, switches.Select(Function(s) s.<switch_type>.Value))
        Assert.Empty(switches(0).<port_name>)
        ' The former port name survives only as a key/value connection parameter, port = COM3.
        Dim parameter = switches(0)...<hardware_switch_connection_parameter>.Single()
        Assert.Equal({"port", "COM3"}, {parameter.<k>.Value, parameter.<v>.Value})
        ' The appended button takes the location SHADOWSCONSOLE, and the migrated switch keeps
        ' Desk.
        Assert.Equal({"Desk", "SHADOWSCONSOLE"}, switches.Select(Function(s) s.<location_name>.Value))

        Dim migrated = File.ReadAllText(StationFile)
        ' A second install must leave the file byte for byte the same. The migration is idempotent
        ' and adds no second button.
        Assert.Equal(0, Install())
        Assert.Equal(migrated, File.ReadAllText(StationFile))
    End Sub

    <Fact>
    Public Sub AFileThatIsNoXmlIsLeftAsItIs()
        ' This text is not well-formed XML. The install still exits with 0 and leaves the file
        ' untouched.
        File.WriteAllText(StationFile, "<station_settings>")
        Assert.Equal(0, Install())
        Assert.Equal("<station_settings>", File.ReadAllText(StationFile))
    End Sub
End Class
