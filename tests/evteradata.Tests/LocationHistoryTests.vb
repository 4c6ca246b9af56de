Imports evtera.data
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Xunit

''' <summary>
''' Works on site and station settings built in memory, without Station or temporary folders.
''' </summary>
Public Class LocationHistoryTests

    Private ReadOnly _site As New site_settings
    Private ReadOnly _station As New station_settings

    ''' <summary>
    ''' Builds a host whose history has one entry per location, last seen on 1 January of the given
    ''' year.
    ''' </summary>
    Private Shared Function HostAt(name As String, ParamArray seen As (Location As String, Year As Integer)()) As host
        Dim h As New host With {.Name = name}
        For Each s In seen
            h.AtLocations.Add(s.Location, New host_at_location With {.LocationName = s.Location, .LastSeen = New Date(s.Year, 1, 1)})
        Next
        Return h
    End Function

    ''' <summary>
    ''' desk-pc saw Office (2020) and Ward (2021) in site settings. The station holds it as DESK-PC
    ''' with office (2024). Office is in both setting sets with different numbers, and only the
    ''' site's copy has a position.
    ''' </summary>
    Public Sub New()
        _site.Hosts.Add("desk-pc", HostAt("desk-pc", ("Office", 2020), ("Ward", 2021)))
        _site.Hosts.Add("other-pc", HostAt("other-pc", ("Lodge", 2022)))
        _station.Hosts.Add("DESK-PC", HostAt("DESK-PC", ("office", 2024)))
        _site.Locations.Add("Office", New location With {.Name = "Office", .TelephoneNumber = "555 0111", .SRID = SpatialReferenceId.GPS,
                                                         .Position = GeoCoding.LatAndLongAndZToSQLGeography(51.5, -0.12, 0)})
        _station.Locations.Add("Office", New location With {.Name = "Office", .TelephoneNumber = "555 0222"})
    End Sub

    <Fact>
    Public Sub PopulateJoinsTheHostsHistoryWithEachLocationsDetails()
        Dim table As New Schema.locationHistoryItemDataTable
        ' desk-pc, DESK-PC, Office and office are matched without regard to case, giving two rows,
        ' Office and Ward. Lodge belongs to other-pc and is left out.
        table.Populate("desk-pc", _site, _station)

        Assert.Equal(2, table.Rows.Count)
        Assert.Null(table.FindByname("Lodge"))
        ' Row lookup by name ignores case as well.
        Dim office = table.FindByname("OFFICE")
        ' The station's number (0222) and last-seen year (2024) win. The station's copy has no
        ' position, so the SRID and position come from the site.
        Assert.Equal("555 0222", office.telephonenumber)
        Assert.Equal("4326", office.srid)
        Assert.Equal(51.5, office.positionlatitude, 6)
        Assert.Equal(0.0, office.positionz)
        Assert.Equal(New Date(2024, 1, 1), office.lastseen)

        Dim ward = table.FindByname("Ward")
        ' Ward has no location details anywhere, so its detail columns are null.
        Assert.True(ward.IstelephonenumberNull)
        Assert.Null(ward.srid)
        Assert.True(ward.IspositionlatitudeNull)
    End Sub

    <Fact>
    Public Sub PersistWritesTheEditedHistoryBackToStationSettings()
        Dim table As New Schema.locationHistoryItemDataTable
        table.Populate("desk-pc", _site, _station)
        ' Delete Ward, change Office's number, and add Lab with a position but no SRID.
        table.FindByname("Ward").Delete()
        table.FindByname("Office").telephonenumber = "555 0333"
        Dim lab = CType(table.NewRow(), Schema.locationHistoryItemRow)
        lab.name = "Lab"
        lab.positionlatitude = 52.2
        lab.positionlongitude = 0.1
        table.Rows.Add(lab)

        ' Persist rewrites desk-pc's history from the rows left in the table, so Ward is gone and
        ' Lab is added and becomes the most recent location.
        table.Persist(_station, "desk-pc")
        Dim history = _station.Hosts("desk-pc").AtLocations
        Assert.Equal({"Lab", "Office"}, history.Keys.OrderBy(Function(k) k))
        Assert.Equal("Lab", _station.Hosts("desk-pc").MostRecentLocationName)
        Assert.Equal("555 0333", _station.Locations("Office").TelephoneNumber)
        Assert.Equal(52.2, CDbl(_station.Locations("Lab").Position.Lat), 6)
        ' Lab was given no SRID, so it is stored as null even though its position is set.
        Assert.True(_station.Locations("Lab").SRID.IsNull)
    End Sub
End Class
