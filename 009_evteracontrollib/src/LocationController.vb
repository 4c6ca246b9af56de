' Tracks which location and group a host is currently at, and derives that location's telephone
' number, spatial reference, position and raisable alert categories from site and station
' settings. Each constructor calls Initialise, which seeds the alert list and then runs
' DeduceDefaultLocation. DeduceDefaultLocation picks the host configuration and restores its most
' recent location through ChangeLocation and ChangeLocationAndGroup. ChangeLocationAndGroup
' refreshes all derived fields, raises LocationChanged and, when persistence is enabled, records
' the location against the host in station settings. EscalationLevelsFor chooses between group
' category permissions and escalation paths for a given alert.
Imports Microsoft.SqlServer.Types

Public Class LocationChangedEventArgs
  Public Property LocationName As String
  Public Property GroupId As String
End Class
Public Class LocationController

  Public Event LocationChanged(ByVal Sender As Object, ByVal e As LocationChangedEventArgs)

  ''' <summary>
  ''' Set once in Initialise, before any location change, so the location restored during
  ''' construction is also recorded when this is True.
  ''' </summary>
  Private _persistChangeOfLocation As Boolean
  Private _locationName As String
  ''' <summary>
  ''' Both start as Null values and are reset to Null when a location has no stored details, so
  ''' callers must test them rather than assume a position.
  ''' </summary>
  Private _SRID As evtera.[lib].SpatialReferenceId = evtera.[lib].SpatialReferenceId.Null
  Private _position As SqlGeography = SqlGeography.Null
  Private _telephoneNumber As String = Nothing
  Private _groupId As Integer
  Private _groupName As String
  Private _customAlertsICanRaise As evtera.[lib].Configuration.custom_alert_list
  Private _host As evtera.[lib].Configuration.host
  Private _safelyAssumed As Boolean

  Public ReadOnly Property PersistChangeOfLocation As Boolean
    Get
      Return _persistChangeOfLocation
    End Get
  End Property

  Public ReadOnly Property LocationName As String
    Get
      Return _locationName
    End Get
  End Property

  Public ReadOnly Property SRID As evtera.[lib].SpatialReferenceId
    Get
      Return (_SRID)
    End Get
  End Property

  Public ReadOnly Property Position As SqlGeography
    Get
      Return (_position)
    End Get
  End Property

  Public ReadOnly Property TelephoneNumber As String
    Get
      Return (_telephoneNumber)
    End Get
  End Property

  Public ReadOnly Property GroupId As Integer
    Get
      Return (_groupId)
    End Get
  End Property

  Public ReadOnly Property IsKnown As Boolean
    Get
      Return (String.IsNullOrEmpty(_locationName) = False)
    End Get
  End Property

  Public ReadOnly Property GroupName As String
    Get
      Return (_groupName)
    End Get
  End Property


  Public ReadOnly Property CustomAlertsICanRaise As evtera.[lib].Configuration.custom_alert_list
    Get
      Return (_customAlertsICanRaise)
    End Get
  End Property

  Public ReadOnly Property IsReceiveOnly As Boolean
    Get
      ' True when the current group's filtered alert list is empty, meaning this location can
      ' receive but not raise custom alerts.
      Return _customAlertsICanRaise.Count = 0
    End Get
  End Property

  Public ReadOnly Property Host As evtera.[lib].Configuration.host
    Get
      Return (_host)
    End Get
  End Property


  ''' <summary>
  ''' Resolves the group for a name from site settings; a known entry also supplies its stored Name,
  ''' while an unknown name such as "Annex" keeps that text and falls back to the default group's
  ''' Id.
  ''' </summary>
  Public Sub ChangeLocation(newLocationName As String)
    Dim targetGroupId As Integer
    With evtera.[lib].Configuration.site_settings.Fetch
      If .Locations.ContainsKey(newLocationName) Then
        With .Locations(newLocationName)
          newLocationName = .Name
          targetGroupId = .GroupId
        End With

      Else
        With evtera.[lib].Configuration.group.[Default]
          targetGroupId = .Id
        End With

      End If
    End With

    ChangeLocationAndGroup(newLocationName, targetGroupId)
  End Sub

  Public Sub ChangeLocationAndGroup(newLocationName As String, newGroupId As Integer)

    _locationName = newLocationName
    _groupId = newGroupId

    With evtera.[lib].Configuration.site_settings.Fetch()

      ' The default group name is used both for the default group itself and for any group id
      ' missing from site settings.
      If _groupId = evtera.[lib].Configuration.group.[Default].Id OrElse (.Groups.ContainsKey(GroupId) = False) Then
        _groupName = evtera.[lib].Configuration.group.[Default].Name

      Else
        _groupName = .Groups(_groupId).Name

      End If

      ' Add location details from location_history
      Dim lhidt As New evtera.data.Schema.locationHistoryItemDataTable
      ' Requires _host to be set already, because the history is populated for _host.Name.
      lhidt.Populate(_host.Name, evtera.[lib].Configuration.site_settings.Fetch(), evtera.[lib].Configuration.station_settings.Fetch())
      Dim l As evtera.data.Schema.locationHistoryItemRow = lhidt.FindByname(newLocationName)

      ' Lookup order for details is location history first, then the station's own locations, then
      ' cleared values, so nothing from the previous location survives a change.
      If l IsNot Nothing Then
        ' Casting DBNull to String returns Nothing - which is what we want
        _telephoneNumber = If(l.IstelephonenumberNull, Nothing, l.telephonenumber)
        ' Unlike the telephone number, the SRID is parsed directly from the row without a null
        ' check.
        _SRID = evtera.[lib].SpatialReferenceId.Parse(l.srid)
        If l.IspositionlatitudeNull OrElse l.IspositionlongitudeNull Then
          _position = SqlGeography.Null
        Else
          ' Casting DBNull to Number returns 0 - which is not what we want here
          _position = evtera.[lib].GeoCoding.LatAndLongAndZToSQLGeography(l.positionlatitude, l.positionlongitude, If(l.IspositionzNull, 0.0R, l.positionz))
        End If
      Else
        If evtera.[lib].Configuration.station_settings.Fetch.Locations.ContainsKey(newLocationName) Then
          With evtera.[lib].Configuration.station_settings.Fetch.Locations(newLocationName)
            _telephoneNumber = .TelephoneNumber
            _SRID = .SRID
            _position = .Position
          End With
        Else
          _telephoneNumber = Nothing
          _SRID = evtera.[lib].SpatialReferenceId.Null
          _position = SqlGeography.Null
        End If
      End If

      ' When the group has Whens, only alerts whose key appears in its CanRaise list are kept; for
      ' CanRaise {"fire"} and site alerts {"fire","flood"}, only "fire" remains. Without Whens the
      ' full site list applies.
      If (.Groups.ContainsKey(_groupId)) AndAlso (.Groups(_groupId).Whens IsNot Nothing) Then
        Dim applyingCategories As String() = .Groups(_groupId).Whens.CanRaise
        _customAlertsICanRaise = New evtera.[lib].Configuration.custom_alert_list(From kvp In .customAlertsList Where (System.Array.IndexOf(Of String)(applyingCategories, kvp.Key) > -1))
      Else
        _customAlertsICanRaise = .customAlertsList
      End If

    End With

    ' Raised after every field is updated, so handlers read a consistent location, group and alert
    ' list, and before anything is persisted.
    RaiseEvent LocationChanged(Me, New LocationChangedEventArgs() With {.GroupId = _groupId, .LocationName = _locationName})

    If _persistChangeOfLocation Then
      '#
      '# We do the following locking/unlocking dance just in case someone 
      '# is licking off a GBS session on this host.
      evtera.[lib].Configuration.station_settings.ForceRefresh()
      ' The record goes on the Hosts entry keyed by _host.Name after HostUpdated has been given
      ' the current host object.
      With evtera.[lib].Configuration.station_settings.Fetch
        .HostUpdated(_host)
        .Hosts(_host.Name).RecordUseOfLocationName(_locationName)
        .Persist()
      End With

    End If

  End Sub


  Private Function Pre2025ApproachToEscalationLevels() As evtera.[lib].Configuration.escalation_level_list
    '# Going forward the community concept will be DEPRICATED so for now we just assume
    '# that all users in the group can see the escalation config of all other users.
    '# Even with alert categories (where now we deduce the re-escalation path
    With evtera.[lib].Configuration.site_settings.Fetch()
      ' Returns the escalation levels of the first permission enumerated for the group; only when
      ' the group has none does it use the default permission for that group id.
      For Each gcp In (.GroupCategoryPermissions.AvailableToGroup(_groupId)).Values
        Return gcp.EscalationLevels
      Next
    End With

    Return evtera.[lib].Configuration.group_category_permission.Default(_groupId).EscalationLevels

  End Function

  Private Function The2025AndBeyondApproachToEscalationLevels(escalationPathId As String) As evtera.[lib].Configuration.escalation_level_list
    ' Null and empty ids are rejected separately so the caller gets ArgumentNullException or
    ' ArgumentException respectively.
    If String.IsNullOrEmpty(escalationPathId) Then Throw If(escalationPathId Is Nothing, New ArgumentNullException(NameOf(escalationPathId)), New ArgumentException("The value cannot be an empty string.", NameOf(escalationPathId)))

    With evtera.[lib].Configuration.site_settings.Fetch()

      If (.EscalationPaths.ContainsKey(escalationPathId) = False) Then
        Throw New Exception(String.Format("Cannot find escalation_path with id=""{0}""", escalationPathId))
      Else
        Return .EscalationPaths(escalationPathId).Levels
      End If

    End With

  End Function

  ''' <summary>
  ''' Decision order: unknown group, no Whens, or a matching when without a path id all use the
  ''' pre-2025 levels; a group with Whens but none listing this alert's key throws; otherwise the
  ''' named escalation path's levels are returned.
  ''' </summary>
  Public Function EscalationLevelsFor(customAlert As evtera.[lib].Configuration.custom_alert) As evtera.[lib].Configuration.escalation_level_list

    If customAlert Is Nothing Then Throw New ArgumentNullException(NameOf(customAlert))

    With evtera.[lib].Configuration.site_settings.Fetch
      If Not .Groups.ContainsKey(_groupId) Then
        Return Pre2025ApproachToEscalationLevels()
      End If

      ' Does our group have a "when" for this type of alert?
      With .Groups(_groupId)
        If .Whens Is Nothing Then
          Return Pre2025ApproachToEscalationLevels()
        End If

        Dim w As evtera.[lib].Configuration.[when] = .Whens.FirstOrDefault(Function(x) x.Keys.Contains(customAlert.Key))
        If w Is Nothing Then
          Throw New Exception(String.Format("No config for alert type {0} for group {1}", customAlert.Key, _groupId))
        End If

        If String.IsNullOrEmpty(w.UseEscalationPathId) Then
          Return Pre2025ApproachToEscalationLevels()
        End If

        Return The2025AndBeyondApproachToEscalationLevels(w.UseEscalationPathId)

      End With ' group


    End With ' site settings

  End Function

  Private Sub DeduceDefaultLocation(forHostName As String)

    _safelyAssumed = False

    ' Retrieve the current Host configuration settings
    Dim competingSettings As evtera.[lib].Configuration.host = Nothing
    ' Load in the shared site location settings
    If evtera.[lib].Configuration.site_settings.Fetch.Hosts.ContainsKey(forHostName) Then
      ' Site settings take precedence: when the host is listed there, its clone becomes the
      ' candidate, tagged with Site provenance.
      competingSettings = evtera.[lib].Configuration.site_settings.Fetch.Hosts(forHostName).Clone
      competingSettings.Provenance = evtera.[lib].Misc.ConfigSettingProvenance.Site
    End If


    Dim candidateSettings As evtera.[lib].Configuration.host = Nothing
    If evtera.[lib].Configuration.station_settings.Fetch.Hosts.ContainsKey(forHostName) Then
      candidateSettings = evtera.[lib].Configuration.station_settings.Fetch.Hosts(forHostName)
      If competingSettings Is Nothing Then
        competingSettings = candidateSettings.Clone
        competingSettings.Provenance = evtera.[lib].Misc.ConfigSettingProvenance.Station
      Else
        ' When both sources list the host, the station contributes only the locations where the
        ' host was used; otherwise the station entry is cloned and tagged with Station provenance.
        competingSettings.SetLocationsWhereUsed(candidateSettings.AtLocations)
      End If
    End If

    If competingSettings Is Nothing Then
      ' A host found in neither source gets a bare configuration with just its name, leaving the
      ' location unset, so IsKnown and SafelyAssumed stay False.
      _host = New evtera.[lib].Configuration.host
      _host.Name = forHostName
    Else
      ' _host must be assigned before ChangeLocation, because ChangeLocationAndGroup reads
      ' _host.Name and may persist _host.
      _host = competingSettings

      ' The most recent location is restored before the Fixed check, which also needs a non-empty
      ' location name to set SafelyAssumed.
      If String.IsNullOrEmpty(competingSettings.MostRecentLocationName) = False Then
        ChangeLocation(competingSettings.MostRecentLocationName)
      End If

      ' Assume that if Portability Mode is set to "Fixed" of if the user gave us a -d* parameter
      ' then we can safely assume that this is the user's computer.
      If (_host.Portability = evtera.[lib].Misc.PortabilityModes.Fixed) AndAlso (String.IsNullOrEmpty(_locationName) = False) Then
        _safelyAssumed = True
      End If

    End If

  End Sub

  Public ReadOnly Property SafelyAssumed As Boolean
    Get
      Return (_safelyAssumed)
    End Get
  End Property

  Private Sub Initialise(rememberChangeOfLocation As Boolean, forHostName As String)
    ' A null name raises ArgumentNullException and an empty one raises ArgumentException, before
    ' any settings are read.
    If String.IsNullOrEmpty(forHostName) Then Throw If(forHostName Is Nothing, New ArgumentNullException(NameOf(forHostName)), New ArgumentException("The value cannot be an empty string.", NameOf(forHostName)))
    _persistChangeOfLocation = rememberChangeOfLocation
    ' The alert list starts as every site custom alert, so CustomAlertsICanRaise and IsReceiveOnly
    ' have a value even when no location is restored afterwards.
    With evtera.[lib].Configuration.site_settings.Fetch
      _customAlertsICanRaise = .customAlertsList
    End With

    DeduceDefaultLocation(forHostName)

  End Sub

  Public Sub New(rememberChangeOfLocation As Boolean)
    '# This constructor takes the forHostName from the config settings.
    Initialise(rememberChangeOfLocation, evtera.[lib].MySession.HostName)
  End Sub

  Public Sub New(rememberChangeOfLocation As Boolean, forHostName As String)
    Initialise(rememberChangeOfLocation, forHostName)
  End Sub

  Public Sub New(rememberChangeOfLocation As Boolean, forHostName As String, locationNameHint As String)

    ' The hint is applied after Initialise, so it overrides any restored most recent location and
    ' sets SafelyAssumed even when the host is not Fixed.
    Initialise(rememberChangeOfLocation, forHostName)

    If String.IsNullOrEmpty(locationNameHint) = False Then
      ChangeLocation(locationNameHint)
      ' Because we've been asked to change the location (perhaps from the -locations
      ' command line switch) we assume this is correct (the user's computer isn't
      ' a public computer like the one in the library).
      _safelyAssumed = True
    End If


  End Sub

End Class
