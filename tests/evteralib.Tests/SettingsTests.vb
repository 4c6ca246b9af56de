Imports System.IO
Imports System.Windows.Forms
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class SettingsTests
    Inherits InTempFolders

    <Fact>
    Public Sub SiteSettingsPersistAndComeBackThroughFetch()
        Dim site = site_settings.Fetch()
        site.Name = "Head office"
        site.UDPPort = 1999
        site.PeriodBeforeFirstCallHome = 0
        Dim level As New escalation_level With {.SecsBeforeEscalating = 30}
        level.TargetGroups.Add(2)
        Dim desk As New escalation_path With {.Id = "desk"}
        desk.Levels.Add(level)
        site.EscalationPaths.Add(desk.Id, desk)
        site.Groups.Add(3, New group With {.Id = 3, .Name = "Ward", .Whens = New when_list From {New [when] With {.UseEscalationPathId = "desk"}}})
        site.customAlertsList.Add("customalert.fire", New custom_alert With {.Key = "customalert.fire", .DisplayName = "Fire", .Hint = "Fire!", .ImageResourceName = ""})
        site.Persist()

        ' Drops the cached copy so the following Fetch reads the persisted file from disk.
        site_settings.ForceRefresh()
        Dim back = site_settings.Fetch()
        Assert.NotSame(site, back)
        Assert.Equal("Head office", back.Name)
        ' UDPPort is a UShort, so the expected value needs the US suffix to match in type.
        Assert.Equal(1999US, back.UDPPort)
        Assert.False(back.CallingHomeEnabled)
        Assert.Equal(-1, back.AttemptsAtSelfCorrectionBeforeFullRestart)
        Assert.Equal("desk", back.Groups(3).Whens(0).UseEscalationPathId)
        Assert.Equal({2}, back.EscalationPaths("desk").Levels(0).TargetGroups.ToArray())
        Assert.Equal("Fire", back.customAlertsList("customalert.fire").DisplayName)
    End Sub

    <Fact>
    Public Sub StationSettingsKeepTheirDeviceIdAndFollowChangesOnDisk()
        Dim station = station_settings.Fetch()
        Dim id = station.DeviceId
        ' The host is added as "desk-pc" and found under "DESK-PC". Later, "ward-pc" is found in
        ' lowercase, so host lookups ignore case.
        station.HostUpdated(New host With {.Name = "desk-pc", .Portability = Misc.PortabilityModes.Movable})
        station.Persist()

        ' Read straight after Persist without ForceRefresh, so the DeviceId comparison covers the
        ' cached path as well as the file.
        Dim back = station_settings.Fetch()
        Assert.Equal(id, back.DeviceId)
        Assert.Equal(Misc.PortabilityModes.Movable, back.Hosts("DESK-PC").Portability)
        ' another program rewrites station.xml: the next Fetch reads it without being told
        back.FileContents = back.FileContents.Replace("desk-pc", "ward-pc")
        back.LastWriteTime = Date.Now.AddSeconds(1)
        Assert.True(station_settings.Fetch().Hosts.ContainsKey("ward-pc"))
    End Sub

    <Fact>
    Public Sub UserSettingsLiveInTheUsersFolderAndGlobalOnesInTheStations()
        Dim mine = shared_user_settings.Fetch()
        mine.PlayAlarmSound = False
        ' The second flag is Control: F5 with only that flag set comes back as Keys.F5 Or
        ' Keys.Control through Combined.
        mine.TriggeredByHotkeyAndModifiers = New HotkeyAndModifiers(Keys.F5, False, True, False)
        mine.MyDisplayName = "Nurse Joy"
        mine.Persist()
        Assert.True(File.Exists(Path.Combine(Root, "config", "Obrenix-Amps", "EVTERA3", "shared.xml")))
        shared_user_settings.ForceRefresh()
        Dim back = shared_user_settings.Fetch()
        Assert.False(back.PlayAlarmSound)
        Assert.Equal(Keys.F5 Or Keys.Control, back.TriggeredByHotkeyAndModifiers.Combined)
        Assert.Equal("Nurse Joy", back.MyDisplayName)

        ' The IV is written as hex text: "0a0b" parses to the bytes 10 and 11.
        File.WriteAllText(Path.Combine(Root, "data", "Obrenix-Amps", "EVTERA3", "global.xml"),
            "<global_settings><view_licence>https://licences.test/</view_licence><my_evtera_dot_com_encryption_iv>0a0b</my_evtera_dot_com_encryption_iv></global_settings>")
        Assert.Equal(New Uri("https://licences.test/"), global_settings.Fetch().MyEVTERADotCom)
        Assert.Equal(New Byte() {10, 11}, global_settings.Fetch().MyEvteraDotComEncryptionIV)
    End Sub

    <Fact>
    Public Sub AWhenNamingAMissingEscalationPathIsRefused()
        ' The {0} placeholder is the path id a when names. "desk" exists, "lobby" does not, and an
        ' empty id is a format fault rather than a broken relationship.
        Dim xml = "<site_settings><escalation_path_list><escalation_path><id>desk</id></escalation_path></escalation_path_list>" &
            "<group_list><group><id>3</id><name>Ward</name><when_list><when><use_escalation_path_id>{0}</use_escalation_path_id></when></when_list></group></group_list></site_settings>"
        Assert.Equal("desk", site_settings.FromXML(String.Format(xml, "desk")).Groups(3).Whens(0).UseEscalationPathId)
        Dim ex = Assert.Throws(Of SettingRelationshipException)(Function() site_settings.FromXML(String.Format(xml, "lobby")))
        Assert.Equal("lobby", ex.Value)
        ' The setting name locates the fault by the group's id, so a reader can find the offending
        ' group.
        Assert.Contains("group[id=3]", ex.SettingName)
        Assert.Throws(Of SettingFormatException)(Function() site_settings.FromXML(String.Format(xml, "")))
    End Sub

    <Fact>
    Public Sub ValuesOutsideTheirRangesAreRefusedBySettersAndFiles()
        Dim site As New site_settings
        ' 499 ms is below the accepted timeout, and the setter refuses it at once rather than on
        ' save.
        Assert.Throws(Of SettingOutOfRangeException)(Sub() site.IPMConnectionTimeoutMSecs = 499)
        site.PeriodBeforeFirstCallHome = 0
        Assert.Throws(Of SettingOutOfRangeException)(Sub() site.PeriodBeforeFirstCallHome = 4999)
        Assert.Throws(Of SettingOutOfRangeException)(Sub() site.AttemptsAtSelfCorrectionBeforeFullRestart = -2)
        ' MapProvider only takes a type deriving from GMapProvider, and the message names that
        ' required base type.
        Dim mapEx = Assert.Throws(Of SettingOutOfRangeException)(Sub() site.MapProvider = GetType(String))
        Assert.Contains("GMap.NET.MapProviders.GMapProvider", mapEx.Message)

        ' 100 is one past the 0..99 range. The exception carries both the element name and the
        ' range text.
        Dim ex = Assert.Throws(Of SettingOutOfRangeException)(Function() site_settings.FromXML("<site_settings><udp_repeat_count>100</udp_repeat_count></site_settings>"))
        Assert.Equal("udp_repeat_count", ex.SettingName)
        Assert.Equal("0..99", ex.ValidRange)
        ' 70000 cannot fit a port's UShort (maximum 65535), so it fails as a format error before
        ' any range check.
        Assert.Throws(Of SettingFormatException)(Function() site_settings.FromXML("<site_settings><tcp_port>70000</tcp_port></site_settings>"))
    End Sub

    <Fact>
    Public Sub FilesLackingARequiredElementOrTheirRootAreRefused()
        ' A group without an id, a user file with no elements at all, and a station file whose
        ' root is site_settings are each refused.
        Assert.Throws(Of SettingMissingException)(Function() site_settings.FromXML("<site_settings><group_list><group><name>Ward</name></group></group_list></site_settings>"))
        Assert.Throws(Of SettingMissingException)(Function() shared_user_settings.FromXML("<shared_user_settings/>"))
        ' ThrowsAny is used here, so only the message is pinned down, not the exception type.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() station_settings.FromXML("<site_settings/>"))
        Assert.Contains("<station_settings> element missing", ex.Message)
    End Sub
End Class
