Namespace Configuration
    ''' <summary>
    ''' An entry in the escalation path for this booth ; when this condition is met, use the specified escalation path
    ''' </summary>
    Public Class [when]
        Inherits abstract_settings
        Implements IPersistableSettings

        Private _keys As New CustomAlertKeyList
        Private _useEscalationPathId As String

        ''' <summary>
        ''' the emergency category must have at least one of these keys set for this entry to apply
        ''' </summary>
        Public Property Keys() As CustomAlertKeyList
            Get
                Return _keys
            End Get
            Set(ByVal value As CustomAlertKeyList)
                ' Keys must not be set to Nothing, because Load and Persist use it without
                ' checking.
                _keys = value
            End Set
        End Property

        ''' <summary>
        ''' one of the booth escalation paths set up for the settings file
        ''' </summary>
        Public Property UseEscalationPathId() As String
            Get
                Return _useEscalationPathId
            End Get
            Set(ByVal value As String)
                ' Nothing means no path is chosen and is allowed, but an empty string is rejected.
                ' Load passes Nothing as the default, so a missing element does not throw.
                If (value IsNot Nothing) AndAlso (value = String.Empty) Then
                    Throw New SettingFormatException(Me, "use_escalation_path_id", value)
                End If
                _useEscalationPathId = value
            End Set
        End Property

        ''' <exclude />
        Public Sub Load(ByVal nav As System.Xml.XPath.XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then
                Throw New ArgumentNullException("nav")
            End If
            If nav.Name <> Me.GetType().Name Then
                Throw New Exception(String.Format("<{0}> element expected", Me.GetType().Name))
            End If
            ' Keys are cleared first so that loading into a reused instance replaces the keys
            ' rather than appending to them. They are added in document order.
            Keys.Clear()
            For Each key As System.Xml.XPath.XPathNavigator In nav.Select("key_list/key")
                Keys.Add(key.Value)
            Next
            UseEscalationPathId = FetchString(nav, "use_escalation_path_id", Nothing)
        End Sub

        ''' <exclude />
        Public Sub Persist(ByVal nav As System.Xml.XPath.XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then
                Throw New ArgumentNullException("nav")
            End If
            PutList(nav, "key", "key_list", _keys.ToArray())
            Put(nav, "use_escalation_path_id", UseEscalationPathId)
        End Sub

    End Class

End Namespace
