Imports Microsoft.SqlServer.Types
Imports evtera.lib
Imports evtera.lib.Configuration

''' <summary>
''' The location-history data set: the locations a host has been used at (its AtLocations in
''' site and station settings), each with the telephone number, SRID and position of that location.
''' </summary>
Public Class Schema
    Inherits DataSet

    ''' <summary>
    ''' Added to Tables by the constructor, so the property below returns a table that belongs to
    ''' this data set.
    ''' </summary>
    Private ReadOnly _locationHistoryItem As New locationHistoryItemDataTable

    Public Sub New()
        DataSetName = "Schema"
        Tables.Add(_locationHistoryItem)
    End Sub

    Public ReadOnly Property locationHistoryItem As locationHistoryItemDataTable
        Get
            Return _locationHistoryItem
        End Get
    End Property

    ''' <summary>
    ''' One row per location name (the key, compared without case as the settings do).
    ''' </summary>
    Public Class locationHistoryItemDataTable
        Inherits DataTable

        ''' <summary>
        ''' Column names match the strings the row class's properties read and write.
        ''' </summary>
        Public Sub New()
            MyBase.New("locationHistoryItem")
            Dim nameColumn = Columns.Add("name", GetType(String))
            Columns.Add("telephonenumber", GetType(String))
            Columns.Add("srid", GetType(String))
            Columns.Add("positionlatitude", GetType(Double))
            Columns.Add("positionlongitude", GetType(Double))
            Columns.Add("positionz", GetType(Double))
            Columns.Add("lastseen", GetType(Date))
            ' The key makes Rows.Find work and rejects a second row with the same name or a null
            ' name; with CaseSensitive off, "Office" and "office" count as the same key.
            PrimaryKey = {nameColumn}
            CaseSensitive = False
        End Sub

        ''' <summary>
        ''' This override and NewRowFromBuilder make NewRow build locationHistoryItemRow objects,
        ''' which the CType casts in this class rely on.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(locationHistoryItemRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New locationHistoryItemRow(builder)
        End Function

        Public Function FindByname(name As String) As locationHistoryItemRow
            ' Rows.Find returns Nothing when no row has that name, which Populate takes to mean a
            ' new location.
            Return CType(Rows.Find(name), locationHistoryItemRow)
        End Function

        ''' <summary>
        ''' Fills the table with the host's history from site and station settings (the later
        ''' LastSeen wins), each location's details merged from site then station Locations.
        ''' </summary>
        Public Sub Populate(hostName As String, site As site_settings, station As station_settings)
            ' Starts empty, so a second call does not merge into the rows of an earlier host.
            Clear()
            ' Site hosts are read before station hosts; a host missing from either is skipped.
            For Each hosts In {site.Hosts, station.Hosts}
                If Not hosts.ContainsKey(hostName) Then Continue For
                For Each seen In hosts(hostName).AtLocations.Values
                    Dim row = FindByname(seen.LocationName)
                    ' The first sighting of a location makes the row and fills its details; later
                    ' sightings of the same name only move lastseen forward. E.g. site LastSeen
                    ' T1, then station LastSeen T2 > T1, leaves one row with lastseen T2, whereas
                    ' T2 < T1 keeps T1.
                    If row Is Nothing Then
                        row = CType(NewRow(), locationHistoryItemRow)
                        row.name = seen.LocationName
                        row.lastseen = seen.LastSeen
                        Fill(row, site.Locations, station.Locations)
                        Rows.Add(row)
                    ElseIf seen.LastSeen > row.lastseen Then
                        row.lastseen = seen.LastSeen
                    End If
                Next
            Next
            ' Marks every row Unchanged, so later edits show as changes against what was loaded.
            AcceptChanges()
        End Sub

        Private Shared Sub Fill(row As locationHistoryItemRow, ParamArray sources As Dictionary(Of String, location)())
            ' Starts from the name alone, then merges the site entry and the station entry in that
            ' order; a location in neither source leaves every detail column DBNull.
            Dim details As New location With {.Name = row.name}
            For Each source In sources
                If source.ContainsKey(row.name) Then details.Merge(source(row.name))
            Next
            If details.TelephoneNumber IsNot Nothing Then row.telephonenumber = details.TelephoneNumber
            ' Kept as text; Persist turns it back with SpatialReferenceId.Parse.
            If Not details.SRID.IsNull Then row.srid = details.SRID.ToString()
            If Not details.Position.IsNull Then
                ' Latitude and longitude are written only together, and Z only when the position
                ' has one, so a missing Z leaves positionz DBNull.
                row.positionlatitude = details.Position.Lat.Value
                row.positionlongitude = details.Position.Long.Value
                If Not details.Position.Z.IsNull Then row.positionz = details.Position.Z.Value
            End If
        End Sub

        ''' <summary>
        ''' Writes the table back as the host's history in station settings (rows removed from the
        ''' table leave the history), and each row's details into station Locations. The caller
        ''' persists the settings.
        ''' </summary>
        Public Sub Persist(station As station_settings, hostName As String)
            ' The next line indexes Hosts by hostName, so HostUpdated is expected to add the new
            ' host there.
            If Not station.Hosts.ContainsKey(hostName) Then station.HostUpdated(New host With {.Name = hostName})
            Dim history = station.Hosts(hostName).AtLocations
            ' Cleared rather than merged, so the history ends up holding exactly the table's rows.
            history.Clear()
            ' Select() without arguments skips rows in Deleted state, whose values could not be
            ' read through the properties.
            For Each row As locationHistoryItemRow In [Select]()
                ' A row with no lastseen is stored as seen now.
                history.Add(row.name, New host_at_location With {.LocationName = row.name, .LastSeen = If(row.IslastseenNull, Date.Now, row.lastseen)})
                ' A row with no telephone number, SRID or latitude leaves station.Locations
                ' untouched, so any details already kept there for that name survive.
                If row.IstelephonenumberNull AndAlso row.IssridNull AndAlso row.IspositionlatitudeNull Then Continue For
                If Not station.Locations.ContainsKey(row.name) Then station.Locations.Add(row.name, New location With {.Name = row.name})
                With station.Locations(row.name)
                    ' These assignments replace the station entry's values with the row's, so a
                    ' null telephonenumber becomes Nothing there.
                    .TelephoneNumber = row.telephonenumber
                    .SRID = SpatialReferenceId.Parse(row.srid)
                    ' A position needs both coordinates; with either missing, the stored position
                    ' is cleared.
                    If row.IspositionlatitudeNull OrElse row.IspositionlongitudeNull Then
                        .Position = SqlGeography.Null
                    Else
                        ' A missing Z is written as 0.0.
                        .Position = GeoCoding.LatAndLongAndZToSQLGeography(row.positionlatitude, row.positionlongitude, If(row.IspositionzNull, 0.0R, row.positionz))
                    End If
                End With
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A row of locationHistoryItem. A null telephonenumber or srid reads as Nothing; a null
    ''' number throws StrongTypingException, so test its Is...Null first.
    ''' </summary>
    Public Class locationHistoryItemRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Private Function Number(column As String) As Double
            ' Mirrors typed DataSet rows, where reading a null numeric column throws
            ' StrongTypingException rather than returning a default.
            If IsNull(column) Then Throw New StrongTypingException(String.Format("The value for column '{0}' is DBNull.", column), Nothing)
            Return CDbl(Me(column))
        End Function

        Public Property name As String
            Get
                Return CStr(Me("name"))
            End Get
            Set(value As String)
                Me("name") = value
            End Set
        End Property

        Public Property telephonenumber As String
            Get
                Return If(IsNull("telephonenumber"), Nothing, CStr(Me("telephonenumber")))
            End Get
            Set(value As String)
                ' Nothing is stored as DBNull.Value, so IstelephonenumberNull turns true again.
                Me("telephonenumber") = If(value, CObj(DBNull.Value))
            End Set
        End Property

        Public Property srid As String
            Get
                Return If(IsNull("srid"), Nothing, CStr(Me("srid")))
            End Get
            Set(value As String)
                Me("srid") = If(value, CObj(DBNull.Value))
            End Set
        End Property

        Public Property positionlatitude As Double
            Get
                Return Number("positionlatitude")
            End Get
            Set(value As Double)
                Me("positionlatitude") = value
            End Set
        End Property

        Public Property positionlongitude As Double
            Get
                Return Number("positionlongitude")
            End Get
            Set(value As Double)
                Me("positionlongitude") = value
            End Set
        End Property

        Public Property positionz As Double
            Get
                Return Number("positionz")
            End Get
            Set(value As Double)
                Me("positionz") = value
            End Set
        End Property

        Public Property lastseen As Date
            Get
                ' Reading a null lastseen fails in CDate, which is why Persist tests
                ' IslastseenNull first.
                Return CDate(Me("lastseen"))
            End Get
            Set(value As Date)
                Me("lastseen") = value
            End Set
        End Property

        Public Function IstelephonenumberNull() As Boolean
            Return IsNull("telephonenumber")
        End Function

        Public Function IssridNull() As Boolean
            Return IsNull("srid")
        End Function

        Public Function IspositionlatitudeNull() As Boolean
            Return IsNull("positionlatitude")
        End Function

        Public Function IspositionlongitudeNull() As Boolean
            Return IsNull("positionlongitude")
        End Function

        Public Function IspositionzNull() As Boolean
            Return IsNull("positionz")
        End Function

        Public Function IslastseenNull() As Boolean
            Return IsNull("lastseen")
        End Function
    End Class

End Class
