Imports evtera.control.lib
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Xunit

''' <summary>
''' Each test builds site settings in memory: alerts, escalation paths, groups and locations, and
''' then drives a LocationController over them.
''' </summary>
Public Class LocationControllerTests
    Inherits Station

    ''' <summary>
    ''' Registers an alert whose display name is the same as its key.
    ''' </summary>
    Private Shared Sub AddAlert(key As String)
        site_settings.Fetch().customAlertsList.Add(key, New custom_alert With {.Key = key, .DisplayName = key})
    End Sub

    <Fact>
    Public Sub ALocationGivesItsGroupTheAlertsItMayRaiseAndTheirEscalation()
        Dim site = site_settings.Fetch()
        AddAlert("customalert.fire")
        AddAlert("customalert.flood")
        Dim level As New escalation_level
        level.TargetGroups.Add(3)
        Dim desk As New escalation_path With {.Id = "desk"}
        desk.Levels.Add(level)
        site.EscalationPaths.Add(desk.Id, desk)
        ' Group 2 may raise only fire, which escalates by the "desk" path. Group 4's single when
        ' has an empty key list.
        site.Groups.Add(2, New group With {.Id = 2, .Name = "Ward", .Whens = New when_list From {New [when] With {.Keys = New CustomAlertKeyList({"customalert.fire"}), .UseEscalationPathId = "desk"}}})
        site.Groups.Add(4, New group With {.Id = 4, .Name = "Porters", .Whens = New when_list From {New [when] With {.Keys = New CustomAlertKeyList()}}})
        site.Locations.Add("Ward 1", New location With {.Name = "Ward 1", .GroupId = 2})
        site.Locations.Add("Lodge", New location With {.Name = "Lodge", .GroupId = 4})

        ' "ward 1" is written in lower case, yet LocationName reports the stored "Ward 1", so the
        ' lookup ignores case.
        Dim lc As New LocationController(False, "desk-pc", "ward 1")
        Dim changes As New List(Of String)
        AddHandler lc.LocationChanged, Sub(sender, e) changes.Add(e.LocationName & "/" & e.GroupId)
        Assert.Equal("Ward 1", lc.LocationName)
        Assert.Equal("Ward", lc.GroupName)
        Assert.True(lc.SafelyAssumed)
        ' Only alerts named in the group's whens may be raised, so flood is missing here.
        Assert.Equal({"customalert.fire"}, lc.CustomAlertsICanRaise.Keys)
        Assert.False(lc.IsReceiveOnly)
        ' The "desk" path has one level, aimed at group 3.
        Assert.Equal({3}, lc.EscalationLevelsFor(site.customAlertsList("customalert.fire"))(0).TargetGroups.ToArray())
        ' The group's whens name no path for flood: that is a configuration fault.
        Assert.Throws(Of Exception)(Function() lc.EscalationLevelsFor(site.customAlertsList("customalert.flood")))

        lc.ChangeLocation("Lodge")
        Assert.Equal("Porters", lc.GroupName)
        ' The Porters group's only when lists no keys, so a host there can raise nothing and is
        ' receive-only.
        Assert.True(lc.IsReceiveOnly)

        ' An unknown place is in the default group, which may raise everything and escalates
        ' the pre-2025 way.
        lc.ChangeLocation("Car park")
        ' "Car park" is not among the site's locations, so the controller falls back to the
        ' default group. That group may raise both registered alerts, and flood escalates to group
        ' 0.
        Assert.Equal(group.Default.Id, lc.GroupId)
        Assert.Equal(2, lc.CustomAlertsICanRaise.Count)
        Assert.Equal({0}, lc.EscalationLevelsFor(site.customAlertsList("customalert.flood"))(0).TargetGroups.ToArray())
        ' Each ChangeLocation raises one LocationChanged, recorded as name/group id. The handler
        ' was added after the constructor, so these are the only two events.
        Assert.Equal({"Lodge/4", "Car park/" & group.Default.Id}, changes)
    End Sub

    <Fact>
    Public Sub ARememberedLocationComesBackWithItsDetails()
        Dim station = station_settings.Fetch()
        station.Locations.Add("Office", New location With {.Name = "Office", .TelephoneNumber = "555 1234", .SRID = SpatialReferenceId.GPS,
                                                           .Position = GeoCoding.LatAndLongAndZToSQLGeography(51.5, -0.12, 0)})
        station.Persist()

        ' Building a controller for desk-pc at Office records Office in that host's history in the
        ' station settings.
        Dim first As New LocationController(True, "desk-pc", "Office")
        Assert.Equal("555 1234", first.TelephoneNumber)
        Assert.True(station_settings.Fetch().Hosts("desk-pc").AtLocations.ContainsKey("Office"))

        ' A later start on this host restores the location, its details coming from the history.
        Dim later As New LocationController(False, "desk-pc")
        Assert.Equal("Office", later.LocationName)
        Assert.Equal("555 1234", later.TelephoneNumber)
        Assert.Equal(SpatialReferenceId.GPS, later.SRID)
        Assert.Equal(51.5, CDbl(later.Position.Lat), 6)
        ' The restored location is not treated as safely assumed while the host's portability is
        ' not Fixed.
        Assert.False(later.SafelyAssumed)

        station_settings.Fetch().Hosts("desk-pc").Portability = Misc.PortabilityModes.Fixed
        ' Once the host is Fixed, the same restore counts as safely assumed.
        Assert.True(New LocationController(False, "desk-pc").SafelyAssumed)
    End Sub
End Class
