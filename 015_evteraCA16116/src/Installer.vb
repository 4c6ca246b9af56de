' Runs as the setup's Install custom action. It reads the location and prompt parameters passed on
' the command line, logs each one, builds a location from them, and writes that location and this
' computer's portability mode into the station settings. Install gathers and checks the inputs,
' then hands the location to SetDefaultLocation and the parsed prompt flag to SetHostPortability.
' Each helper fetches the settings, changes one collection and persists them on its own. The
' helpers log and swallow their own exceptions, while an exception escaping Install is logged and
' rethrown; every step goes to the shared log in _log.
Imports System.ComponentModel
''' <summary>
''' Installer class used to implement the custom actions
''' </summary>
<RunInstaller(True)> Public Class Installer
    Inherits System.Configuration.Install.Installer

#Region "Installation logging"

    ''' <summary>
    ''' Created when the installer object is constructed, with its path taken from Constants; every
    ''' method in this class writes through this one log.
    ''' </summary>
    Private _log As New [lib].InstallationLog([lib].Constants.PathToInstallationLog())

#End Region

#Region "Set default location"

#Region "Constants for the inputs (from the command line to the setup.exe)"

    ''' <summary>
    ''' Each pair links a key read from Context.Parameters to a property name that is used only as a
    ''' label in the log lines.
    ''' </summary>
    Private Const LocationNameParameterName As String = "ln"
    Private Const LocationNamePropertyName As String = "LOCATION"

    Private Const TelephoneNumberParameterName As String = "tn"
    Private Const TelephoneNumberPropertyName As String = "LOCATIONTELNUM"

    Private Const LocationLatitudeParameterName As String = "lat"
    Private Const LocationLatitudePropertyName As String = "LOCATIONLAT"

    Private Const LocationLongitudeParameterName As String = "long"
    Private Const LocationLongitudePropertyName As String = "LOCATIONLONG"

    Private Const DoPromptParameterName As String = "lp"
    Private Const DoPromptPropertyName As String = "LOCATIONPROMPT"

#End Region

    ''' <summary>
    ''' Merges the location into an existing one of the same name or adds it as new, persists, then
    ''' builds a LocationController for this computer. Any failure is logged and not rethrown, so
    ''' Install carries on.
    ''' </summary>
    Private Sub SetDefaultLocation(inputLocation As [lib].Configuration.location)
        Try
            If inputLocation Is Nothing Then Throw New ArgumentNullException("inputLocation")

            Dim StationSettings As [lib].Configuration.station_settings = [lib].Configuration.station_settings.Fetch()
            ' Locations is keyed by location name, so a second install with the same name updates
            ' the stored entry rather than adding a duplicate.
            If StationSettings.Locations.ContainsKey(inputLocation.Name) Then
                ' Merge copies only the fields that are set, so a rerun with fewer parameters
                ' keeps earlier values such as the telephone number or position.
                LocationMerger.Merge(into:=StationSettings.Locations(inputLocation.Name), from:=inputLocation)
                _log.WriteLine(String.Format("{0}.Install: Merged {1} with existing location of same name", Me.GetType().FullName, inputLocation.Name))
            Else
                StationSettings.Locations.Add(inputLocation.Name, inputLocation)
                _log.WriteLine(String.Format("{0}.Install: Added new location", Me.GetType().FullName))
            End If
            ' Persisting here means the saved settings already hold the location before the
            ' controller below is constructed.
            StationSettings.Persist()
            StationSettings = Nothing

            ' Constructed with True, this computer's name and the location name; any exception it
            ' throws is caught below and only logged.
            Dim LC As New control.lib.LocationController(True, My.Computer.Name, inputLocation.Name)

            _log.WriteLine(String.Format("{0}.SetDefaultLocation: Success", Me.GetType.FullName))
        Catch ex As Exception
            _log.WriteLine(String.Format("{0}.SetDefaultLocation: {1}", Me.GetType.FullName, ex))
        End Try
    End Sub

#End Region

