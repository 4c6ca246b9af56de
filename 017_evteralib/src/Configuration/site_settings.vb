' Holds the site-wide configuration kept in site.xml under the application data folder. It covers
' the bridge endpoints, timing periods, ports and UDP repeat behaviour, plus keyed collections of
' groups, hosts, locations, subnets, escalation paths, group permissions and custom alerts. Each
' scalar has default, minimum and maximum constants, and its property setter range-checks through
' ValidateBetween. Load reads a site_settings element through an XPath navigator and assigns
' through those setters, so values from the file get the same checks, and falls back to the
' defaults for absent names. Persist writes the same names back from the fields. Fetch lazily
' builds, loads and caches a shared instance and rebuilds it after ForceRefresh, while FromXML and
' FetchWhenFileExists build instances from a string, a reader or the file.
Imports GMap.NET.MapProviders
Imports obrenix

Namespace Configuration

  ''' <summary>
  ''' Collection properties hand out the live dictionaries and lists held in fields, so entries a
  ''' caller adds or removes are exactly what the next Persist writes. Load clears and refills those
  ''' same objects rather than replacing them, so references taken before a Load stay attached to
  ''' this instance and see the new contents.
  ''' </summary>
  Public Class site_settings
    Inherits abstract_settings_file

    '------------------------------------------------------------------------------------------------------------
    ' One of two default values defined. Should be the bridge
    ' instance that is closest to you, geographically.
    '
    Private _alternateBridge As Uri = DEFAULT_ALTERNATE_BRIDGE()
    ''' <summary>
    ''' Builds a bridge endpoint from a subdomain, using scheme ircs, a host formed from the
    ''' subdomain plus the fixed .ircbridge.example suffix, and port 443. For example, "euw1-1"
    ''' yields a Uri whose Host is euw1-1.ircbridge.example and whose Port is 443. It is Shared
    ''' because it uses no instance state.
    ''' </summary>
    Private Shared Function IRCBridgeServer(subdomain As String) As Uri
      Dim builder As New UriBuilder
      builder.Scheme = "ircs"
      builder.Host = subdomain & ".ircbridge.example"
      ' The port is set explicitly, so the result is fixed at 443 whatever the builder would
      ' otherwise pick for this scheme.
      builder.Port = 443
      Return builder.Uri
    End Function
    ''' <summary>
    ''' The defaults come from functions rather than shared fields, so each caller, whether a field
    ''' initialiser or a fallback in Load, gets its own newly built Uri.
    ''' </summary>
    Private Shared Function DEFAULT_PRIMARY_BRIDGE() As Uri
      Return IRCBridgeServer("euw1-1")
    End Function
    ''' <summary>
    ''' Differs from the primary default only in its subdomain, so the two defaults name separate
    ''' bridge instances.
    ''' </summary>
    Private Shared Function DEFAULT_ALTERNATE_BRIDGE() As Uri
      Return IRCBridgeServer("euw1-2")
    End Function

    ''' <summary>
    ''' The setter does no validation, so any Uri, Nothing included, is stored and later written by
    ''' Persist as given. Load sets this through FetchURI with UriKind.Absolute and falls back to
    ''' DEFAULT_ALTERNATE_BRIDGE().
    ''' </summary>
    Public Property AlternateBridge As Uri
      Set (value As Uri)
        _alternateBridge = value
      End Set
      Get
        Return _alternateBridge
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const MIN_ATTEMPTS_AT_SELF_CORRECTION_BEFORE_FULL_RESTART = 0
    ''' <summary>
    ''' -1 lies below the minimum of 0, and the setter exempts exactly this value from the range
    ''' check. The default therefore survives assignment as well as a Persist and Load round trip.
    ''' </summary>
    Private Const DEFAULT_ATTEMPTS_AT_SELF_CORRECTION_BEFORE_FULL_RESTART = -1
    Private Const MAX_ATTEMPTS_AT_SELF_CORRECTION_BEFORE_FULL_RESTART = 1000

    Private _AttemptsAtSelfCorrectionBeforeFullRestart As Integer = DEFAULT_ATTEMPTS_AT_SELF_CORRECTION_BEFORE_FULL_RESTART

    Public Property AttemptsAtSelfCorrectionBeforeFullRestart As Integer
      Set (value As Integer)
        ' Worked cases: -1 is stored without calling ValidateBetween. 0 and 1000 pass the range
        ' check. -2 and 1001 go to ValidateBetween with the bounds 0 and 1000. Because Persist
        ' writes the raw field and Load assigns through this setter, a stored -1 reads back
        ' unchanged.
        If (value = DEFAULT_ATTEMPTS_AT_SELF_CORRECTION_BEFORE_FULL_RESTART) Then
          ' okay ...
        Else
          ValidateBetween("attempts_at_self_correction_before_full_restart", value, MIN_ATTEMPTS_AT_SELF_CORRECTION_BEFORE_FULL_RESTART, MAX_ATTEMPTS_AT_SELF_CORRECTION_BEFORE_FULL_RESTART)
        End If
        ' The assignment comes after the check, so a value that ValidateBetween rejects by
        ' throwing never reaches the field.
        _AttemptsAtSelfCorrectionBeforeFullRestart = value
      End Set
      Get
        Return _AttemptsAtSelfCorrectionBeforeFullRestart
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    ' Settings for the bridge
    '
    Private _bridge As bridge = bridge.Default()

    ''' <summary>
    ''' Although the initialiser uses bridge.Default(), Load sets the backing field to Nothing when
    ''' the file has no bridge element, so this can return Nothing. In that case Persist writes no
    ''' bridge element either, so an absent element stays absent across saves.
    ''' </summary>
    Public ReadOnly Property Bridge As bridge
      Get
        Return _bridge
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    ' Defines paths for escalating up from group to group.
    '
    Private _escalationPaths As New escalation_path_list

    ''' <summary>
    ''' Returns the live list. Load fills it keyed by each escalation_path's Id, and
    ''' PostLoadValidation looks up each group when-entry's UseEscalationPathId among those keys.
    ''' </summary>
    Public ReadOnly Property EscalationPaths As escalation_path_list
      Get
        Return _escalationPaths
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private _groups As New Dictionary(Of Integer, group)

    ''' <summary>
    ''' Keyed by group Id. Load fills it with Dictionary.Add, so two group entries with the same Id
    ''' make Load throw an ArgumentException.
    ''' </summary>
    Public ReadOnly Property Groups As Dictionary(Of Integer, group)
      Get
        Return _groups
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    ' Wherein are stored permissions that are assigned to entire groups.
    '
    Private _groupCategoryPermissions As New group_category_permission_list
    ''' <summary>
    ''' Unlike the other collections, this one can be replaced through its setter. Load clears and
    ''' refills whichever object is current, keying each entry by a GroupIdCategoryNamePair built
    ''' from its GroupId and CategoryName.
    ''' </summary>
    Public Property GroupCategoryPermissions As group_category_permission_list
      Set (value As group_category_permission_list)
        _groupCategoryPermissions = value
      End Set
      Get
        Return _groupCategoryPermissions
      End Get
    End Property

    ''' <summary>
    ''' Host names are compared with CurrentCultureIgnoreCase, so "Alpha" and "ALPHA" are the same
    ''' key. Load adds hosts with Dictionary.Add, so two hosts whose names differ only in case make
    ''' it throw.
    ''' </summary>
    Private _hosts As New Dictionary(Of String, host)(StringComparer.CurrentCultureIgnoreCase)

    Public ReadOnly Property Hosts As Dictionary(Of String, host)
      Get
        Return _hosts
      End Get
    End Property

    ''' <summary>
    ''' Calling home is off only when PeriodBeforeFirstCallHome is exactly 0, the one value outside
    ''' its range that its setter admits. With the default of 5000, this returns True.
    ''' </summary>
    Public ReadOnly Property CallingHomeEnabled As Boolean
      Get
        Return _PeriodBeforeFirstCallHome <> 0
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    ' Determines how long instances talking to each other will wait between steps in the protocol
    ' before they give up waiting and consider the transaction lost.
    '
    Private Const MIN_IPM_CONNECTION_TIMEOUT_MSECS = 500
    ''' <summary>
    ''' Public, unlike its MIN and MAX partners, so code outside the class can use the default
    ''' without an instance.
    ''' </summary>
    Public Const DEFAULT_IPM_CONNECTION_TIMEOUT_MSECS = 5000
    Private Const MAX_IPM_CONNECTION_TIMEOUT_MSECS = 30000

    Private _IPMConnectionTimeoutMSecs As Integer = DEFAULT_IPM_CONNECTION_TIMEOUT_MSECS

    ''' <summary>
    ''' Accepts 500 to 30000 with a default of 5000, and it has no sentinel. For example, 499 and
    ''' 30001 both go to ValidateBetween and are rejected there. Load falls back to the default when
    ''' the file lacks ipm_connection_timeout_msecs.
    ''' </summary>
    Public Property IPMConnectionTimeoutMSecs As Integer
      Set (value As Integer)
        ValidateBetween("ipm_connection_timeout_msecs", value, MIN_IPM_CONNECTION_TIMEOUT_MSECS, MAX_IPM_CONNECTION_TIMEOUT_MSECS)
        _IPMConnectionTimeoutMSecs = value
      End Set
      Get
        Return _IPMConnectionTimeoutMSecs
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    ' The metadata of the latest release of this software as known at the time when the metadata was last checked for
    ' (any time the <LatestReleaseCheckForUpgradeCommand> command is dispatched). This is class release, but updated
    ' constantly, whereas the XML file data/build/EVTERA_Installer_Config.xml represents the installed, current version.
    '
    Private _latest_release As release

    ''' <summary>
    ''' Can be Nothing. Load sets it to Nothing when there is no latest_release element, and Persist
    ''' then writes no element, so callers must check before use.
    ''' </summary>
    Public Property LatestRelease As release
      Set (value As release)
        _latest_release = value
      End Set
      Get
        Return _latest_release
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    ' Stores the last known position of this client.
    '
    ' <LastKnownLocation name="blob#" latitude="" longitude=""/>
    '
    Private _locations As New Dictionary(Of String, location)(StringComparer.CurrentCultureIgnoreCase)

    ''' <summary>
    ''' Keyed by location Name with a current-culture, case-insensitive comparer, like Hosts. Names
    ''' that differ only in case collide, and Load's Add throws on the second one.
    ''' </summary>
    Public ReadOnly Property Locations As Dictionary(Of String, location)
      Get
        Return _locations
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    ' Corresponds to the location sensor installed (if any).
    '
    Private _locationSense As New location_sense

    ''' <summary>
    ''' When the location_sense element is missing, Load uses location_sense.Default() rather than
    ''' Nothing, unlike bridge and latest_release. Persist skips the element only if the field holds
    ''' Nothing.
    ''' </summary>
    Public Property LocationSense As location_sense
      Set (value As location_sense)
        _locationSense = value
      End Set
      Get
        Return _locationSense
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------

    Private _mapProvider As Type = GetType(OpenStreetMapProvider)
    ''' <summary>
    ''' Stores a Type rather than a provider object. MapProviderInstance turns it into one of the
    ''' registered provider instances.
    ''' </summary>
    Public Property MapProvider As Type
      Set (value As Type)
        ' IsSubclassOf is strict, so GMapProvider itself is rejected along with unrelated types,
        ' while the default OpenStreetMapProvider passes. Load assigns through this setter, so a
        ' map_provider naming an unsuitable type makes Load throw SettingOutOfRangeException.
        If Not value.IsSubclassOf(GetType(GMapProvider)) Then
          ' The exception carries the setting name, the rejected type's full name and a
          ' description of the accepted types.
          Throw New SettingOutOfRangeException(Me, "map_provider", value.FullName, String.Format("A type that inherits from {0}", GetType(GMapProvider).FullName))
        End If
        _mapProvider = value
      End Set
      Get
        Return _mapProvider
      End Get
    End Property

    ''' <summary>
    ''' Does a linear scan over the providers registered in GMapProviders.List, comparing exact
    ''' runtime types, so a subclass of the stored type does not match. Returns Nothing when no
    ''' registered provider has that type, so callers must handle Nothing. Each read scans again,
    ''' because nothing is cached.
    ''' </summary>
    Public ReadOnly Property MapProviderInstance As GMapProvider
      Get
        For Each provider As GMapProvider In GMapProviders.List
          ' Is compares the two Type objects by reference, which for runtime types amounts to type
          ' identity.
          If _mapProvider Is provider.GetType() Then
            Return provider
          End If
        Next
        ' Reached only when the loop found no provider of the stored type.
        Return Nothing
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    ' The program that I use to upgrade this software to a newer version, if one is available.
    '
    ' The msiexec binary is called (located in /%SystemRoot%/System32).
    '
    Private Const DEFAULT_UPGRADE_AGENT_MSIEXEC_COMMAND_LINE As String = "/i ""{msifilename}"" /lv* ""%temp%\evtera3upgrade.txt"""
    ''' <summary>
    ''' The string holds a literal {msifilename} token and %temp%, and neither is substituted in
    ''' this class. /lv* asks msiexec for a verbose log, here evtera3upgrade.txt in the temp
    ''' folder.
    ''' </summary>
    Private _UpgradeAgentMsiExecCommandLine As String = DEFAULT_UPGRADE_AGENT_MSIEXEC_COMMAND_LINE

    ''' <summary>
    ''' The setter stores any string, Nothing included, and does not check for the {msifilename}
    ''' token. Load falls back to DEFAULT_UPGRADE_AGENT_MSIEXEC_COMMAND_LINE when the file has no
    ''' value.
    ''' </summary>
    Public Property UpgradeAgentMsiExecCommandLine As String
      Set (value As String)
        _UpgradeAgentMsiExecCommandLine = value
      End Set
      Get
        Return _UpgradeAgentMsiExecCommandLine
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------------------------------------------------
    '
    Private _name As String = Nothing
    ''' <summary>
    ''' Starts as Nothing, and Load passes Nothing as the fallback for a missing name, so an absent
    ''' name stays Nothing rather than becoming an empty string.
    ''' </summary>
    Public Property Name As String
      Set (value As String)
        _name = value
      End Set
      Get
        Return _name
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------------------------------------------------
    '
    Public Const DEFAULT_NETWORK_SELECTION_STRATEGY As Misc.NetworkSelectionStrategies = Misc.NetworkSelectionStrategies.FirstUsableIPv4
    Private _networkSelectionStrategy As Misc.NetworkSelectionStrategies = DEFAULT_NETWORK_SELECTION_STRATEGY
    ''' <summary>
    ''' No range check is made, so any value of the enum type, including an undefined numeric one,
    ''' is stored. Load's fallback is FirstUsableIPv4, the same value as
    ''' DEFAULT_NETWORK_SELECTION_STRATEGY.
    ''' </summary>
    Public Property NetworkSelectionStrategy As Misc.NetworkSelectionStrategies
      Set (value As Misc.NetworkSelectionStrategies)
        _networkSelectionStrategy = value
      End Set
      Get
        Return _networkSelectionStrategy
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    ' Determines how soon before a licence expires, the user is required to metaconfig it, or if they are not
    ' using metaconfig, enter the new licence manually.
    '
    Private Const MIN_DAYS_BEFORE_LICENCE_EXPIRY_TO_SHOW_NOTIFICATION As Byte = 0
    ''' <summary>
    ''' 0 and 255 are the limits of Byte itself, so ValidateBetween accepts every value this
    ''' property can hold. The default is 7.
    ''' </summary>
    Private Const DEFAULT_DAYS_BEFORE_LICENCE_EXPIRY_TO_SHOW_NOTIFICATION As Byte = 7
    Private Const MAX_DAYS_BEFORE_LICENCE_EXPIRY_TO_SHOW_NOTIFICATION As Byte = 255

    Private _daysBeforeLicenceExpiryToShowNotification As Byte = DEFAULT_DAYS_BEFORE_LICENCE_EXPIRY_TO_SHOW_NOTIFICATION

    Public Property DaysBeforeLicenceExpiryToShowNotification As Byte
      Set (value As Byte)
        ValidateBetween("days_before_licence_expiry_to_show_notification", value, MIN_DAYS_BEFORE_LICENCE_EXPIRY_TO_SHOW_NOTIFICATION, MAX_DAYS_BEFORE_LICENCE_EXPIRY_TO_SHOW_NOTIFICATION)
        _daysBeforeLicenceExpiryToShowNotification = value
      End Set
      Get
        Return _daysBeforeLicenceExpiryToShowNotification
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const MIN_PERIOD_AFTER_CHANGE_BEFORE_CALL_HOME = 1000
    ''' <summary>
    ''' Accepts 1000 to 3600000 with a default of 5000. Read as milliseconds, the upper bound is one
    ''' hour.
    ''' </summary>
    Private Const DEFAULT_PERIOD_AFTER_CHANGE_BEFORE_CALL_HOME = 5000
    Private Const MAX_PERIOD_AFTER_CHANGE_BEFORE_CALL_HOME = 3600000

    Private _PeriodAfterChangeBeforeCallHome As Integer = DEFAULT_PERIOD_AFTER_CHANGE_BEFORE_CALL_HOME

    Public Property PeriodAfterChangeBeforeCallHome As Integer
      Set (value As Integer)
        ValidateBetween("period_after_change_before_call_home", value, MIN_PERIOD_AFTER_CHANGE_BEFORE_CALL_HOME, MAX_PERIOD_AFTER_CHANGE_BEFORE_CALL_HOME)
        _PeriodAfterChangeBeforeCallHome = value
      End Set
      Get
        Return _PeriodAfterChangeBeforeCallHome
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const MIN_PERIOD_AFTER_WHICH_HOT_KEY_PRESS_COUNT_IS_RESET = 100
    ''' <summary>
    ''' Default 2000, bounded to 100 to 30000. TimesToPressHotKeyBeforeButtonIsTriggered holds the
    ''' companion press count.
    ''' </summary>
    Private Const DEFAULT_PERIOD_AFTER_WHICH_HOT_KEY_PRESS_COUNT_IS_RESET = 2000
    Private Const MAX_PERIOD_AFTER_WHICH_HOT_KEY_PRESS_COUNT_IS_RESET = 30000

    Private _PeriodAfterWhichHotKeyPressCountIsReset As Integer = DEFAULT_PERIOD_AFTER_WHICH_HOT_KEY_PRESS_COUNT_IS_RESET

    Public Property PeriodAfterWhichHotKeyPressCountIsReset As Integer
      Set (value As Integer)
        ValidateBetween("period_after_which_hot_key_press_count_is_reset", value, MIN_PERIOD_AFTER_WHICH_HOT_KEY_PRESS_COUNT_IS_RESET, MAX_PERIOD_AFTER_WHICH_HOT_KEY_PRESS_COUNT_IS_RESET)
        _PeriodAfterWhichHotKeyPressCountIsReset = value
      End Set
      Get
        Return _PeriodAfterWhichHotKeyPressCountIsReset
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const MIN_PERIOD_ALLOWED_TO_BE_ISOLATED_BEFORE_CORRECTION = 45000
    ''' <summary>
    ''' Uses the same sentinel pattern as AttemptsAtSelfCorrectionBeforeFullRestart: -1 is below the
    ''' 45000 minimum yet accepted by the setter. Read as milliseconds, the maximum of 10800000 is
    ''' three hours.
    ''' </summary>
    Private Const DEFAULT_PERIOD_ALLOWED_TO_BE_ISOLATED_BEFORE_CORRECTION = -1
    Private Const MAX_PERIOD_ALLOWED_TO_BE_ISOLATED_BEFORE_CORRECTION = 10800000

    Private _PeriodAllowedToBeIsolatedBeforeCorrection As Integer = DEFAULT_PERIOD_ALLOWED_TO_BE_ISOLATED_BEFORE_CORRECTION

    Public Property PeriodAllowedToBeIsolatedBeforeCorrection As Integer
      Set (value As Integer)
        ' Worked cases: -1 is stored directly. 44999 and 10800001 reach ValidateBetween with the
        ' bounds 45000 and 10800000 and are rejected there. 45000 passes.
        If (value = DEFAULT_PERIOD_ALLOWED_TO_BE_ISOLATED_BEFORE_CORRECTION) Then
          ' okay ...
        Else
          ValidateBetween("period_allowed_to_be_isolated_before_correction", value, MIN_PERIOD_ALLOWED_TO_BE_ISOLATED_BEFORE_CORRECTION, MAX_PERIOD_ALLOWED_TO_BE_ISOLATED_BEFORE_CORRECTION)
        End If
        _PeriodAllowedToBeIsolatedBeforeCorrection = value
      End Set
      Get
        Return _PeriodAllowedToBeIsolatedBeforeCorrection
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const MIN_PERIOD_BEFORE_FIRST_CALL_HOME = 5000
    ''' <summary>
    ''' The default equals the minimum, so the starting delay is also the smallest non-zero delay
    ''' allowed.
    ''' </summary>
    Private Const DEFAULT_PERIOD_BEFORE_FIRST_CALL_HOME = 5000
    Private Const MAX_PERIOD_BEFORE_FIRST_CALL_HOME = 10800000

    Private _PeriodBeforeFirstCallHome As Integer = DEFAULT_PERIOD_BEFORE_FIRST_CALL_HOME

    Public Property PeriodBeforeFirstCallHome As Integer
      Set (value As Integer)
        ' Checks the range itself instead of calling ValidateBetween, so that 0 can be admitted
        ' alongside 5000 to 10800000. Worked cases: 0 is stored and turns CallingHomeEnabled off.
        ' 4999 throws. 5000 and 10800000 are stored. 10800001 throws.
        If value = 0 OrElse (value >= MIN_PERIOD_BEFORE_FIRST_CALL_HOME AndAlso value <= MAX_PERIOD_BEFORE_FIRST_CALL_HOME) Then
          _PeriodBeforeFirstCallHome = value
        Else
          ' The range text is built from the constants, so with the current values it reads "0 or
          ' 5000..10800000".
          Throw New SettingOutOfRangeException(Me, "period_before_first_call_home", CStr(value), String.Format("0 or {0}..{1}", MIN_PERIOD_BEFORE_FIRST_CALL_HOME, MAX_PERIOD_BEFORE_FIRST_CALL_HOME))
        End If
      End Set
      Get
        Return _PeriodBeforeFirstCallHome
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const MIN_PERIOD_BEFORE_REPEATING_AVAILABLE_RESPONDERS_TO_BRIDGE = 1000
    ''' <summary>
    ''' Read as milliseconds, the default of 300000 is five minutes and the upper bound of 86400000
    ''' is one day.
    ''' </summary>
    Private Const DEFAULT_PERIOD_BEFORE_REPEATING_AVAILABLE_RESPONDERS_TO_BRIDGE = 300000
    Private Const MAX_PERIOD_BEFORE_REPEATING_AVAILABLE_RESPONDERS_TO_BRIDGE = 86400000

    Private _PeriodBeforeRepeatingAvailableRespondersToBridge As Integer = DEFAULT_PERIOD_BEFORE_REPEATING_AVAILABLE_RESPONDERS_TO_BRIDGE

    Public Property PeriodBeforeRepeatingAvailableRespondersToBridge As Integer
      Set (value As Integer)
        ' 0 bypasses the range check, so the accepted set is 0 plus 1000 to 86400000, and 500 is
        ' rejected. The class attaches no behaviour to 0 beyond admitting it.
        If value = 0 Then
          ' okay ...
        Else
          ValidateBetween("period_before_repeating_available_responders_to_bridge", value, MIN_PERIOD_BEFORE_REPEATING_AVAILABLE_RESPONDERS_TO_BRIDGE, MAX_PERIOD_BEFORE_REPEATING_AVAILABLE_RESPONDERS_TO_BRIDGE)
        End If
        _PeriodBeforeRepeatingAvailableRespondersToBridge = value
      End Set
      Get
        Return _PeriodBeforeRepeatingAvailableRespondersToBridge
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const MIN_PERIOD_BETWEEN_CHECKS_FOR_USER_ACTIVITY = 500
    Private Const DEFAULT_PERIOD_BETWEEN_CHECKS_FOR_USER_ACTIVITY = 5000
    Private Const MAX_PERIOD_BETWEEN_CHECKS_FOR_USER_ACTIVITY = 300000

    Private _PeriodBetweenChecksForUserActivity As Integer = DEFAULT_PERIOD_BETWEEN_CHECKS_FOR_USER_ACTIVITY

    ''' <summary>
    ''' Accepts 500 to 300000 with a default of 5000, and it has no sentinel.
    ''' </summary>
    Public Property PeriodBetweenChecksForUserActivity As Integer
      Set (value As Integer)
        ValidateBetween("period_between_checks_for_user_activity", value, MIN_PERIOD_BETWEEN_CHECKS_FOR_USER_ACTIVITY, MAX_PERIOD_BETWEEN_CHECKS_FOR_USER_ACTIVITY)
        _PeriodBetweenChecksForUserActivity = value
      End Set
      Get
        Return _PeriodBetweenChecksForUserActivity
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const DEFAULT_PERIOD_BETWEEN_REPEATED_ALARM_CALLS = 15000
    Private Const MIN_PERIOD_BETWEEN_REPEATED_ALARM_CALLS = 500
    Private Const MAX_PERIOD_BETWEEN_REPEATED_ALARM_CALLS = 300000

    Private _PeriodBetweenRepeatedAlarmCalls As Integer = DEFAULT_PERIOD_BETWEEN_REPEATED_ALARM_CALLS

    ''' <summary>
    ''' Accepts 500 to 300000 with a default of 15000. The constants list DEFAULT before MIN, which
    ''' has no effect on their values.
    ''' </summary>
    Public Property PeriodBetweenRepeatedAlarmCalls As Integer
      Set (value As Integer)
        ValidateBetween("period_between_repeated_alarm_calls", value, MIN_PERIOD_BETWEEN_REPEATED_ALARM_CALLS, MAX_PERIOD_BETWEEN_REPEATED_ALARM_CALLS)
        _PeriodBetweenRepeatedAlarmCalls = value
      End Set
      Get
        Return _PeriodBetweenRepeatedAlarmCalls
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const MIN_PERIOD_BETWEEN_SUBSEQUENT_CALLS_HOME = 60000
    ''' <summary>
    ''' Read as milliseconds, the default of 3600000 is one hour between calls after the first,
    ''' within a range of one minute to one day.
    ''' </summary>
    Private Const DEFAULT_PERIOD_BETWEEN_SUBSEQUENT_CALLS_HOME = 3600000
    Private Const MAX_PERIOD_BETWEEN_SUBSEQUENT_CALLS_HOME = 86400000

    Private _PeriodBetweenSubsequentCallsHome As Integer = DEFAULT_PERIOD_BETWEEN_SUBSEQUENT_CALLS_HOME

    Public Property PeriodBetweenSubsequentCallsHome As Integer
      Set (value As Integer)
        ValidateBetween("period_between_subsequent_calls_home", value, MIN_PERIOD_BETWEEN_SUBSEQUENT_CALLS_HOME, MAX_PERIOD_BETWEEN_SUBSEQUENT_CALLS_HOME)
        _PeriodBetweenSubsequentCallsHome = value
      End Set
      Get
        Return _PeriodBetweenSubsequentCallsHome
      End Get
    End Property

    ''' <summary>
    ''' The constant used here is declared just below. VB constants are resolved at compile time, so
    ''' this initialiser still gets 5000.
    ''' </summary>
    Private _periodClientWaitsForSynchronisationLock As Integer = DEFAULT_PERIOD_CLIENT_WAITS_FOR_SYNCHRONISATION_LOCK

    Private Const DEFAULT_PERIOD_CLIENT_WAITS_FOR_SYNCHRONISATION_LOCK = 5000
    Private Const MIN_PERIOD_CLIENT_WAITS_FOR_SYNCHRONISATION_LOCK = 500
    Private Const MAX_PERIOD_CLIENT_WAITS_FOR_SYNCHRONISATION_LOCK = 300000

    ''' <summary>
    ''' Accepts 500 to 300000 with a default of 5000. The hub counterpart below uses the same
    ''' numbers but is stored and persisted under its own name.
    ''' </summary>
    Public Property PeriodClientWaitsForSynchronisationLock As Integer
      Set(value As Integer)
        ValidateBetween("period_client_waits_for_synchronisation_lock", value, MIN_PERIOD_CLIENT_WAITS_FOR_SYNCHRONISATION_LOCK, MAX_PERIOD_CLIENT_WAITS_FOR_SYNCHRONISATION_LOCK)
        _periodClientWaitsForSynchronisationLock = value
      End Set
      Get
        Return _periodClientWaitsForSynchronisationLock
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private _periodHubWaitsForSynchronisationLock As Integer = DEFAULT_PERIOD_HUB_WAITS_FOR_SYNCHRONISATION_LOCK

    ''' <summary>
    ''' Declared after the field that uses it, which compiles because constants are resolved at
    ''' compile time, not in the order of the runtime initialisers.
    ''' </summary>
    Private Const DEFAULT_PERIOD_HUB_WAITS_FOR_SYNCHRONISATION_LOCK = 5000
    Private Const MIN_PERIOD_HUB_WAITS_FOR_SYNCHRONISATION_LOCK = 500
    Private Const MAX_PERIOD_HUB_WAITS_FOR_SYNCHRONISATION_LOCK = 300000

    Public Property PeriodHubWaitsForSynchronisationLock As Integer
      Set(value As Integer)
        ValidateBetween("period_hub_waits_for_synchronisation_lock", value, MIN_PERIOD_HUB_WAITS_FOR_SYNCHRONISATION_LOCK, MAX_PERIOD_HUB_WAITS_FOR_SYNCHRONISATION_LOCK)
        _periodHubWaitsForSynchronisationLock = value
      End Set
      Get
        Return _periodHubWaitsForSynchronisationLock
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const DEFAULT_PERIOD_TO_DISPLAY_BALLOON_TIPS = 15000
    Private Const MIN_PERIOD_TO_DISPLAY_BALLOON_TIPS = 1000
    Private Const MAX_PERIOD_TO_DISPLAY_BALLOON_TIPS = 30000

    Private _PeriodToDisplayBalloonTips As Integer = DEFAULT_PERIOD_TO_DISPLAY_BALLOON_TIPS

    ''' <summary>
    ''' Accepts 1000 to 30000 with a default of 15000.
    ''' </summary>
    Public Property PeriodToDisplayBalloonTips As Integer
      Set (value As Integer)
        ValidateBetween("period_to_display_balloon_tips", value, MIN_PERIOD_TO_DISPLAY_BALLOON_TIPS, MAX_PERIOD_TO_DISPLAY_BALLOON_TIPS)
        _PeriodToDisplayBalloonTips = value
      End Set
      Get
        Return _PeriodToDisplayBalloonTips
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const DEFAULT_PERIOD_TO_DISPLAY_USER_RESPONDING_IMAGE = 3000
    Private Const MIN_PERIOD_TO_DISPLAY_USER_RESPONDING_IMAGE = 500
    Private Const MAX_PERIOD_TO_DISPLAY_USER_RESPONDING_IMAGE = 300000

    Private _PeriodToDisplayUserRespondingImage As Integer = DEFAULT_PERIOD_TO_DISPLAY_USER_RESPONDING_IMAGE

    ''' <summary>
    ''' Accepts 500 to 300000 with a default of 3000.
    ''' </summary>
    Public Property PeriodToDisplayUserRespondingImage As Integer
      Set (value As Integer)
        ValidateBetween("period_to_display_user_responding_image", value, MIN_PERIOD_TO_DISPLAY_USER_RESPONDING_IMAGE, MAX_PERIOD_TO_DISPLAY_USER_RESPONDING_IMAGE)
        _PeriodToDisplayUserRespondingImage = value
      End Set
      Get
        Return _PeriodToDisplayUserRespondingImage
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const MIN_PERIOD_TO_WAIT_FOR_RELAY_RESPONSE = 1000
    ''' <summary>
    ''' Public, so callers can use the default without an instance.
    ''' </summary>
    Public Const DEFAULT_PERIOD_TO_WAIT_FOR_RELAY_RESPONSE = 2500
    Private Const MAX_PERIOD_TO_WAIT_FOR_RELAY_RESPONSE = 60000

    Private _PeriodToWaitForRelayResponse As Integer = DEFAULT_PERIOD_TO_WAIT_FOR_RELAY_RESPONSE

    ''' <summary>
    ''' Accepts 1000 to 60000 with a default of 2500, and it has no sentinel.
    ''' </summary>
    Public Property PeriodToWaitForRelayResponse As Integer
      Set (value As Integer)
        ValidateBetween("period_to_wait_for_relay_response", value, MIN_PERIOD_TO_WAIT_FOR_RELAY_RESPONSE, MAX_PERIOD_TO_WAIT_FOR_RELAY_RESPONSE)
        _PeriodToWaitForRelayResponse = value
      End Set
      Get
        Return _PeriodToWaitForRelayResponse
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const MIN_PERIOD_TO_WAIT_TO_JOIN_BRIDGE_CHANNEL = 1000
    Private Const DEFAULT_PERIOD_TO_WAIT_TO_JOIN_BRIDGE_CHANNEL = 30000
    Private Const MAX_PERIOD_TO_WAIT_TO_JOIN_BRIDGE_CHANNEL = 600000

    Private _PeriodToWaitToJoinBridgeChannel As Integer = DEFAULT_PERIOD_TO_WAIT_TO_JOIN_BRIDGE_CHANNEL

    ''' <summary>
    ''' Accepts 1000 to 600000 with a default of 30000. Read as milliseconds, the default is thirty
    ''' seconds and the maximum is ten minutes.
    ''' </summary>
    Public Property PeriodToWaitToJoinBridgeChannel As Integer
      Set (value As Integer)
        ValidateBetween("period_to_wait_to_join_bridge_channel", value, MIN_PERIOD_TO_WAIT_TO_JOIN_BRIDGE_CHANNEL, MAX_PERIOD_TO_WAIT_TO_JOIN_BRIDGE_CHANNEL)
        _PeriodToWaitToJoinBridgeChannel = value
      End Set
      Get
        Return _PeriodToWaitToJoinBridgeChannel
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    ' One of two default values defined. Should be the bridge
    ' instance that is closest to you, geographically.
    '
    Private _primaryBridge As Uri = DEFAULT_PRIMARY_BRIDGE()

    ''' <summary>
    ''' Unchecked, like AlternateBridge. Load reads primary_bridge through FetchURI with
    ''' UriKind.Absolute and falls back to DEFAULT_PRIMARY_BRIDGE().
    ''' </summary>
    Public Property PrimaryBridge As Uri
      Set (value As Uri)
        _primaryBridge = value
      End Set
      Get
        Return _primaryBridge
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const MIN_SECS_BETWEEN_CHECK_FOR_UPGRADE = 5
    ''' <summary>
    ''' 86400 seconds is one day. Unlike the Period properties above, this and the other Secs
    ''' properties count seconds.
    ''' </summary>
    Public Const DEFAULT_SECS_BETWEEN_CHECK_FOR_UPGRADE = 86400
    ''' <summary>
    ''' With Integer.MaxValue as the maximum, only the lower bound constrains, because no Integer
    ''' exceeds it.
    ''' </summary>
    Private Const MAX_SECS_BETWEEN_CHECK_FOR_UPGRADE = Integer.MaxValue

    Private _secsBetweenCheckForUpgrade As Integer = DEFAULT_SECS_BETWEEN_CHECK_FOR_UPGRADE

    ''' <summary>
    ''' Worked cases: 4 is rejected, while 5 and any larger Integer are accepted.
    ''' </summary>
    Public Property SecsBetweenCheckForUpgrade As Integer
      Set (value As Integer)
        ValidateBetween("secs_between_check_for_upgrade", value, MIN_SECS_BETWEEN_CHECK_FOR_UPGRADE, MAX_SECS_BETWEEN_CHECK_FOR_UPGRADE)
        _secsBetweenCheckForUpgrade = value
      End Set
      Get
        Return _secsBetweenCheckForUpgrade
      End Get
    End Property

    '-----------------------------------------------------------------------------------------------------
    '
    Private Const DEFAULT_SECS_BEFORE_REDISCOVERING_SUBNET = 300
    ''' <summary>
    ''' The default of 300 seconds is five minutes, and the lower bound is one minute.
    ''' </summary>
    Private Const MIN_SECS_BEFORE_REDISCOVERING_SUBNET = 60
    Private Const MAX_SECS_BEFORE_REDISCOVERING_SUBNET = Integer.MaxValue

    Private _SecsBeforeRediscoveringSubnet As Integer = DEFAULT_SECS_BEFORE_REDISCOVERING_SUBNET

    Public Property SecsBeforeRediscoveringSubnet As Integer
      Set (value As Integer)
        ValidateBetween("secs_before_rediscovering_subnet", value, MIN_SECS_BEFORE_REDISCOVERING_SUBNET, MAX_SECS_BEFORE_REDISCOVERING_SUBNET)
        _SecsBeforeRediscoveringSubnet = value
      End Set
      Get
        Return _SecsBeforeRediscoveringSubnet
      End Get
    End Property

    '-----------------------------------------------------------------------------------------------------
    '
    Private Const DEFAULT_SECS_BEFORE_SESSION_IS_CONSIDERED_INACTIVE = 604800
    ''' <summary>
    ''' The default of 604800 seconds is seven days, and the minimum is one minute.
    ''' </summary>
    Private Const MIN_SECS_BEFORE_SESSION_IS_CONSIDERED_INACTIVE = 60
    Private Const MAX_SECS_BEFORE_SESSION_IS_CONSIDERED_INACTIVE = Integer.MaxValue

    Private _SecsBeforeSessionIsConsideredInactive As Integer = DEFAULT_SECS_BEFORE_SESSION_IS_CONSIDERED_INACTIVE

    Public Property SecsBeforeSessionIsConsideredInactive As Integer
      Set (value As Integer)
        ValidateBetween("secs_before_session_is_considered_inactive", value, MIN_SECS_BEFORE_SESSION_IS_CONSIDERED_INACTIVE, MAX_SECS_BEFORE_SESSION_IS_CONSIDERED_INACTIVE)
        _SecsBeforeSessionIsConsideredInactive = value
      End Set
      Get
        Return _SecsBeforeSessionIsConsideredInactive
      End Get
    End Property

    '-----------------------------------------------------------------------------------------------------
    '
    Private Const DEFAULT_SECS_BEFORE_STATION_IS_CONSIDERED_INACTIVE = 120
    ''' <summary>
    ''' The default of 120 seconds is two minutes, with a one-minute floor.
    ''' </summary>
    Private Const MIN_SECS_BEFORE_STATION_IS_CONSIDERED_INACTIVE = 60
    Private Const MAX_SECS_BEFORE_STATION_IS_CONSIDERED_INACTIVE = Integer.MaxValue

    Private _SecsBeforeStationIsConsideredInactive As Integer = DEFAULT_SECS_BEFORE_STATION_IS_CONSIDERED_INACTIVE

    Public Property SecsBeforeStationIsConsideredInactive As Integer
      Set (value As Integer)
        ValidateBetween("secs_before_station_is_considered_inactive", value, MIN_SECS_BEFORE_STATION_IS_CONSIDERED_INACTIVE, MAX_SECS_BEFORE_STATION_IS_CONSIDERED_INACTIVE)
        _SecsBeforeStationIsConsideredInactive = value
      End Set
      Get
        Return _SecsBeforeStationIsConsideredInactive
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const DEFAULT_SECS_BETWEEN_CHECKS_FOR_UPDATED_DATA = 86400
    ''' <summary>
    ''' The default of 86400 seconds is one day, with a one-minute floor.
    ''' </summary>
    Private Const MIN_SECS_BETWEEN_CHECKS_FOR_UPDATED_DATA = 60
    Private Const MAX_SECS_BETWEEN_CHECKS_FOR_UPDATED_DATA = Integer.MaxValue

    Private _SecsBetweenChecksForUpdatedData As Integer = DEFAULT_SECS_BETWEEN_CHECKS_FOR_UPDATED_DATA

    Public Property SecsBetweenChecksForUpdatedData As Integer
      Set (value As Integer)
        ValidateBetween("secs_between_checks_for_updated_data", value, MIN_SECS_BETWEEN_CHECKS_FOR_UPDATED_DATA, MAX_SECS_BETWEEN_CHECKS_FOR_UPDATED_DATA)
        _SecsBetweenChecksForUpdatedData = value
      End Set
      Get
        Return _SecsBetweenChecksForUpdatedData
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private _subnets As New Dictionary(Of LukeSkywalker.IPNetwork.IPNetwork, subnet)

    ''' <summary>
    ''' Keyed by each subnet's Address network value. Load adds entries with Dictionary.Add, so two
    ''' subnets whose addresses are equal by that type's equality make Load throw.
    ''' </summary>
    Public ReadOnly Property Subnets As Dictionary(Of LukeSkywalker.IPNetwork.IPNetwork, subnet)
      Get
        Return _subnets
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    ' If set, the user can disable the connection to bridge preventing it from connecting (during abnormal
    ' circumstances).
    ' While this is set to not connect there is no need to save the settings when it is set or reset ... so 
    ' just flip the switch, let it not connect, and instantly flip the switch back.
    '
    Private Const DEFAULT_SUPPRESS_CONNECTION_TO_BRIDGE = False

    Private _suppressConnectionToBridge As Boolean = DEFAULT_SUPPRESS_CONNECTION_TO_BRIDGE

    Public Property SuppressConnectionToBridge As Boolean
      Set (value As Boolean)
        _suppressConnectionToBridge = value
      End Set
      Get
        Return _suppressConnectionToBridge
      End Get
    End Property

    '-----------------------------------------------------------------------------------------------------
    '
    Private Const DEFAULT_TCP_PORT As UInt16 = 999
    ''' <summary>
    ''' 0 and 65535 are UInt16's own limits, so the range check passes every value. tcp_port and
    ''' udp_port share these bounds.
    ''' </summary>
    Private Const MIN_PORT As UInt16 = 0
    Private Const MAX_PORT As UInt16 = 65535

    ''' <summary>
    ''' TCP and UDP default to the same port number, 999.
    ''' </summary>
    Private _TCPPort As UInt16 = DEFAULT_TCP_PORT

    Public Property TCPPort As UInt16
      Set (value As UInt16)
        ValidateBetween("tcp_port", value, MIN_PORT, MAX_PORT)
        _TCPPort = value
      End Set
      Get
        Return _TCPPort
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------
    '
    Private Const MIN_TIMES_TO_PRESS_HOT_KEY_BEFORE_BUTTON_IS_TRIGGERED = 1
    ''' <summary>
    ''' Accepts 1 to 99 with a default of 3. 0 is excluded, so at least one press is required.
    ''' </summary>
    Private Const DEFAULT_TIMES_TO_PRESS_HOT_KEY_BEFORE_BUTTON_IS_TRIGGERED = 3
    Private Const MAX_TIMES_TO_PRESS_HOT_KEY_BEFORE_BUTTON_IS_TRIGGERED = 99

    Private _TimesToPressHotKeyBeforeButtonIsTriggered As Integer = DEFAULT_TIMES_TO_PRESS_HOT_KEY_BEFORE_BUTTON_IS_TRIGGERED

    Public Property TimesToPressHotKeyBeforeButtonIsTriggered As Integer
      Set (value As Integer)
        ValidateBetween("times_to_press_hot_key_before_button_is_triggered", value, MIN_TIMES_TO_PRESS_HOT_KEY_BEFORE_BUTTON_IS_TRIGGERED, MAX_TIMES_TO_PRESS_HOT_KEY_BEFORE_BUTTON_IS_TRIGGERED)
        _TimesToPressHotKeyBeforeButtonIsTriggered = value
      End Set
      Get
        Return _TimesToPressHotKeyBeforeButtonIsTriggered
      End Get
    End Property

    '------------------------------------------------------------------------
    ' Whether to pay attention to duplicate UDP packets.
    '
    Public Const DEFAULT_UDP_IGNORE_DUPLICATES As Boolean = True
    ''' <summary>
    ''' Defaults to True, so duplicates are ignored unless the file says otherwise.
    ''' </summary>
    Private _UDPIgnoreDuplicates As Boolean = DEFAULT_UDP_IGNORE_DUPLICATES

    '''<summary>Whether to ignore duplicate UDP packets or not.</summary>
    Public Property UDPIgnoreDuplicates As Boolean
      Set (value As Boolean)
        _UDPIgnoreDuplicates = value
      End Set
      Get
        Return _UDPIgnoreDuplicates
      End Get
    End Property

    '------------------------------------------------------------------------
    '	Datatype: "integer"
    '	Default: "999"
    Public Const DEFAULT_UDP_PORT As UInt16 = 999

    Private _UDPPort As UInt16 = DEFAULT_UDP_PORT
    Public Property UDPPort As UInt16
      Set (value As UInt16)
        ValidateBetween("udp_port", value, MIN_PORT, MAX_PORT)
        _UDPPort = value
      End Set
      Get
        Return _UDPPort
      End Get
    End Property

    '------------------------------------------------------------------------
    '	Datatype: "integer"
    '	Default: "2"
    Private Const MIN_UDP_REPEAT_COUNT As UInt16 = 0
    ''' <summary>
    ''' Accepts 0 to 99, with 0 permitted and a default of 2.
    ''' </summary>
    Public Const DEFAULT_UDP_REPEAT_COUNT As UInt16 = 2
    Private Const MAX_UDP_REPEAT_COUNT As UInt16 = 99

    Private _UDPRepeatCount As UInt16 = DEFAULT_UDP_REPEAT_COUNT
    Public Property UDPRepeatCount As UInt16
      Set (value As UInt16)
        ValidateBetween("udp_repeat_count", value, MIN_UDP_REPEAT_COUNT, MAX_UDP_REPEAT_COUNT)
        _UDPRepeatCount = value
      End Set
      Get
        Return _UDPRepeatCount
      End Get
    End Property

    '------------------------------------------------------------------------
    '	Datatype: "integer"
    '	Default: "250"
    ' (in milliseconds)
    '
    ' Time in milliseconds between repeats of a UDP broadcast packet so that any recipient nodes will not need to repeat
    ' them more often than once every so often.
    '
    Private Const MIN_UDP_REPEAT_PERIOD = 0
    ''' <summary>
    ''' FetchWhenFileExists also uses this value as its pause between read attempts.
    ''' </summary>
    Public Const DEFAULT_UDP_REPEAT_PERIOD = 250
    Private Const MAX_UDP_REPEAT_PERIOD = 5000

    Private _UDPRepeatPeriod As Integer = DEFAULT_UDP_REPEAT_PERIOD

    ''' <summary>Time in milliseconds between repeats of a UDP packet so that any recipient nodes will not need to repeat
    ''' them more often than once every so often.</summary>
    Public Property UDPRepeatPeriod As Integer
      Set (value As Integer)
        ' Accepts 0 to 5000, with 0 included.
        ValidateBetween("udp_repeat_period", value, MIN_UDP_REPEAT_PERIOD, MAX_UDP_REPEAT_PERIOD)
        _UDPRepeatPeriod = value
      End Set
      Get
        Return _UDPRepeatPeriod
      End Get
    End Property

    ''' <summary>
    ''' Converts the stored milliseconds, so the default of 250 becomes a TimeSpan of 0.25 seconds.
    ''' It is computed on every read, so it follows later changes to UDPRepeatPeriod.
    ''' </summary>
    Public ReadOnly Property UDPRepeatInterval As TimeSpan
      Get
        Return TimeSpan.FromMilliseconds(_UDPRepeatPeriod)
      End Get
    End Property


    Private _customAlertsList As New custom_alert_list
    ''' <summary>
    ''' Keyed by each custom_alert's Key. Load clears and refills it, and Persist writes it right
    ''' after the hosts.
    ''' </summary>
    Public ReadOnly Property customAlertsList As custom_alert_list
      Get
        Return _customAlertsList
      End Get
    End Property

    ' ========================================================================================================================================

    '********************************************************************************************************************
    ' SINGLETON: Call site_settings.Fetch() to automatically instantiate and then acquire the object
    '********************************************************************************************************************
    Private Shared _instance As site_settings = Nothing

    ''' <summary>
    ''' Only marks the current instance, and the rebuild happens on the next Fetch. With no instance
    ''' yet there is nothing to mark, since the next Fetch creates one anyway. Code already holding
    ''' the old object keeps it, because Fetch replaces the shared reference rather than reloading
    ''' in place.
    ''' </summary>
    Public Shared Sub ForceRefresh()
      If _instance IsNot Nothing Then
        _instance._refreshOnNextFetch = True
      End If
    End Sub

    ''' <summary>
    ''' Builds a throwaway instance only to get FullPath, which depends on no instance state, and
    ''' leaves the shared instance as it is. File.Delete does not throw when the file is already
    ''' absent.
    ''' </summary>
    Public Shared Sub Delete()
      Dim instance As New site_settings
      ' NB! Deletion alone is not enough. If the singleton is fetched after this point, it will be populated with default
      ' values and fail to detect the orginal configuration file. Therefore .Load() will have to be invoked with any
      ' other instance of the site settings class that points to the same file.
      IO.File.Delete(instance.FullPath)
    End Sub

    ''' <summary>
    ''' Set only by ForceRefresh. A newly built instance starts False, so one refresh request leads
    ''' to exactly one rebuild.
    ''' </summary>
    Private _refreshOnNextFetch As Boolean
    ''' <summary>
    ''' The first call, or the first after ForceRefresh, builds a new instance. It loads the file
    ''' when Exists reports it present and otherwise keeps the built-in defaults. Later calls return
    ''' the same object without touching the file.
    ''' </summary>
    Public Shared Function Fetch() As site_settings
      If _instance Is Nothing OrElse _instance._refreshOnNextFetch Then
        _instance = New site_settings
        If _instance.Exists() Then
          _instance.Load()
        End If
      End If
      Return _instance
    End Function

    ''' <summary>
    ''' Replaces the shared instance on every call, even when one exists and no refresh was
    ''' requested. It then reads the file, retrying until a read completes without an IOException,
    ''' so the call blocks until the file can be opened and loaded.
    ''' </summary>
    Public Shared Function FetchWhenFileExists() As site_settings
      _instance = New site_settings
      While (True)
        Try
          Using reader As New IO.StreamReader(_instance.FullPath())
            _instance.Load(reader)
          End Using
        Catch ex As IO.IOException
          ' IOException covers FileNotFoundException and DirectoryNotFoundException, so a missing,
          ' unreachable or locked file leads to a retry after a 250 ms pause. Exceptions of other
          ' types leave the loop and propagate to the caller.
          Threading.Thread.Sleep(DEFAULT_UDP_REPEAT_PERIOD)
          Continue While
        End Try
        ' Reached only when Load returned without raising an IOException.
        Exit While
      End While
      Return _instance
    End Function

    ''' <summary>
    ''' Rejects both Nothing and the empty string with ArgumentNullException before parsing. The
    ''' result is a standalone instance, and the shared one from Fetch is not touched.
    ''' </summary>
    Public Shared Function FromXML(xml As String) As site_settings
      If String.IsNullOrEmpty(xml) Then
        Throw New ArgumentNullException("xml")
      End If
      Dim obj As New site_settings
      Using stringreader As New IO.StringReader(xml)
        obj.Load(stringreader)
        ' Returning inside Using still disposes the StringReader before the caller receives the
        ' object.
        Return obj
      End Using
    End Function

    ''' <summary>
    ''' The caller keeps ownership of the reader, which is not disposed here. The shared instance is
    ''' not touched.
    ''' </summary>
    Public Shared Function FromXML(reader As IO.TextReader) As site_settings
      If reader Is Nothing Then
        Throw New ArgumentNullException("reader")
      End If
      Dim obj As New site_settings
      obj.Load(reader)
      Return obj
    End Function

    ''' <summary>
    ''' The file name is fixed and only the folder comes from MyFolders.ApplicationData, so every
    ''' instance points at the same file.
    ''' </summary>
    Public Overrides Function FullPath() As String
      Return IO.Path.Combine(MyFolders.ApplicationData(), "site.xml")
    End Function

    ''' <summary>
    ''' Assigns each setting through its property, so the setter checks apply to file values. A
    ''' setter that throws stops Load partway, with the earlier settings already replaced. Scalars
    ''' fall back to their DEFAULT constants when absent, while child elements fall back to Nothing
    ''' or a Default() object as coded below.
    ''' </summary>
    Protected Overrides Sub Load(nav As Xml.XPath.XPathNavigator)
      If nav Is Nothing Then
        Throw New ArgumentNullException("nav")
      End If
      ' Uses Me.GetType.Name, so the root must be named site_settings here, and a subclass would
      ' expect an element named after itself.
      If nav.Name <> Me.GetType.Name Then Throw New Exception(String.Format("<{0}> element expected", Me.GetType.Name))

      ' Root attributes first

      AlternateBridge = FetchURI(nav, "alternate_bridge", UriKind.Absolute, DEFAULT_ALTERNATE_BRIDGE())
      ' The fallback of -1 is the sentinel that the setter admits, so an absent value keeps the
      ' default.
      AttemptsAtSelfCorrectionBeforeFullRestart = FetchInt(nav, "attempts_at_self_correction_before_full_restart", DEFAULT_ATTEMPTS_AT_SELF_CORRECTION_BEFORE_FULL_RESTART)

      Dim subnav As System.Xml.XPath.XPathNavigator

      ' processing <bridge>
      subnav = nav.SelectSingleNode("bridge")
      If subnav Is Nothing Then
        _bridge = Nothing
      Else
        ' A new bridge object is built before loading, so nothing from an earlier Load carries
        ' into the values read from this element.
        _bridge = New bridge
        _bridge.Load(subnav)
      End If

      DaysBeforeLicenceExpiryToShowNotification = FetchByte(nav, "days_before_licence_expiry_to_show_notification", DEFAULT_DAYS_BEFORE_LICENCE_EXPIRY_TO_SHOW_NOTIFICATION)

      ' Every collection is cleared before refilling, so entries removed from the file also
      ' disappear from memory.
      EscalationPaths.Clear()
      For Each item As escalation_path In FetchList(nav, GetType(escalation_path))
        EscalationPaths.Add(item.Id, item)
      Next
      Groups.Clear()
      For Each item As group In FetchList(nav, GetType(group))
        Groups.Add(item.Id, item)
      Next

      GroupCategoryPermissions.Clear()
      For Each item As group_category_permission In FetchList(nav, GetType(group_category_permission))
        GroupCategoryPermissions.Add(New GroupIdCategoryNamePair(item.GroupId, item.CategoryName), item)
      Next

      _hosts.Clear()
      For Each n As host In FetchList(nav, GetType(host))
        _hosts.Add(n.Name, n)
      Next

      _customAlertsList.Clear()
      For Each item As custom_alert In FetchList(nav, GetType(custom_alert))
        _customAlertsList.Add(item.Key, item)
      Next

      IPMConnectionTimeoutMSecs = FetchInt(nav, "ipm_connection_timeout_msecs", DEFAULT_IPM_CONNECTION_TIMEOUT_MSECS)

      ' processing <latest_release>
      subnav = nav.SelectSingleNode("latest_release")
      If subnav Is Nothing Then
        ' An absent element clears any release metadata left from an earlier Load of this
        ' instance.
        _latest_release = Nothing
      Else
        _latest_release = New release
        _latest_release.Load(subnav)
      End If

      ' processing <locations>
      Locations.Clear()
      For Each item As location In FetchList(nav, GetType(location))
        Locations.Add(item.Name, item)
      Next

      ' processing <location_sense>
      subnav = nav.SelectSingleNode("location_sense")
      If subnav Is Nothing Then
        ' Unlike bridge and latest_release, a missing element yields the Default() object rather
        ' than Nothing.
        _locationSense = location_sense.Default()
      Else
        _locationSense = New location_sense
        _locationSense.Load(subnav)
      End If

      MapProvider = FetchType(nav, "map_provider", GetType(OpenStreetMapProvider))
      Name = FetchString(nav, "name", Nothing)
      NetworkSelectionStrategy = FetchEnum(nav, "network_selection_strategy", GetType(Misc.NetworkSelectionStrategies), Misc.NetworkSelectionStrategies.FirstUsableIPv4, True)

      PeriodAfterChangeBeforeCallHome = FetchInt(nav, "period_after_change_before_call_home", DEFAULT_PERIOD_AFTER_CHANGE_BEFORE_CALL_HOME)
      PeriodAfterWhichHotKeyPressCountIsReset = FetchInt(nav, "period_after_which_hot_key_press_count_is_reset", DEFAULT_PERIOD_AFTER_WHICH_HOT_KEY_PRESS_COUNT_IS_RESET)
      PeriodAllowedToBeIsolatedBeforeCorrection = FetchInt(nav, "period_allowed_to_be_isolated_before_correction", DEFAULT_PERIOD_ALLOWED_TO_BE_ISOLATED_BEFORE_CORRECTION)
      ' The default of 5000 leaves calling home on, while a 0 in the file turns it off through
      ' CallingHomeEnabled.
      PeriodBeforeFirstCallHome = FetchInt(nav, "period_before_first_call_home", DEFAULT_PERIOD_BEFORE_FIRST_CALL_HOME)
      PeriodBeforeRepeatingAvailableRespondersToBridge = FetchInt(nav, "period_before_repeating_available_responders_to_bridge", DEFAULT_PERIOD_BEFORE_REPEATING_AVAILABLE_RESPONDERS_TO_BRIDGE)
      PeriodBetweenChecksForUserActivity = FetchInt(nav, "period_between_checks_for_user_activity", DEFAULT_PERIOD_BETWEEN_CHECKS_FOR_USER_ACTIVITY)
      PeriodBetweenRepeatedAlarmCalls = FetchInt(nav, "period_between_repeated_alarm_calls", DEFAULT_PERIOD_BETWEEN_REPEATED_ALARM_CALLS)
      PeriodBetweenSubsequentCallsHome = FetchInt(nav, "period_between_subsequent_calls_home", DEFAULT_PERIOD_BETWEEN_SUBSEQUENT_CALLS_HOME)
      PeriodClientWaitsForSynchronisationLock = FetchInt(nav, "period_client_waits_for_synchronisation_lock", DEFAULT_PERIOD_CLIENT_WAITS_FOR_SYNCHRONISATION_LOCK)
      PeriodHubWaitsForSynchronisationLock = FetchInt(nav, "period_hub_waits_for_synchronisation_lock", DEFAULT_PERIOD_HUB_WAITS_FOR_SYNCHRONISATION_LOCK)
      PeriodToDisplayBalloonTips = FetchInt(nav, "period_to_display_balloon_tips", DEFAULT_PERIOD_TO_DISPLAY_BALLOON_TIPS)
      PeriodToDisplayUserRespondingImage = FetchInt(nav, "period_to_display_user_responding_image", DEFAULT_PERIOD_TO_DISPLAY_USER_RESPONDING_IMAGE)
      PeriodToWaitForRelayResponse = FetchInt(nav, "period_to_wait_for_relay_response", DEFAULT_PERIOD_TO_WAIT_FOR_RELAY_RESPONSE)
      PeriodToWaitToJoinBridgeChannel = FetchInt(nav, "period_to_wait_to_join_bridge_channel", DEFAULT_PERIOD_TO_WAIT_TO_JOIN_BRIDGE_CHANNEL)
      PrimaryBridge = FetchURI(nav, "primary_bridge", UriKind.Absolute, DEFAULT_PRIMARY_BRIDGE())
      SecsBeforeRediscoveringSubnet = FetchInt(nav, "secs_before_rediscovering_subnet", DEFAULT_SECS_BEFORE_REDISCOVERING_SUBNET)
      SecsBeforeSessionIsConsideredInactive = FetchInt(nav, "secs_before_session_is_considered_inactive", DEFAULT_SECS_BEFORE_SESSION_IS_CONSIDERED_INACTIVE)
      SecsBeforeStationIsConsideredInactive = FetchInt(nav, "secs_before_station_is_considered_inactive", DEFAULT_SECS_BEFORE_STATION_IS_CONSIDERED_INACTIVE)
      SecsBetweenCheckForUpgrade = FetchInt(nav, "secs_between_check_for_upgrade", DEFAULT_SECS_BETWEEN_CHECK_FOR_UPGRADE)
      SecsBetweenChecksForUpdatedData = FetchInt(nav, "secs_between_checks_for_updated_data", DEFAULT_SECS_BETWEEN_CHECKS_FOR_UPDATED_DATA)
      SuppressConnectionToBridge = FetchBoolean(nav, "suppress_connection_to_bridge", DEFAULT_SUPPRESS_CONNECTION_TO_BRIDGE)

      ' The ports and the repeat count are read with FetchUInt16, matching the UInt16 type of
      ' their properties.
      TCPPort = FetchUInt16(nav, "tcp_port", DEFAULT_TCP_PORT)
      TimesToPressHotKeyBeforeButtonIsTriggered = FetchInt(nav, "times_to_press_hot_key_before_button_is_triggered", DEFAULT_TIMES_TO_PRESS_HOT_KEY_BEFORE_BUTTON_IS_TRIGGERED)

      UDPIgnoreDuplicates = FetchBoolean(nav, "udp_ignore_duplicates", DEFAULT_UDP_IGNORE_DUPLICATES)

      UDPPort = FetchUInt16(nav, "udp_port", DEFAULT_UDP_PORT)
      UDPRepeatCount = FetchUInt16(nav, "udp_repeat_count", DEFAULT_UDP_REPEAT_COUNT)
      UDPRepeatPeriod = FetchInt(nav, "udp_repeat_period", DEFAULT_UDP_REPEAT_PERIOD)
      UpgradeAgentMsiExecCommandLine = FetchString(nav, "upgrade_agent_msiexec_command_line", DEFAULT_UPGRADE_AGENT_MSIEXEC_COMMAND_LINE)

      ' Subnets are read last, matching their position at the end of Persist.
      _subnets.Clear()
      For Each item As subnet In FetchList(nav, GetType(subnet))
        _subnets.Add(item.Address, item)
      Next
    End Sub

    ''' <summary>
    ''' Runs the base checks first, then verifies each group's when-entries against the loaded
    ''' escalation paths. Groups with no Whens, and entries whose UseEscalationPathId is Nothing or
    ''' empty, are skipped. For example, a when naming "p2" when only "p1" is loaded throws
    ''' SettingRelationshipException with a path text that embeds the group Id, such as
    ''' group_list/group[id=4]/when_list/when/use_escalation_path_id.
    ''' </summary>
    Protected Overrides Sub PostLoadValidation()
      MyBase.PostLoadValidation()
      For Each group As group In Groups.Values
        If group.Whens Is Nothing Then
          Continue For
        End If
        For Each eachWhen As [when] In group.Whens
          If String.IsNullOrEmpty(eachWhen.UseEscalationPathId) Then
            Continue For
          End If
          If Not EscalationPaths.ContainsKey(eachWhen.UseEscalationPathId) Then
            Throw New SettingRelationshipException(Me, String.Format("group_list/group[id={0}]/when_list/when/use_escalation_path_id", group.Id), eachWhen.UseEscalationPathId, "escalation_path_list/escalation_path")
          End If
        Next
      Next
    End Sub

    ''' <summary>
    ''' Writes from the backing fields rather than through the getters, so stored values, sentinels
    ''' included, go out exactly as held. Each child element is deleted and then re-appended, so the
    ''' saved copy replaces the old one instead of being merged into it.
    ''' </summary>
    Protected Overrides Sub Persist(nav As Xml.XPath.XPathNavigator)
      If nav Is Nothing Then
        Throw New ArgumentNullException("nav")
      End If

      Put(nav, "alternate_bridge", _alternateBridge)
      Put(nav, "attempts_at_self_correction_before_full_restart", CStr(_AttemptsAtSelfCorrectionBeforeFullRestart))

      Dim subnav As System.Xml.XPath.XPathNavigator

      ' processing <bridge>
      subnav = nav.SelectSingleNode("bridge")
      If subnav IsNot Nothing Then
        subnav.DeleteSelf()
      End If
      ' When _bridge is Nothing, the old element has still been removed above, so the file ends up
      ' with no bridge element.
      If Not (_bridge Is Nothing) Then
        nav.AppendChildElement(Nothing, "bridge", Nothing, Nothing)
        ' AppendChildElement returns nothing, so the new element is found again by name. The old
        ' one was deleted above, so SelectSingleNode lands on the new element.
        subnav = nav.SelectSingleNode("bridge")
        _bridge.Persist(subnav)
      End If

      Put(nav, "days_before_licence_expiry_to_show_notification", CStr(_daysBeforeLicenceExpiryToShowNotification))

      ' For an empty dictionary, Count - 1 is -1, and Dim escalationPathArray(-1) makes a zero-length array, so
      ' PutList receives an empty array rather than Nothing. Entries are written in the
      ' dictionary's enumeration order.
      Dim escalationPathArray(EscalationPaths.Count - 1) As escalation_path
      EscalationPaths.Values.CopyTo(escalationPathArray, 0)
      PutList(nav, GetType(escalation_path), escalationPathArray)
      ' Uses the same array pattern as the escalation paths, and each dictionary's entries go out
      ' in its Values enumeration order, not sorted.
      Dim groupArray(Groups.Count - 1) As group
      Groups.Values.CopyTo(groupArray, 0)
      PutList(nav, GetType(group), groupArray)

      Dim permissionArray(GroupCategoryPermissions.Count - 1) As group_category_permission
      GroupCategoryPermissions.Values.CopyTo(permissionArray, 0)
      PutList(nav, GetType(group_category_permission), permissionArray)

      Dim hostArray(_hosts.Count - 1) As host
      _hosts.Values.CopyTo(hostArray, 0)
      PutList(nav, GetType(host), hostArray)

      Dim customAlertArray(_customAlertsList.Count - 1) As custom_alert
      _customAlertsList.Values.CopyTo(customAlertArray, 0)
      PutList(nav, GetType(custom_alert), customAlertArray)
      Put(nav, "ipm_connection_timeout_msecs", CStr(_IPMConnectionTimeoutMSecs))

      ' processing <latest_release>
      subnav = nav.SelectSingleNode("latest_release")
      If subnav IsNot Nothing Then
        subnav.DeleteSelf()
      End If
      ' As with bridge, Nothing leaves the element removed entirely.
      If Not (_latest_release Is Nothing) Then
        nav.AppendChildElement(Nothing, "latest_release", Nothing, Nothing)
        subnav = nav.SelectSingleNode("latest_release")
        _latest_release.Persist(subnav)
      End If

      ' processing <locations>
      Dim locationArray(Locations.Count - 1) As location
      Locations.Values.CopyTo(locationArray, 0)
      PutList(nav, GetType(location), locationArray)

      ' processing <location_sense>
      subnav = nav.SelectSingleNode("location_sense")
      If subnav IsNot Nothing Then
        subnav.DeleteSelf()
      End If
      If Not (_locationSense Is Nothing) Then
        nav.AppendChildElement(Nothing, "location_sense", Nothing, Nothing)
        subnav = nav.SelectSingleNode("location_sense")
        _locationSense.Persist(subnav)
      End If

      ' The Type, the string and the enum each go to the matching Put overload. The enum is cast
      ' to [Enum] so that the overload taking Enum is chosen.
      Put(nav, "map_provider", MapProvider)
      Put(nav, "name", Name)
      Put(nav, "network_selection_strategy", CType(NetworkSelectionStrategy, [Enum]))

      Put(nav, "period_after_change_before_call_home", CStr(_PeriodAfterChangeBeforeCallHome))
      Put(nav, "period_after_which_hot_key_press_count_is_reset", CStr(_PeriodAfterWhichHotKeyPressCountIsReset))
      Put(nav, "period_allowed_to_be_isolated_before_correction", CStr(_PeriodAllowedToBeIsolatedBeforeCorrection))
      Put(nav, "period_before_first_call_home", CStr(_PeriodBeforeFirstCallHome))
      Put(nav, "period_before_repeating_available_responders_to_bridge", CStr(_PeriodBeforeRepeatingAvailableRespondersToBridge))
      Put(nav, "period_between_checks_for_user_activity", CStr(_PeriodBetweenChecksForUserActivity))
      Put(nav, "period_between_repeated_alarm_calls", CStr(_PeriodBetweenRepeatedAlarmCalls))
      Put(nav, "period_between_subsequent_calls_home", CStr(_PeriodBetweenSubsequentCallsHome))
      Put(nav, "period_client_waits_for_synchronisation_lock", CStr(_periodClientWaitsForSynchronisationLock))
      Put(nav, "period_hub_waits_for_synchronisation_lock", CStr(_periodHubWaitsForSynchronisationLock))
      Put(nav, "period_to_display_balloon_tips", CStr(_PeriodToDisplayBalloonTips))
      Put(nav, "period_to_display_user_responding_image", CStr(_PeriodToDisplayUserRespondingImage))
      Put(nav, "period_to_wait_for_relay_response", CStr(_PeriodToWaitForRelayResponse))
      Put(nav, "period_to_wait_to_join_bridge_channel", CStr(_PeriodToWaitToJoinBridgeChannel))
      Put(nav, "primary_bridge", _primaryBridge)
      Put(nav, "secs_before_rediscovering_subnet", CStr(_SecsBeforeRediscoveringSubnet))
      Put(nav, "secs_before_session_is_considered_inactive", CStr(_SecsBeforeSessionIsConsideredInactive))
      Put(nav, "secs_before_station_is_considered_inactive", CStr(_SecsBeforeStationIsConsideredInactive))
      Put(nav, "secs_between_check_for_upgrade", CStr(_secsBetweenCheckForUpgrade))
      Put(nav, "secs_between_checks_for_updated_data", CStr(_SecsBetweenChecksForUpdatedData))
      ' CStr of a Boolean gives "True" or "False".
      Put(nav, "suppress_connection_to_bridge", CStr(_suppressConnectionToBridge))
      ' CStr on UInt16 writes the plain decimal number, for example 999 for the default port.
      Put(nav, "tcp_port", CStr(_TCPPort))
      Put(nav, "times_to_press_hot_key_before_button_is_triggered", CStr(_TimesToPressHotKeyBeforeButtonIsTriggered))
      Put(nav, "udp_ignore_duplicates", CStr(_UDPIgnoreDuplicates))
      Put(nav, "udp_port", CStr(_UDPPort))
      Put(nav, "udp_repeat_count", CStr(_UDPRepeatCount))
      Put(nav, "udp_repeat_period", CStr(_UDPRepeatPeriod))
      Put(nav, "upgrade_agent_msiexec_command_line", _UpgradeAgentMsiExecCommandLine)

      Dim subnetArray(Subnets.Count - 1) As subnet
      Subnets.Values.CopyTo(subnetArray, 0)
      PutList(nav, GetType(subnet), subnetArray)
    End Sub

    ''' <summary>
    ''' Passes verifyXMLForProperSyntax to the base constructor. Fetch, FetchWhenFileExists, FromXML
    ''' and Delete all build their instances through this constructor.
    ''' </summary>
    Public Sub New()
      MyBase.New(abstract_settings_file.Options.verifyXMLForProperSyntax)
    End Sub

    Public ReadOnly Property LocalisedLastWriteTime As Date
      Get
        ' SpecifyKind only relabels LastWriteTime as UTC without shifting it, and ToLocalTime then
        ' converts it. For example, 12:00 in a UTC+2 zone reads as 14:00.
        Return DateTime.SpecifyKind(LastWriteTime, DateTimeKind.Utc).ToLocalTime()
      End Get
    End Property
  End Class

End Namespace
