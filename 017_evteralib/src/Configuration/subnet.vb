' Describes one subnet as settings: a name, an IP network address parsed by the IPNetwork library,
' and a discovery thread count limited to 1 through 255. Load reads these from a <subnet> element
' and Persist writes them back as text. The private interface methods forward to those Friend
' methods, so outside the assembly they are reached only through IPersistableSettings.
Imports LukeSkywalker.IPNetwork

Namespace Configuration
    ''' <summary>
    ''' The details of one subnet from which the host can obtain protection
    ''' </summary>
    Public Class subnet
        Inherits abstract_settings
        Implements IPersistableSettings

        Private _name As String

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Private _address As IPNetwork

        Public Property Address() As IPNetwork
            Get
                Return _address
            End Get
            Set(ByVal value As IPNetwork)
                ' Nothing is refused here, but Load fills _address directly through TryParse and
                ' so bypasses this check.
                If value Is Nothing Then
                    Throw New ArgumentNullException("address")
                End If
                _address = value
            End Set
        End Property

        Public Const MIN_THREADS_DURING_DISCOVERY As Integer = 1
        Public Const DEFAULT_THREADS_DURING_DISCOVERY As Integer = 1
        Public Const MAX_THREADS_DURING_DISCOVERY As Integer = 255

        Private _threadsDuringDiscovery As Integer = DEFAULT_THREADS_DURING_DISCOVERY

        Public Property ThreadsDuringDiscovery() As Integer
            Get
                Return _threadsDuringDiscovery
            End Get
            Set(ByVal value As Integer)
                ' The value is checked against MIN and MAX under its XML element name before it is
                ' stored.
                ValidateBetween("threads_during_discovery", value, MIN_THREADS_DURING_DISCOVERY, MAX_THREADS_DURING_DISCOVERY)
                _threadsDuringDiscovery = value
            End Set
        End Property

        ''' <exclude />
        Friend Sub Load(ByVal nav As System.Xml.XPath.XPathNavigator)
            If nav Is Nothing Then
                Throw New ArgumentNullException("nav")
            End If
            If nav.Name <> Me.GetType().Name Then
                Throw New Exception(String.Format("<{0}> element expected", Me.GetType().Name))
            End If
            Name = FetchString(nav, "name")
            Dim addressText = FetchString(nav, "address")
            ' TryParse writes straight into _address; when the text cannot be parsed, a
            ' SettingFormatException names the element and the offending text.
            If Not IPNetwork.TryParse(addressText, _address) Then
                Throw New SettingFormatException(Me, "address", addressText)
            End If
            ' An absent element gives the default of 1; a stored value outside 1..255 fails in the
            ' property setter.
            ThreadsDuringDiscovery = FetchInt(nav, "threads_during_discovery", DEFAULT_THREADS_DURING_DISCOVERY)
        End Sub

        Private Sub PersistableSettingsLoad(ByVal nav As Xml.XPath.XPathNavigator) Implements IPersistableSettings.Load
            Load(nav)
        End Sub

        ''' <exclude />
        Friend Sub Persist(ByVal nav As System.Xml.XPath.XPathNavigator)
            If nav Is Nothing Then
                Throw New ArgumentNullException("nav")
            End If
            Put(nav, "name", Me.Name)
            ' The address is written as its ToString text, so Address must have been set before
            ' Persist.
            Put(nav, "address", Me.Address.ToString())
            Put(nav, "threads_during_discovery", CStr(Me.ThreadsDuringDiscovery))
        End Sub

        Private Sub PersistableSettingsPersist(ByVal nav As Xml.XPath.XPathNavigator) Implements IPersistableSettings.Persist
            Persist(nav)
        End Sub

    End Class

End Namespace