#Region "Host Portability"

    ''' <summary>
    ''' Finds the host record by name, creating and registering it if absent, sets its portability
    ''' and persists; errors are logged and swallowed.
    ''' </summary>
    Private Sub SetHostPortability(hostName As String, portability As [lib].Misc.PortabilityModes)
        Try
            _log.WriteLine(String.Format("{0}.SetHostPortability: {1} {2}", Me.GetType.FullName, hostName, portability.ToString()))

            Dim StationSettings As [lib].Configuration.station_settings = [lib].Configuration.station_settings.Fetch()
            Dim Host As [lib].Configuration.host = Nothing
            If StationSettings.Hosts.ContainsKey(hostName) Then
                Host = StationSettings.Hosts(hostName)
            Else
                ' A new host gets only its name here and its portability below.
                Host = New [lib].Configuration.host()
                Host.Name = hostName
                StationSettings.Hosts.Add(Host.Name, Host)
            End If
            Host.Portability = portability
            StationSettings.Persist()
            StationSettings = Nothing

            _log.WriteLine(String.Format("{0}.SetHostPortability: Success", Me.GetType.FullName))
        Catch ex As Exception
            _log.WriteLine(String.Format("{0}.SetHostPortability: {1}", Me.GetType.FullName, ex))
        End Try
    End Sub

#End Region

