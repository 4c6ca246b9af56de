' Keeps per-user preferences in an XML file in the user's application data folder: the alarm sound
' switch, a hotkey with modifiers, two custom alert keys, a display name and an integer
' adjustment. Fetch hands out one cached instance, loading it from disk on first use or after
' ForceRefresh marks it stale. FetchEmpty swaps the cache for defaults and can delete the file.
' FromXML builds separate instances that are not cached. The Load and Persist overrides map each
' field to a named XML value, so the two must use the same names.
Imports evtera.lib.Support

Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.XPath

Namespace Configuration

	''' <summary>
	'''   Preference settings that are usage-controlled on a user basis, as opposed
	'''   to instance basis.  This may or may not be the same.
	''' </summary>
	Public Class shared_user_settings

		Inherits abstract_settings_file

#Disable Warning IDE0052 ' Remove unread private members
		''' <summary>
		''' Cache shared by Fetch, FetchEmpty and ForceRefresh. FromXML never sets it.
		''' </summary>
		Private Shared _instance As shared_user_settings = Nothing
#Enable Warning IDE0052 ' Remove unread private members

#Region " sound across all "

		Public Const DEFAULT_PLAY_ALARM_SOUND As Boolean = True

		Private _playAlarmSound As Boolean = DEFAULT_PLAY_ALARM_SOUND

		Public Property PlayAlarmSound() As Boolean
			Get
				Return _playAlarmSound
			End Get

			Set(ByVal value As Boolean)
				_playAlarmSound = value
			End Set
		End Property

#End Region

#Region " hotkey across all "

		Private Const DEFAULT_TRIGGEREDBYHOTKEY As Keys = Keys.None

		''' <summary>
		''' The key and its modifiers are kept together as one Keys value. The property wraps and
		''' unwraps it through HotkeyAndModifiers.
		''' </summary>
		Private _triggeredByHotKey As Keys = DEFAULT_TRIGGEREDBYHOTKEY

		Public Property TriggeredByHotkeyAndModifiers() As HotkeyAndModifiers
			Get
				Return New HotkeyAndModifiers(_triggeredByHotKey)
			End Get

			Set(ByVal value As HotkeyAndModifiers)
				_triggeredByHotKey = value.Combined
			End Set
		End Property

#End Region

#Region " custom alert key across all "

		Private _defaultCustomAlertKey As String = "customalert.default"

		''' <summary>
		''' Declared without a type, so the property is Object. Assigning it converts the value into
		''' the String field.
		''' </summary>
		Public Property DefaultCustomAlertKey()
			Get
				Return _defaultCustomAlertKey
			End Get
			Set(ByVal value)
				_defaultCustomAlertKey = value
			End Set
		End Property

		Private _currentCustomAlertKey As String = "customalert.default"

		Public Property CurrentCustomAlertKey()
			Get
				Return _currentCustomAlertKey
			End Get
			Set(ByVal value)
				_currentCustomAlertKey = value
			End Set
		End Property

#End Region

#Region " synthetic colleagues across all "

		Private Const SYNTHETIC_COLLEAGUE_ADJUSTMENT As Integer = 0

		Private _syntheticColleagueAdjustment As Integer = SYNTHETIC_COLLEAGUE_ADJUSTMENT

		Public Property SyntheticColleagueAdjustment() As Integer
			Get
				Return _syntheticColleagueAdjustment
			End Get

			Set(ByVal value As Integer)
				_syntheticColleagueAdjustment = value
			End Set
		End Property

#End Region

#Region " my display name "

		Private _myDisplayName As String

		Public Property MyDisplayName()
			Get
				' A null or empty stored name falls back to the current Windows user name.
				If (String.IsNullOrEmpty(_myDisplayName)) Then
					Return Environment.UserName
				End If

				Return _myDisplayName
			End Get
			Set(ByVal value)
				' A name equal to Environment.UserName is cleared rather than stored, so the
				' getter keeps following the account name. For example, setting the current user's
				' own name stores Nothing, and Persist then writes Nothing.
				If (value = String.Empty OrElse value = Environment.UserName) Then
					_myDisplayName = Nothing
				Else
					_myDisplayName = value
				End If
			End Set
		End Property

#End Region

		''' <summary>
		''' Set only by ForceRefresh. A new instance starts with False, so replacing the cache in
		''' Fetch also clears the flag.
		''' </summary>
		Private _refreshOnNextFetch As Boolean

		Public Overrides Function FullPath() As String
			Return Path.Combine(MyFolders.UserApplicationData(), "shared.xml")

		End Function

		Public Shared Sub ForceRefresh()
			If (_instance IsNot Nothing) Then
				_instance._refreshOnNextFetch = True
			End If
		End Sub

		Public Shared Function FetchEmpty(killExisting As Boolean) As shared_user_settings
			_instance = New shared_user_settings

			If (killExisting) Then
				' The old instance has already been replaced, so the defaults are what the cache
				' holds after the file is removed.
				File.Delete(_instance.FullPath())
			End If

			Return _instance
		End Function

		Public Shared Function Fetch() As shared_user_settings
			' A refresh builds a new object. Callers still holding the previous reference keep its
			' old values.
			If (_instance Is Nothing OrElse _instance._refreshOnNextFetch) Then
				_instance = New shared_user_settings

				If (_instance.Exists()) Then
					_instance.Load()
				End If
			End If

			Return _instance
		End Function

		Public Shared Function FromXML(ByVal xml As String) As shared_user_settings
			' An empty string is rejected the same way as null.
			If (String.IsNullOrEmpty(xml)) Then
				Throw New ArgumentNullException("xml")
			End If

			Dim ret As shared_user_settings = New shared_user_settings

			Using sr As StringReader = New StringReader(xml)
				ret.Load(sr)

				Return ret
			End Using
		End Function

		Public Shared Function FromXML(ByVal reader As TextReader) As shared_user_settings
			If (reader Is Nothing) Then
				Throw New ArgumentNullException("reader")
			End If

			Dim ret As shared_user_settings = New shared_user_settings

			ret.Load(reader)

			Return ret
		End Function

		Protected Overrides Sub Load(ByVal nav As XPathNavigator)
			If (nav Is Nothing) Then
				Throw New ArgumentNullException("nav")
			End If

			' The root element must be named after the runtime type, for example
			' shared_user_settings for this class.
			If (nav.Name <> Me.GetType().Name) Then
				Throw New Exception(String.Format("<{0}> element expected", Me.GetType().Name))
			End If

			PlayAlarmSound = FetchBoolean(nav, "play_alarm_sound", DEFAULT_PLAY_ALARM_SOUND)

			' No fallback value is passed here, unlike the other fields, so a missing element is
			' handled however FetchEnum decides.
			_triggeredByHotKey = FetchEnum(nav, "triggered_by_hot_key", GetType(Keys))

			_defaultCustomAlertKey = FetchString(nav, "default_custom_alert_key", "customalert.default")
			_currentCustomAlertKey = FetchString(nav, "current_custom_alert_key", "customalert.default")

			_myDisplayName = FetchString(nav, "my_display_name", Nothing)

			_syntheticColleagueAdjustment = FetchInt(nav, "synthetic_colleague_adjustment", SYNTHETIC_COLLEAGUE_ADJUSTMENT)
		End Sub

		Protected Overrides Sub Persist(ByVal nav As XPathNavigator)
			If (nav Is Nothing) Then
				Throw New ArgumentNullException("nav")
			End If

			' CType turns the Boolean into "True" or "False".
			Put(nav, "play_alarm_sound", CType(PlayAlarmSound, String))
			Put(nav, "triggered_by_hot_key", _triggeredByHotKey)

			Put(nav, "default_custom_alert_key", _defaultCustomAlertKey)
			Put(nav, "current_custom_alert_key", _currentCustomAlertKey)

			Put(nav, "my_display_name", _myDisplayName)

			Put(nav, "synthetic_colleague_adjustment", CStr(_syntheticColleagueAdjustment))
		End Sub

		Public Sub New()
			MyBase.New(Options.verifyXMLForProperSyntax)
		End Sub
	End Class

End Namespace
