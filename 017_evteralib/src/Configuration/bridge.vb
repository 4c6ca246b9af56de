' Describes the bridge connection: a ping interval limited to 0..3600 seconds and an endpoint URL.
' Both are read from and written to child elements of a <bridge> element through the
' abstract_settings helpers. Missing values fall back to the defaults.
Imports System.Xml
Imports System.Xml.XPath

Namespace Configuration

    Public Class bridge
        Inherits abstract_settings
        Implements IPersistableSettings

        Const MIN_PING_FREQUENCY_SECS As Integer = 0
        Const MAX_PING_FREQUENCY_SECS As Integer = 3600     ' once an hour

        Private _pingFrequencySecs As Integer = DEFAULT_PING_FREQUENCY_SECS
        Public Const DEFAULT_PING_FREQUENCY_SECS As Integer = 30
        Public Property PingFrequencySecs As Integer
            Get
                Return _pingFrequencySecs
            End Get
            Set(value As Integer)
                ' Checked against 0..3600 before the field is assigned; Load also goes through
                ' this setter.
                ValidateBetween("ping_frequency_secs", value, MIN_PING_FREQUENCY_SECS, MAX_PING_FREQUENCY_SECS)
                _pingFrequencySecs = value
            End Set
        End Property

        Private _url As Uri = DEFAULT_URL()

        ''' <summary>
        ''' A new Uri is built on each call: scheme ircs, port 443.
        ''' </summary>
        Public Function DEFAULT_URL() As Uri
            Dim ub = New UriBuilder
            ub.Scheme = "ircs"
            ub.Host = "bridge-a-euw1.vendor.example"
            ub.Port = 443
            Return ub.Uri
        End Function

        Public Property URL() As Uri
            Get
                Return _url
            End Get
            Set(value As Uri)
                _url = value
            End Set
        End Property

        Public Sub Load(nav As System.Xml.XPath.XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            If nav.Name <> Me.GetType().Name Then
                Throw New Exception(String.Format("{0} element expected", Me.GetType.Name))
            End If

            PingFrequencySecs = FetchInt(nav, "ping_frequency_secs", DEFAULT_PING_FREQUENCY_SECS)
            ' Only absolute URIs are requested; the default URL is passed as the fallback.
            URL = FetchURI(nav, "url", UriKind.Absolute, DEFAULT_URL())
        End Sub

        Public Sub Persist(nav As System.Xml.XPath.XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            Put(nav, "ping_frequency_secs", PingFrequencySecs)
            Put(nav, "url", URL)
        End Sub

        ''' <summary>
        ''' Returns a fresh instance with default field values, typed as Object.
        ''' </summary>
        Public Shared Function [Default]() As Object
            Return New bridge()
        End Function
    End Class
End Namespace
