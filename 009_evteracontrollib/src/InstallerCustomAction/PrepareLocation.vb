Imports System.Diagnostics

Namespace InstallerCustomAction
''' <summary>
''' Installer custom action that turns the installer's location properties into a default location
''' in station_settings. It can also set this computer's portability mode.
''' </summary>
Public Class PrepareLocation

  Private Class PropertyName
    Public Const LocationName As String = "LOCATION"
    Public Const TelephoneNumber As String = "LOCATIONTELNUM"
    Public Const Latitude As String = "LOCATIONLAT"
    Public Const Longitude As String = "LOCATIONLONG"
    Public Const DoPrompt As String = "LOCATIONPROMPT"
  End Class

  Private Shared ReadOnly myTrace As TraceSource = New TraceSource(GetType(PrepareLocation).FullName)


  ''' <summary>
  ''' Errors are traced and swallowed here, so OnInstall still returns 0 when saving the location
  ''' fails.
  ''' </summary>
  Private Shared Sub SetDefaultLocation(inputLocation As evtera.[lib].Configuration.location)

    ' Set the default location into station_settings.
    ' Potentially merging with the detail of an existing entry.

    Try
      If inputLocation Is Nothing Then Throw New ArgumentNullException("inputLocation")
      Dim ss As evtera.[lib].Configuration.station_settings = evtera.[lib].Configuration.station_settings.Fetch
      ' A name already present is not added a second time; the installer's details are merged
      ' into the existing entry instead.
      If ss.Locations.ContainsKey(inputLocation.Name) Then
        ss.Locations(inputLocation.Name).Merge(inputLocation)
        myTrace.TraceInformation("Merged {0} with existing location of same name", inputLocation.Name)
      Else
        ss.Locations.Add(inputLocation.Name, inputLocation)
        myTrace.TraceInformation("Added new location")
      End If
      ' Persist runs before the controller is built, because the controller reads station_settings
      ' again when it changes to inputLocation.Name.
      ss.Persist()
      ss = Nothing
      ''#Otherwise the controller will raise a "location milestone deed" which we don't want as a result of the evtera.control.lib setup process
      Dim lc As New LocationController(True, My.Computer.Name, inputLocation.Name)
      myTrace.TraceInformation("Success")

    Catch ex As Exception
      myTrace.TraceEvent(TraceEventType.Error, 0, "SetDefaultLocation: {0}", ex.ToString())
    End Try

  End Sub


  ''' <summary>
  ''' Creates a host entry for hostName if station_settings has none, then sets only its
  ''' Portability. Errors are traced and swallowed.
  ''' </summary>
  Private Shared Sub SetHostPortability(hostName As String, portability As evtera.[lib].Misc.PortabilityModes)

    Try

      myTrace.TraceInformation("{0} {1}", hostName, portability.ToString)

      Dim ss As evtera.[lib].Configuration.station_settings = evtera.[lib].Configuration.station_settings.Fetch
      Dim hostConfig As evtera.[lib].Configuration.host = Nothing
      If ss.Hosts.ContainsKey(hostName) Then
        hostConfig = ss.Hosts(hostName)
      Else
        hostConfig = New evtera.[lib].Configuration.host
        hostConfig.Name = hostName
        ss.Hosts.Add(hostConfig.Name, hostConfig)
      End If
      hostConfig.Portability = portability
      ss.Persist()
      ss = Nothing
      myTrace.TraceInformation("Success")

    Catch ex As Exception
      myTrace.TraceEvent(TraceEventType.Error, 0, "SetHostPortability: {0}", ex)
    End Try

  End Sub


  ''' <summary>
  ''' Returns 0 to let the install continue and 1603 to fail it. Only an exception escaping the
  ''' steps below gives 1603; blank or unparsable properties are traced and skipped.
  ''' </summary>
  Public Shared Function OnInstall(strLocationName As String, strTelephoneNumber As String, strLat As String, strLong As String, strDoPrompt As String) As Integer

    ' When GBS is installed at customer site
    ' Reads MSI properties provided
    ' Sets location as default

    ' Properties read include:
    ' LOCATIONTELNUM		The default telephone number for this site
    ' LOCATIONLAT       The latitude of the site so we get the correct weather forecast
    ' LOCATIONLONG		The longitude of the site so we can get the correct weather forecast
    ' LOCATIONPROMPT		Prompt at start-up ? 0=Don't prompt users to set their host into portable mode


    Try

      myTrace.TraceInformation("Property {0}={1}", PropertyName.LocationName, strLocationName)
      myTrace.TraceInformation("Property {0}={1}", PropertyName.TelephoneNumber, strTelephoneNumber)
      myTrace.TraceInformation("Property {0}={1}", PropertyName.Latitude, strLat)
      myTrace.TraceInformation("Property {0}={1}", PropertyName.Longitude, strLong)
      myTrace.TraceInformation("Property {0}={1}", PropertyName.DoPrompt, strDoPrompt)


      ' Without a name nothing can be keyed, so the telephone, position and prompt properties are
      ' ignored as well.
      If String.IsNullOrEmpty(strLocationName) Then
        myTrace.TraceInformation("{0} property is blank so no further action", PropertyName.LocationName)
        Return 0 ' There is no LOCATION value specified so can't do anything.
      End If

      Dim l As New evtera.[lib].Configuration.location
      l.Name = strLocationName

      If String.IsNullOrEmpty(strTelephoneNumber) Then
        myTrace.TraceInformation("{0} property is blank so ignored", PropertyName.TelephoneNumber)

      Else
        l.TelephoneNumber = strTelephoneNumber

      End If

      ' A position needs both coordinates; a single one is dropped.
      If String.IsNullOrEmpty(strLat) OrElse String.IsNullOrEmpty(strLong) Then
        myTrace.TraceInformation("Either {0} or {1} property (or both) are blank so ignored", PropertyName.Latitude, PropertyName.Longitude)

      Else

        Dim errored As Boolean = False

        Dim lat As Double
        ' Parsed with the current culture, so the text must match the installing machine's number
        ' format.
        If Double.TryParse(strLat, lat) = False Then
          myTrace.TraceInformation("Unable to parse {0} property.  Not a valid number", PropertyName.Latitude)
          errored = True
        End If

        Dim lng As Double
        If Double.TryParse(strLong, lng) = False Then
          myTrace.TraceInformation("Unable to parse {0} property.  Not a valid number", PropertyName.Longitude)
          errored = True
        End If

        ' Both parses must succeed, otherwise Position is left unset.
        If errored = False Then
          Try
            l.Position = evtera.[lib].GeoCoding.LatAndLongAndZToSQLGeography(lat, lng, 0.0R)
          Catch ex As Exception
            myTrace.TraceInformation("Unable to convert {0}/{1} into a geographical position", strLat, strLong)
            errored = True
          End Try
        End If

        ' SRID is set to GPS only together with a successfully built position.
        If errored = False Then
          l.SRID = evtera.[lib].SpatialReferenceId.GPS
        End If

      End If

      ' Called even without telephone or position, so a bare name is still saved and becomes the
      ' current location.
      SetDefaultLocation(l)


      ' Boolean.TryParse accepts only True or False text, so values such as 0 or 1 are traced as
      ' unparsable and leave portability unchanged.
      If String.IsNullOrEmpty(strDoPrompt) Then
        myTrace.TraceInformation("{0} property is blank so ignored", PropertyName.DoPrompt)

      Else
        Dim b As Boolean
        If Boolean.TryParse(strDoPrompt, b) = False Then
          myTrace.TraceInformation("Unable to parse {0} property.  Must be either {1} or {2}", PropertyName.DoPrompt, Boolean.TrueString, Boolean.FalseString)

        Else
          ' True maps to Movable and False to Fixed; IIf returns Object, hence the CType.
          SetHostPortability(My.Computer.Name, CType(IIf(b, evtera.[lib].Misc.PortabilityModes.Movable, evtera.[lib].Misc.PortabilityModes.Fixed), evtera.[lib].Misc.PortabilityModes))

        End If

      End If

      Return 0 ' Success

    Catch ex As Exception
      myTrace.TraceEvent(TraceEventType.Error, 0, ex.ToString)
      Return 1603 ' Fatal error doing custom action
    End Try

  End Function

End Class
End Namespace
