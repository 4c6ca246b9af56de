Option Strict On
Option Explicit On
Option Infer On

Imports System.Collections.Specialized
Imports System.Diagnostics.CodeAnalysis
Imports System.Diagnostics.Contracts
Imports System.Reflection.Metadata
Imports System.Xml.XPath
Imports obrenix.lib

Namespace Configuration

    ''' <summary>
    ''' A hardware emergency switch allows us to listen for high-priority events.
    ''' These don't correspond to sensors, they have a different access method
    ''' and threat model. These can be triggered via the GUI, but this threat
    ''' is deemed to be authentic.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class hardware_switch
        Inherits abstract_settings
        Implements IPersistableSettings

        'This is the default hardware type
        Public Const DEFAULT_SWITCH_TYPE As Misc.HardwareSwitchTypes = Misc.HardwareSwitchTypes.BigGreenButton

        Private _switchType As Misc.HardwareSwitchTypes = Misc.HardwareSwitchTypes.BigGreenButton
        Public Property SwitchType() As Misc.HardwareSwitchTypes
            Get
                Return _switchType
            End Get
            Set(ByVal value As Misc.HardwareSwitchTypes)
                _switchType = value
            End Set
        End Property

        ''' <summary>
        ''' Built as the switch type followed by "/key=value" for each connection parameter, e.g.
        ''' "&lt;type&gt;/port=COM1/baud=9600". Keys come out in the dictionary's own enumeration
        ''' order, which is not sorted.
        ''' </summary>
        Public ReadOnly Property Id() As String
            Get
                Dim m As New System.Text.StringBuilder
                m.Append(_switchType)
                For Each key As String In _connectionParameters.Keys
                    m.Append("/")
                    m.Append(key)
                    m.Append("=")
                    m.Append(_connectionParameters.Item(key))
                Next
                Return m.ToString
            End Get
        End Property

        ''' <summary>
        ''' Only RS232 uses the connection parameters here. The "port" lookup ignores case because
        ''' StringDictionary keys do.
        ''' </summary>
        Public ReadOnly Property Description() As String
            Get
                Select Case SwitchType
                    Case Misc.HardwareSwitchTypes.RS232
                        If _connectionParameters.ContainsKey("port") Then
                            Return "Emergency switch on " & _connectionParameters.Item("port")
                        Else
                            Return "Emergency switch"
                        End If
                    Case Misc.HardwareSwitchTypes.BigGreenButton
                        Return "Big Green Button"
                    Case Else
                        Return "Unexpected type"
                End Select
            End Get
        End Property

        ''' <summary>
        ''' StringDictionary compares keys without regard to case and stores them lower-cased, so
        ''' "Port" and "port" are the same entry.
        ''' </summary>
        Private _connectionParameters As New StringDictionary
        ''' <summary>
        ''' Connection parameters, which will be specific to _switchType.
        ''' See <see cref="Misc.Constants" /> for constants that can be used as parameters here.
        ''' </summary>
        ''' <remarks>Use this to specify e.g <see cref="Misc.Constants.SERIAL_PARITY" /></remarks>
        Public ReadOnly Property ConnectionParameters() As StringDictionary
            Get
                Return _connectionParameters
            End Get
        End Property

        Private _locationName As String
        Public Property LocationName() As String
            Get
                Return _locationName
            End Get
            Set(ByVal value As String)
                ' Only Nothing is rejected. An empty string is accepted as a location name.
                If value Is Nothing Then
                    Throw New SettingMissingException(Me, "location_name")
                End If

                _locationName = value
            End Set
        End Property

        ''' <summary>
        ''' Reserved location name. Any switch whose location matches it, in any case, shadows the
        ''' console.
        ''' </summary>
        Private Const SHADOWS_CONSOLE As String = "SHADOWSCONSOLE"
        ''' <summary>
        ''' Shadowing the console means that this IO can act whenever the user is
        ''' looking at the same system as LoneGunmanBeta.
        '''
        ''' In particular, it means that the operator at the console can use the
        ''' emergency switch to indicate that everything is well and an alert is
        ''' a false-alarm.
        '''
        ''' This guarantees that the operator will not repeatedly receive alerts
        ''' which cycle between "It's ok" and "Start shooting the panic cycle", and
        ''' help prevent operator disengagement.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ShadowsConsole() As Boolean
            Get
                'Application owner is "interested" if this host watches the console
                Return String.Compare(_locationName, Configuration.hardware_switch.SHADOWS_CONSOLE, True) = 0
            End Get
        End Property

        ''' <summary>
        ''' During upgrades to the schema, code may be in place to ensure that all 'Enabled'
        ''' instances watch the console. This is a legacy function, but remains ready-to-use in
        ''' case of schema changes/regressions etc.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ShadowConsole()
            ' Overwrites whatever location was set, so ShadowsConsole becomes True.
            _locationName = SHADOWS_CONSOLE
        End Sub

        'This is the default trigger for the device, to be read by the device's settings.

        Public Const DEFAULT_TRIGGER As Misc.PressModes = Misc.PressModes.SinglePress

        Private _trigger As Misc.PressModes = Misc.PressModes.SinglePress
        Public Property Trigger() As Misc.PressModes
            Get
                Return _trigger
            End Get
            Set(ByVal value As Misc.PressModes)
                _trigger = value
            End Set
        End Property

        ''' <summary>
        ''' These are functions rather than constants because a TimeSpan cannot be a Const in Visual
        ''' Basic.
        ''' </summary>
        Public Shared Function MIN_WITHIN() As TimeSpan
            Return TimeSpan.FromMilliseconds(100)
        End Function
        Public Shared Function DEFAULT_WITHIN() As TimeSpan
            Return TimeSpan.FromSeconds(1)
        End Function
        Private _within As TimeSpan = DEFAULT_WITHIN()
        ''' <summary>
        ''' If the switch is pressed <see cref="Threshold"/> times
        ''' within this period, it constitutes a multipress.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Within() As TimeSpan
            Get
                Return _within
            End Get
            Set(value As TimeSpan)
                ' Lower bound is 100 ms. TimeSpan.MaxValue leaves no practical upper bound.
                ValidateBetween("within", value, MIN_WITHIN(), TimeSpan.MaxValue)
                _within = value
            End Set
        End Property

        Private Const DEFAULT_THRESHOLD As Integer = 3
        Private Const MIN_THRESHOLD As Integer = 1
        Private _Threshold As Integer = DEFAULT_THRESHOLD
        ''' <summary>
        ''' How many times we have to see a press within <see cref="Within" />
        ''' for the device to report a multipress.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Threshold() As Integer
            Get
                Return _Threshold
            End Get
            Set(value As Integer)
                ' At least one press is needed. The default of 3 means three presses within
                ' Within.
                ValidateBetween("threshold", value, MIN_THRESHOLD, Integer.MaxValue)
                _Threshold = value
            End Set
        End Property

        Public Shared Function MIN_DISABLEDPERIODBETWEENPRESSES() As TimeSpan
            Return TimeSpan.FromMilliseconds(100)
        End Function
        Public Shared Function DEFAULT_DISABLEDPERIODBETWEENPRESSES() As TimeSpan
            Return TimeSpan.FromSeconds(1)
        End Function
        Private _DisabledPeriodBetweenPresses As TimeSpan = DEFAULT_DISABLEDPERIODBETWEENPRESSES()
        ''' <summary>
        ''' When a press has been registered, the switch is disabled for this period
        ''' to allow authentic users a head-start before buttonwatch resets the duress
        ''' counter for the facility.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DisabledPeriodBetweenPresses() As TimeSpan
            Get
                Return _DisabledPeriodBetweenPresses
            End Get
            Set(value As TimeSpan)
                ' Lower bound is 100 ms, the same as Within.
                ValidateBetween("disabled_period_between_presses", value, MIN_DISABLEDPERIODBETWEENPRESSES(), TimeSpan.MaxValue)
                _DisabledPeriodBetweenPresses = value
            End Set
        End Property

        Private Const DEFAULT_ENABLED As Boolean = True
        Private _enabled As Boolean = DEFAULT_ENABLED
        ''' <summary>
        ''' Is this emergency switch enabled?
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Enabled() As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
            End Set
        End Property

        Private Const DEFAULT_CUSTOMALERT_KEY As String = "customalert.default"
        Private _customAlertKey As String = DEFAULT_CUSTOMALERT_KEY
        ''' <summary>
        ''' The name of the alert that will sound for this trigger
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CustomAlertKey() As String
            Get
                Return _customAlertKey
            End Get
            Set(value As String)
                _customAlertKey = value
            End Set
        End Property

        ''' <summary>
        ''' Values from the file go through the property setters, so the same range and null checks
        ''' apply as for code that sets them.
        ''' </summary>
        Public Sub Load(ByVal nav As XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then Throw New System.ArgumentNullException("nav")

            ' The element name must match the class name exactly, i.e. <hardware_switch>.
            If nav.Name <> Me.GetType.Name Then
                Throw New Exception(String.Format("<{0}> element expected", Me.GetType.Name))
            End If

            Me.SwitchType = CType(FetchEnum(nav, "switch_type", GetType(Misc.HardwareSwitchTypes), Misc.HardwareSwitchTypes.BigGreenButton, False), Misc.HardwareSwitchTypes)

            ' Cleared first so that parameters from an earlier load do not survive into this one.
            Me.ConnectionParameters.Clear()
            For Each param As hardware_switch_connection_parameter In FetchList(nav, GetType(hardware_switch_connection_parameter))
                ' StringDictionary.Add throws on a duplicate key, and keys differing only in case
                ' count as duplicates.
                Me.ConnectionParameters.Add(param.Key, param.Value)
            Next

            Me.LocationName = FetchString(nav, "location_name")
            Me.Trigger = CType(FetchEnum(nav, "trigger", GetType(Misc.PressModes), Misc.PressModes.SinglePress, False), Misc.PressModes)
            Me.Within = FetchTimespan(nav, "within", DEFAULT_WITHIN())
            Me.Threshold = FetchInt(nav, "threshold", DEFAULT_THRESHOLD)
            Me.DisabledPeriodBetweenPresses = FetchTimespan(nav, "disabled_period_between_presses", DEFAULT_DISABLEDPERIODBETWEENPRESSES())
            Me.Enabled = FetchBoolean(nav, "enabled", DEFAULT_ENABLED)
            Me.CustomAlertKey = FetchString(nav, "custom_alert_key", DEFAULT_CUSTOMALERT_KEY)
        End Sub

        Public Sub Persist(ByVal nav As XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then Throw New System.ArgumentNullException("nav")

            Put(nav, "switch_type", Me.SwitchType)

            ' For an empty dictionary this declares params(-1), which is a zero-length array.
            Dim params(Me.ConnectionParameters.Count - 1) As hardware_switch_connection_parameter
            Dim idx As Integer = -1
            For Each key As String In Me.ConnectionParameters.Keys
                idx += 1
                params(idx) = New hardware_switch_connection_parameter(key, Me.ConnectionParameters.Item(key))
            Next
            ' Each entry is written as its own hardware_switch_connection_parameter element, the
            ' same shape Load reads back.
            PutList(nav, GetType(hardware_switch_connection_parameter), params)

            Put(nav, "location_name", Me.LocationName)
            Put(nav, "trigger", Me.Trigger)
            Put(nav, "within", Me.Within)
            ' Threshold and Enabled are written as text. CStr(True) gives "True".
            Put(nav, "threshold", CStr(Me.Threshold))
            Put(nav, "disabled_period_between_presses", Me.DisabledPeriodBetweenPresses)
            Put(nav, "enabled", CStr(Me.Enabled))
            Put(nav, "custom_alert_key", CustomAlertKey)
        End Sub

        Public Overrides Function Equals(ByVal obj As System.Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            If System.Object.ReferenceEquals(Me, obj) Then
                Return True
            End If
            If Me.GetType IsNot obj.GetType Then
                Return False
            End If
            Dim rhs As hardware_switch = DirectCast(obj, hardware_switch)

            ' Covers every persisted field. Connection parameters are compared separately below.
            If (Me.SwitchType <> rhs.SwitchType _
                            OrElse Me.LocationName <> rhs.LocationName _
                            OrElse Me.Trigger <> rhs.Trigger _
                            OrElse Me.Within <> rhs.Within _
                            OrElse Me.Threshold <> rhs.Threshold _
                            OrElse Me.DisabledPeriodBetweenPresses <> rhs.DisabledPeriodBetweenPresses _
                            OrElse Me.Enabled <> rhs.Enabled _
                            OrElse Me.CustomAlertKey <> rhs.CustomAlertKey) Then Return False
            If Not obrenix.lib.Misc.StringDictionaryEqual(Me.ConnectionParameters, rhs.ConnectionParameters) Then
                Return False
            End If
            rhs = Nothing
            Return True
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Me.SwitchType.GetHashCode() Xor Me.ConnectionParameters.Count.GetHashCode() Xor If(Me.LocationName, "").GetHashCode() Xor Me.Trigger.GetHashCode() Xor Me.Within.GetHashCode() Xor Me.Threshold.GetHashCode() Xor Me.DisabledPeriodBetweenPresses.GetHashCode() Xor Me.Enabled.GetHashCode() Xor If(Me.CustomAlertKey, "").GetHashCode()
        End Function

        ''' <summary>
        ''' The Big Green Button shadows the console by default. All other settings keep their field
        ''' defaults.
        ''' </summary>
        Public Shared Function BigGreenButton() As hardware_switch
            Dim hs As New hardware_switch
            hs.SwitchType = Misc.HardwareSwitchTypes.BigGreenButton
            hs.ShadowConsole()
            Return hs
        End Function

    End Class


End Namespace