#Region "Install"

    ''' <summary>
    ''' Implement the custom action Install only currently
    ''' </summary>
    Public Sub New()

        ' This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Implement the custom action Install.
    ''' And log whatever is done
    ''' </summary>
    Public Overrides Sub Install(stateSaver As IDictionary)
        ' The base Install runs first; if it throws, nothing in this method is logged.
        MyBase.Install(stateSaver)
        Try
            _log.WriteLine(String.Format("{0}.Install: version={1}", Me.GetType().FullName, VersionInfo.MyFileVersion))

            ' Absent parameters stay as empty strings, so the later checks treat a missing
            ' parameter and a blank one alike.
            Dim ln As String = String.Empty
            Dim tn As String = String.Empty
            Dim lat As String = String.Empty
            Dim [long] As String = String.Empty
            Dim lp As String = String.Empty
            If Context.Parameters.ContainsKey(LocationNameParameterName) Then ln = Context.Parameters.Item(LocationNameParameterName)
            If Context.Parameters.ContainsKey(TelephoneNumberParameterName) Then tn = Context.Parameters.Item(TelephoneNumberParameterName)
            If Context.Parameters.ContainsKey(LocationLatitudeParameterName) Then lat = Context.Parameters.Item(LocationLatitudeParameterName)
            If Context.Parameters.ContainsKey(LocationLongitudeParameterName) Then [long] = Context.Parameters.Item(LocationLongitudeParameterName)
            If Context.Parameters.ContainsKey(DoPromptParameterName) Then lp = Context.Parameters.Item(DoPromptParameterName)
            'to prevent the "|" from appearing in the command line
            ln = ln.Trim(" "c, "|"c)
            ' Trimming removes spaces and pipes from the ends only, e.g. "|Main Office |" becomes
            ' "Main Office"; lat, long and lp are not trimmed here.
            tn = tn.Trim(" "c, "|"c)
            _log.WriteLine(String.Format("{0}.Install: property {1}={2}", Me.GetType().FullName, LocationNamePropertyName, ln))
            _log.WriteLine(String.Format("{0}.Install: property {1}={2}", Me.GetType().FullName, TelephoneNumberPropertyName, tn))
            _log.WriteLine(String.Format("{0}.Install: property {1}={2}", Me.GetType().FullName, LocationLatitudePropertyName, lat))
            _log.WriteLine(String.Format("{0}.Install: property {1}={2}", Me.GetType().FullName, LocationLongitudePropertyName, [long]))
            _log.WriteLine(String.Format("{0}.Install: property {1}={2}", Me.GetType().FullName, DoPromptPropertyName, lp))

            ' Without a name nothing further runs, so the telephone, coordinate and prompt
            ' parameters are all ignored as well.
            If String.IsNullOrEmpty(ln) Then
                _log.WriteLine(String.Format("{0}.Install: {1} property is blank so no further action", Me.GetType().FullName, LocationNamePropertyName))
                Exit Sub
            End If

            '*** Get a new location object 
            Dim NewLocation As New [lib].Configuration.location()
            NewLocation.Name = ln

            If String.IsNullOrEmpty(tn) Then
                _log.WriteLine(String.Format("{0}.Install: {1} property is blank so ignored", Me.GetType().FullName, TelephoneNumberPropertyName))
            Else
                NewLocation.TelephoneNumber = tn
            End If

            ' Coordinates are used only as a pair; if either is blank, Position and SRID are left
            ' as the new location has them.
            If String.IsNullOrEmpty(lat) OrElse String.IsNullOrEmpty([long]) Then
                _log.WriteLine(String.Format("{0}.Install: Either {1} or {2} property (or both) are blank so ignored", Me.GetType().FullName, LocationLatitudePropertyName, LocationLongitudePropertyName))
            Else
                Dim ParseError As Boolean = False
                Dim latVal As Double
                ' Both values are parsed before giving up so each failure is logged;
                ' Double.TryParse follows the current culture, so "51.5" can fail where the
                ' decimal separator is a comma.
                If Not Double.TryParse(lat, latVal) Then
                    _log.WriteLine(String.Format("{0}.Install: Unable to parse {1} property.  Not a valid number", Me.GetType().FullName, LocationLatitudePropertyName))
                    ParseError = True
                End If
                Dim longVal As Double
                If Not Double.TryParse([long], longVal) Then
                    _log.WriteLine(String.Format("{0}.Install: Unable to parse {1} property.  Not a valid number", Me.GetType().FullName, LocationLongitudePropertyName))
                    ParseError = True
                End If

                If Not ParseError Then
                    ' A conversion failure is logged and only skips the position and SRID; it does
                    ' not stop the install.
                    Try
                        NewLocation.Position = evtera.lib.GeoCoding.LatAndLongAndZToSQLGeography(latVal, 'WGS84 lat & long
                                                                                               longVal,
                                                                                               0.0)
                    Catch ex As Exception
                        _log.WriteLine(String.Format("{0}.Install: Unable to convert {1}/{2} into a geographical position", Me.GetType().FullName, lat, [long]))
                        ParseError = True
                    End Try
                End If
                If Not ParseError Then
                    ' The SRID is set only when Position was set, so a location never gets the GPS
                    ' reference without a position from this path.
                    NewLocation.SRID = [lib].SpatialReferenceId.GPS()
                End If
            End If

            ' Called even when only the name is known; because the helper swallows its errors,
            ' Install still goes on to the prompt setting.
            SetDefaultLocation(inputLocation:=NewLocation)

            If String.IsNullOrEmpty(lp) Then
                _log.WriteLine(String.Format("{0}.Install: {1} property is blank so ignored", Me.GetType().FullName, DoPromptPropertyName))
            Else
                Dim DoPromptVal As Boolean
                ' Boolean.TryParse accepts "True" or "False" in any case; values such as "1" or
                ' "yes" fail, and the host's portability is then left unchanged.
                If Not Boolean.TryParse(lp, DoPromptVal) Then
                    _log.WriteLine(String.Format("{0}.Install: Unable to parse {1} property.  Must be either {2} or {3}", Me.GetType().FullName, DoPromptPropertyName, Boolean.TrueString, Boolean.FalseString))
                Else
                    ' True gives Fixed (DatabaseLocationLocked) and False gives Movable (FullyPortable).
                    SetHostPortability(hostName:=My.Computer.Name,
                                       portability:=IIf(DoPromptVal, [lib].Misc.PortabilityModes.Fixed, [lib].Misc.PortabilityModes.Movable))
                End If
            End If

            _log.WriteLine(String.Format("{0}.Install: Success", Me.GetType().FullName))
        Catch ex As Exception
            ' The exception is logged with its details and then rethrown, so the setup sees the
            ' custom action fail.
            _log.WriteLine(String.Format("{0}.Install: Unhandled exception: {1}", Me.GetType().FullName, ex))
            Throw
        End Try
    End Sub
#End Region

End Class
