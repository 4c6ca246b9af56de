' Describes one alert type: key, display name, hint, image, whether it can be responded to, a
' display sequence, a repeat interval, and two tip settings. Load and Persist map each property to
' a child element of the same snake_case name under <custom_alert>. Each tip setting is a string
' that is either a marker or literal text. GetTipSource turns it into a SourceOfTip value. Default
' gives the built-in alert that custom_alert_list falls back to.
Imports System.Xml.XPath

Namespace Configuration
    Public Class custom_alert
        Inherits abstract_settings
        Implements IPersistableSettings

        Public Const DEFAULT_KEY As String = "customalert.default"

        Private _key As String
        Public Property Key As String
            Get
                Return _key
            End Get
            Set(value As String)
                _key = value
            End Set
        End Property

        Public ReadOnly Property IsDefault As Boolean
            Get
                ' The "System-Defined" literal also matches the category name given by
                ' group_category_permission.Default.
                Return _key = DEFAULT_KEY OrElse _key = "System-Defined"
            End Get
        End Property

        Private _displayName As String
        Public Property DisplayName As String
            Get
                Return _displayName
            End Get
            Set(value As String)
                _displayName = value
            End Set
        End Property

        ''' <summary>
        ''' Doubles each ampersand so that it is shown literally rather than read as a shortcut-key
        ''' marker, e.g. "R&amp;D" becomes "R&amp;&amp;D".
        ''' </summary>
        Public ReadOnly Property DisplayNameShortcutCharEscaped As String
            Get
                If _displayName Is Nothing Then Return Nothing
                Return _displayName.Replace("&", "&&")
            End Get
        End Property

        Private _imageResourceName As String
        Public Property ImageResourceName As String
            Get
                Return _imageResourceName
            End Get
            Set(value As String)
                _imageResourceName = value
            End Set
        End Property

        Private _hint As String
        Public Property Hint As String
            Get
                Return _hint
            End Get
            Set(value As String)
                _hint = value
            End Set
        End Property

        Private _canRespondTo As Boolean
        Public Property CanRespondTo As Boolean
            Get
                Return _canRespondTo
            End Get
            Set(value As Boolean)
                _canRespondTo = value
            End Set
        End Property

        Const MIN_SEQUENCE As UInt16 = 0
        Const MAX_SEQUENCE As UInt16 = 65535
        ''' <summary>
        ''' The default sequence is the maximum, 65535, which doubles as "no sequence stated".
        ''' </summary>
        Const DEFAULT_SEQUENCE As UInt16 = MAX_SEQUENCE

        Private _sequence As UInt16 = MAX_SEQUENCE
        Public Property Sequence As UInt16
            Get
                Return _sequence
            End Get
            Set(value As UInt16)
                ValidateBetween("sequence", value, MIN_SEQUENCE, MAX_SEQUENCE)
                _sequence = value
            End Set
        End Property

        Public ReadOnly Property IsSequenceStated As Boolean
            Get
                ' False for both an unset and an explicitly loaded 65535, since the two cannot be
                ' told apart.
                Return _sequence <> MAX_SEQUENCE
            End Get
        End Property

        Const DEFAULT_SECS_BEFORE_REPEATING As Integer = 5
        Const MIN_SECS_BEFORE_REPEATING As Integer = 0
        Const MAX_SECS_BEFORE_REPEATING As Integer = 86400

        Private _secsBeforeRepeating As Integer = DEFAULT_SECS_BEFORE_REPEATING
        Public Property SecsBeforeRepeating As Integer
            Get
                Return _secsBeforeRepeating
            End Get
            Set(value As Integer)
                ValidateBetween("secs_before_repeating", value, MIN_SECS_BEFORE_REPEATING, MAX_SECS_BEFORE_REPEATING)
                _secsBeforeRepeating = value
            End Set
        End Property

        ''' <summary>
        ''' Tip strings use markers: "." suppresses the tip, "*" takes it from the resource file,
        ''' and any other text is the tip itself.
        ''' </summary>
        Const DEFAULT_TIP_WHEN_TRIGGERED As String = SUPPRESS
        Private _tipWhenTriggered As String = DEFAULT_TIP_WHEN_TRIGGERED
        Public Property TipWhenTriggered As String
            Get
                Return _tipWhenTriggered
            End Get
            Set(value As String)
                _tipWhenTriggered = value
            End Set
        End Property

        Private Shared Function GetTipSource(t As String) As SourceOfTip
            ' A Nothing tip string makes the SourceOfTip properties throw, because the setters
            ' accept Nothing.
            If t Is Nothing Then Throw New ArgumentNullException("t")
            If t = SUPPRESS Then
                Return SourceOfTip.None
            ElseIf t = RESOURCEFILE Then
                Return SourceOfTip.ResourceFile
            Else
                Return SourceOfTip.Configuration
            End If
        End Function

        Public ReadOnly Property SourceOfTipWhenTriggered As SourceOfTip
            Get
                Return GetTipSource(_tipWhenTriggered)
            End Get
        End Property

        Const SUPPRESS As String = "."
        Const RESOURCEFILE As String = "*"
        Enum SourceOfTip
            None
            ResourceFile
            Configuration
        End Enum

        ''' <summary>
        ''' Unlike the normal tip, which is suppressed by default, this one defaults to the resource
        ''' file.
        ''' </summary>
        Const DEFAULT_TIP_WHEN_TRIGGERED_IF_COLLEAGUES_UNAVAILABLE As String = RESOURCEFILE
        Private _tipWhenTriggeredIfColleaguesUnavailable As String = DEFAULT_TIP_WHEN_TRIGGERED_IF_COLLEAGUES_UNAVAILABLE
        Public Property TipWhenTriggeredIfColleaguesUnavailable As String
            Get
                Return _tipWhenTriggeredIfColleaguesUnavailable
            End Get
            Set(value As String)
                _tipWhenTriggeredIfColleaguesUnavailable = value
            End Set
        End Property

        Public ReadOnly Property SourceOfTipWhenTriggeredIfColleaguesUnavailable As SourceOfTip
            Get
                Return GetTipSource(_tipWhenTriggeredIfColleaguesUnavailable)
            End Get
        End Property

        Public Sub Load(nav As System.Xml.XPath.XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            If nav.Name <> Me.GetType().Name Then
                Throw New Exception(String.Format("{0} element expected", Me.GetType.Name))
            End If

            ' Key, display name, hint and image name have no fallback passed; CanRespondTo
            ' defaults to True when absent.
            Key = FetchString(nav, "key")
            CanRespondTo = FetchBoolean(nav, "can_respond_to", True)
            DisplayName = FetchString(nav, "display_name")
            Hint = FetchString(nav, "hint")
            ImageResourceName = FetchString(nav, "image_resource_name")
            SecsBeforeRepeating = FetchInt(nav, "secs_before_repeating", DEFAULT_SECS_BEFORE_REPEATING)
            ' The integer read is converted to UInt16 on assignment before the range check.
            Sequence = FetchInt(nav, "sequence", DEFAULT_SEQUENCE)
            TipWhenTriggered = FetchString(nav, "tip_when_triggered", DEFAULT_TIP_WHEN_TRIGGERED)
            TipWhenTriggeredIfColleaguesUnavailable = FetchString(nav, "tip_when_triggered_if_colleagues_unavailable", DEFAULT_TIP_WHEN_TRIGGERED_IF_COLLEAGUES_UNAVAILABLE)
        End Sub

        ''' <summary>
        ''' Writes the same element names that Load reads, so a persisted alert round-trips.
        ''' </summary>
        Public Sub Persist(nav As System.Xml.XPath.XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            Put(nav, "key", Key)
            Put(nav, "can_respond_to", CanRespondTo)
            Put(nav, "display_name", DisplayName)
            Put(nav, "hint", Hint)
            Put(nav, "image_resource_name", ImageResourceName)
            Put(nav, "secs_before_repeating", SecsBeforeRepeating)
            Put(nav, "sequence", Sequence)
            Put(nav, "tip_when_triggered", TipWhenTriggered)
            Put(nav, "tip_when_triggered_if_colleagues_unavailable", TipWhenTriggeredIfColleaguesUnavailable)
        End Sub

        ''' <summary>
        ''' Sequence, repeat interval and both tip settings keep their field defaults (65535, 5 s,
        ''' ".", "*").
        ''' </summary>
        Public Shared Function [Default]() As custom_alert
            Dim d As New custom_alert
            d.Key = DEFAULT_KEY
            d.CanRespondTo = True
            d.DisplayName = "Assistance Required"
            d.Hint = "Assistance required!"
            d.ImageResourceName = String.Empty
            Return d
        End Function

        ''' <summary>
        ''' Same as Default, so its key is DEFAULT_KEY rather than "System-Defined"; IsDefault is
        ''' true for it either way.
        ''' </summary>
        Public Shared Function SystemDefined() As custom_alert
            Return [Default]()
        End Function
    End Class
End Namespace
