Option Strict On
Option Explicit On
Option Infer On

Imports System.Collections.Concurrent
Imports System.Xml
Imports System.Xml.XPath
Imports obrenix.lib

Namespace Configuration

    ''' <summary>
    ''' Which computers have lonegunmanbeta been installed onto?
    ''' These can be used to login with passwords which are locally stored in the registry.
    ''' <seealso cref="host_at_location"/>
    ''' </summary>
    ''' <remarks></remarks>
    Public Class host
        Inherits abstract_settings
        Implements IPersistableSettings


        ''' <summary>
        ''' Remembers where in the world this host has been known to be seen.
        ''' <seealso cref="host_at_location"/>
        ''' </summary>
        ''' <remarks></remarks>
        Private _atLocations As Dictionary(Of String, host_at_location) = New Dictionary(Of String, host_at_location)(StringComparer.CurrentCultureIgnoreCase)
        ''' <summary>
        ''' Keys are location names, compared case-insensitively under the current culture.
        ''' </summary>
        Public ReadOnly Property AtLocations() As Dictionary(Of String, host_at_location)
            Get
                Return _atLocations
            End Get
        End Property

        ''' <summary>
        ''' The location_names table allows us to state that hosts which belong to a global database
        ''' can be treated differently from those which are 'detached' from the global database.
        ''' 
        ''' This can have implications for e.g. the update mechanism, or seeking the latest version.
        ''' 
        ''' If we describe a location as 'canonical', then the presumption is that we only have
        ''' one host at the location...
        ''' 
        ''' This doesn't cope well with e.g. personal laptops which e.g. have an RFID reader
        ''' attached to them that really belongs to the location...
        ''' 
        ''' To do that, we need to be able to record the last time the host was seen at each location
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SetLocationsWhereUsed(ByVal source As Dictionary(Of String, host_at_location))
            ' Only locations this host already holds are updated. Names that exist only in source
            ' are not added.
            For Each kvp As KeyValuePair(Of String, host_at_location) In _atLocations
                Dim k As String = kvp.Key

                ' This lookup uses source's own comparer, which may differ from the
                ' case-insensitive one used here.
                If source.ContainsKey(k) Then
                    kvp.Value.LastSeen = source(k).LastSeen
                Else
                    ' A location missing from source is marked as never seen rather than removed.
                    kvp.Value.LastSeen = Date.MinValue
                End If
            Next
        End Sub

        Private _name As String
        ''' <summary>
        ''' The host's name.
        ''' This is used to look up various assets specific to this host, e.g. keys.
        ''' These assets may be stored in the system registry, as well as within evtera.xml
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    Throw New SettingMissingException(Me, "name")
                End If
                _name = value
            End Set
        End Property

        Private Const DEFAULT_PORTABILITY As Misc.PortabilityModes = Misc.PortabilityModes.Movable
        Private _portability As Misc.PortabilityModes = Misc.PortabilityModes.Movable
        ''' <summary>
        ''' Can this host move between location names?
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Portability() As Misc.PortabilityModes
            Get
                Return _portability
            End Get
            Set(ByVal value As Misc.PortabilityModes)
                _portability = value
            End Set
        End Property

        Private Const DEFAULT_LOCATION_NAME_USER_PERMISSIONS As Misc.LocationNamePermissions = Misc.LocationNamePermissions.All
        Private _locationNameUserPermissions As Misc.LocationNamePermissions = Misc.LocationNamePermissions.All
        ''' <summary>
        ''' Let users update any sensor to watch a location. This supports mobile phones which could
        ''' roam from place to place.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LocationNameUserPermissions() As Misc.LocationNamePermissions
            Get
                Return _locationNameUserPermissions
            End Get
            Set(ByVal value As Misc.LocationNamePermissions)
                _locationNameUserPermissions = value
            End Set
        End Property

        Private _provenance As Misc.ConfigSettingProvenance = Misc.ConfigSettingProvenance.Unknown
        ''' <summary>
        ''' Where did we get our configuration from?
        ''' e.g. Online, directly from evtera? Or from our trusted manager (if delegated)?
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Provenance() As Misc.ConfigSettingProvenance
            Get
                Return _provenance
            End Get
            Set(value As Misc.ConfigSettingProvenance)
                _provenance = value
            End Set
        End Property


        Public Sub Load(ByVal nav As XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then
                Throw New System.ArgumentNullException("nav")
            End If

            If nav.Name <> Me.GetType.Name Then
                Throw New Exception(String.Format("<{0}> element expected", Me.GetType.Name))
            End If

            ' Cleared first so a reload replaces the locations rather than merging with them.
            _atLocations.Clear()
            For Each location As host_at_location In FetchList(nav, GetType(host_at_location))
                ' Add throws if two entries share a location name, ignoring case.
                _atLocations.Add(location.LocationName, location)
            Next

            LocationNameUserPermissions = CType(FetchEnum(nav, "location_name_user_permissions", GetType(Misc.LocationNamePermissions), Misc.LocationNamePermissions.All, False), Misc.LocationNamePermissions)
            ' Provenance is neither loaded nor persisted. It exists only in memory and is carried
            ' over by Clone.
            Name = FetchString(nav, "name")
            Portability = CType(FetchEnum(nav, "portability", GetType(Misc.PortabilityModes), DEFAULT_PORTABILITY, False), Misc.PortabilityModes)
        End Sub

        Public Sub Persist(ByVal nav As XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then
                Throw New System.ArgumentNullException("nav")
            End If

            ' When there are no locations this is a zero-length array, so an empty list is
            ' written.
            Dim locations(_atLocations.Count - 1) As host_at_location
            _atLocations.Values.CopyTo(locations, 0)
            PutList(nav, GetType(host_at_location), locations)

            Put(nav, "location_name_user_permissions", LocationNameUserPermissions)
            Put(nav, "name", Me.Name)
            Put(nav, "portability", Me.Portability)
        End Sub

        ''' <summary>
        ''' Locations are cloned one by one, so changing LastSeen on the copy leaves the original
        ''' untouched.
        ''' </summary>
        Public Function Clone() As host
            Dim c As New host

            ' The Name setter rejects Nothing, so cloning a host that has no name throws
            ' SettingMissingException.
            c.Name = Me.Name
            c.Portability = Me.Portability
            c.LocationNameUserPermissions = Me.LocationNameUserPermissions
            c.Provenance = Me.Provenance

            For Each kvp As KeyValuePair(Of String, host_at_location) In Me.AtLocations
                c.AtLocations.Add(kvp.Key, kvp.Value.Clone())
            Next

            Return c
        End Function

        ''' <summary>
        ''' Find which of the locations we've been known to be at
        ''' most recently.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property MostRecentLocationName() As String
            Get
                ' Sorting a copy leaves the dictionary unaffected.
                Dim locations As List(Of host_at_location) = New List(Of host_at_location)(Me.AtLocations.Values)

                If locations.Count > 0 Then
                    ' Sorted newest first. Locations with equal LastSeen may come out in any
                    ' order.
                    locations.Sort(New host_at_location_compare_last_seen(False))
                    Return locations(0).LocationName
                Else
                    ' Nothing when the host has never been recorded at any location.
                    Return Nothing
                End If
            End Get
        End Property
        ''' <summary>
        ''' This function is for recording that the host was located in 'locationName' at 'lastSeen'
        ''' This is used e.g. to allow the use of smartphones which may roam through many jurisdictions
        ''' </summary>
        ''' <param name="locationName"></param>
        ''' <remarks></remarks>
        Public Sub RecordUseOfLocationName(ByVal locationName As String)
            ' An empty name is rejected as well, though it is still reported as
            ' ArgumentNullException.
            If String.IsNullOrEmpty(locationName) Then
                Throw New ArgumentNullException("locationName")
            End If

            Dim hostAtLocation As host_at_location

            ' The lookup ignores case, so "Office" and "office" update one entry, which keeps the
            ' first spelling.
            If Not Me.AtLocations.ContainsKey(locationName) Then
                hostAtLocation = New host_at_location
                hostAtLocation.LocationName = locationName
                Me.AtLocations.Add(locationName, hostAtLocation)
            Else
                hostAtLocation = Me.AtLocations.Item(locationName)
            End If

            'We are actually seen now!
            hostAtLocation.LastSeen = Date.Now
        End Sub

    End Class

End Namespace
