' Holds the application-wide settings kept in global.xml under the application data folder:
' service URLs, developer flags, certificate trust, and an encryption key and IV. Fetch returns a
' cached shared instance, loading the file only when it exists, so a missing file yields the
' defaults. ForceRefresh makes the next Fetch rebuild and reload. FromXML builds instances from
' text instead of the file. Load assigns fields directly with per-element defaults, which is how
' the read-only properties get their values. Persist writes every field back.
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath

Namespace Configuration
    Public Class global_settings
        Inherits abstract_settings_file

        Const DEFAULT_API As String = "https://api.vendor.example"

        Private _api As Uri = New Uri(DEFAULT_API)
        Public Property Api As Uri
            Get
                Return _api
            End Get
            Set(value As Uri)
                _api = value
            End Set
        End Property

        ''' <summary>
        ''' DevAids, DownloadLicenceFrom, TrustSelfSignedCertificates and MyEVTERADotCom are
        ''' read-only, and only Load sets them.
        ''' </summary>
        Private _devAids As Boolean = False
        Public ReadOnly Property DevAids As Boolean
            Get
                Return _devAids
            End Get
        End Property

        ''' <summary>
        ''' The {siteid} and {random} placeholders are kept as literal text inside the Uri.
        ''' </summary>
        Const DEFAULT_DOWNLOAD_SITE_CONFIGURATION_FROM As String = "https://sconfig.vendor.example/{siteid}/site.xml?Random={random}"
        Private _downloadSiteConfigurationFrom As Uri = New Uri(DEFAULT_DOWNLOAD_SITE_CONFIGURATION_FROM)
        Public Property DownloadSiteConfigurationFrom As Uri
            Get
                Return _downloadSiteConfigurationFrom
            End Get
            Set(value As Uri)
                _downloadSiteConfigurationFrom = value
            End Set
        End Property

        Const DEFAULT_DOWNLOAD_LICENCE_FROM As String = "https://licence.vendor.example/index.php"
        Private _downloadLicenceFrom As Uri = New Uri(DEFAULT_DOWNLOAD_LICENCE_FROM)
        Public ReadOnly Property DownloadLicenceFrom As Uri
            Get
                Return _downloadLicenceFrom
            End Get
        End Property

        Const DEFAULT_TRUST_SELF_SIGNED_CERTIFICATES As Boolean = False
        Private _trustSelfSignedCertificates As Boolean = DEFAULT_TRUST_SELF_SIGNED_CERTIFICATES
        Public ReadOnly Property TrustSelfSignedCertificates As Boolean
            Get
                Return _trustSelfSignedCertificates
            End Get
        End Property

        Const DEFAULT_MY_EVTERA As String = "https://my.vendor.example/"
        Private _myEVTERADotCom As Uri = New Uri(DEFAULT_MY_EVTERA)
        Public ReadOnly Property MyEVTERADotCom As Uri
            Get
                Return _myEVTERADotCom
            End Get
        End Property

        ''' <summary>
        ''' Default 32-byte key, used when my_evtera_dot_com_encryption_key is absent.
        ''' </summary>
        Private Shared DEFAULT_MY_EVTERA_DOT_COM_ENCRYPTION_KEY() As Byte = {
            &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0,
            &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Private _myEvteraDotComEncryptionKey() As Byte = DEFAULT_MY_EVTERA_DOT_COM_ENCRYPTION_KEY
        Public Property MyEvteraDotComEncryptionKey() As Byte()
            Get
                Return _myEvteraDotComEncryptionKey
            End Get
            Set(value As Byte())
                _myEvteraDotComEncryptionKey = value
            End Set
        End Property

        ''' <summary>
        ''' Default 16-byte IV, used when my_evtera_dot_com_encryption_iv is absent.
        ''' </summary>
        Private Shared DEFAULT_MY_EVTERA_DOT_COM_ENCRYPTION_IV() As Byte = {
            &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Private _myEvteraDotComEncryptionIV() As Byte = DEFAULT_MY_EVTERA_DOT_COM_ENCRYPTION_IV
        Public Property MyEvteraDotComEncryptionIV() As Byte()
            Get
                Return _myEvteraDotComEncryptionIV
            End Get
            Set(value As Byte())
                _myEvteraDotComEncryptionIV = value
            End Set
        End Property

        Private Shared _instance As global_settings = Nothing
        Private _refreshOnNextFetch As Boolean
        ''' <summary>
        ''' Only marks the current instance; with no instance yet, the first Fetch loads anyway.
        ''' </summary>
        Public Shared Sub ForceRefresh()
            If _instance IsNot Nothing Then _instance._refreshOnNextFetch = True
        End Sub

        Public Shared Function Fetch() As global_settings
            ' A refresh replaces the shared instance, so references obtained earlier keep their
            ' old values.
            If _instance Is Nothing OrElse _instance._refreshOnNextFetch Then
                _instance = New global_settings()
                If _instance.Exists Then
                    _instance.Load()
                End If
            End If
            Return _instance
        End Function

        Public Shared Function FromXML(xml As String) As global_settings
            ' An empty string is rejected with ArgumentNullException as well.
            If String.IsNullOrEmpty(xml) Then
                Throw New ArgumentNullException("xml")
            End If

            Dim g As New global_settings()
            Using sr = New StringReader(xml)
                ' Goes through abstract_settings_file.Load(TextReader), so the root must be
                ' <global_settings>.
                g.Load(sr)
                Return g
            End Using
        End Function

        Public Overrides Function FullPath() As String
            Return Path.Combine(MyFolders.ApplicationData, FILE_TO_SAVE_TO)
        End Function

        Public Shared Function FromXML(reader As TextReader) As global_settings
            If reader Is Nothing Then
                Throw New ArgumentNullException("reader")
            End If

            Dim g As New global_settings()
            g.Load(reader)
            Return g
        End Function

        Const FILE_TO_SAVE_TO As String = "global.xml"

        ''' <summary>
        ''' Assigns fields directly rather than through setters; malformed URL text makes the Uri
        ''' constructor throw.
        ''' </summary>
        Protected Overrides Sub Load(nav As XPathNavigator)
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            If nav.Name <> Me.GetType().Name Then
                Throw New Exception(String.Format("<{0}> element expected", Me.GetType().Name))
            End If

            _api = New Uri(FetchString(nav, "api", DEFAULT_API))
            _devAids = FetchBoolean(nav, "dev_aids", False)
            _downloadSiteConfigurationFrom = New Uri(FetchString(nav, "download_site_configuration_from", DEFAULT_DOWNLOAD_SITE_CONFIGURATION_FROM))
            _downloadLicenceFrom = New Uri(FetchString(nav, "download_licence_from", DEFAULT_DOWNLOAD_LICENCE_FROM))
            _trustSelfSignedCertificates = FetchBoolean(nav, "trust_self_signed_certificates", DEFAULT_TRUST_SELF_SIGNED_CERTIFICATES)
            ' The value is taken from my_evtera_dot_com, then from view_licence, then from the
            ' default.
            _myEVTERADotCom = New Uri(FetchString(nav, "my_evtera_dot_com", FetchString(nav, "view_licence", DEFAULT_MY_EVTERA)))
            _myEvteraDotComEncryptionKey = FetchBytes(nav, "my_evtera_dot_com_encryption_key", DEFAULT_MY_EVTERA_DOT_COM_ENCRYPTION_KEY)
            _myEvteraDotComEncryptionIV = FetchBytes(nav, "my_evtera_dot_com_encryption_iv", DEFAULT_MY_EVTERA_DOT_COM_ENCRYPTION_IV)
        End Sub

        Protected Overrides Sub Persist(nav As XPathNavigator)
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            Put(nav, "api", _api)
            ' CStr writes the booleans as "True" or "False".
            Put(nav, "dev_aids", CStr(_devAids))
            Put(nav, "download_site_configuration_from", _downloadSiteConfigurationFrom)
            Put(nav, "download_licence_from", _downloadLicenceFrom)
            Put(nav, "trust_self_signed_certificates", CStr(_trustSelfSignedCertificates))
            Put(nav, "my_evtera_dot_com", _myEVTERADotCom)
            Put(nav, "my_evtera_dot_com_encryption_key", _myEvteraDotComEncryptionKey)
            Put(nav, "my_evtera_dot_com_encryption_iv", _myEvteraDotComEncryptionIV)
        End Sub

        Public Sub New()
            ' Options.None, so Persist writes in a single attempt without re-parsing the XML
            ' first.
            MyBase.New(Options.None)
        End Sub
    End Class
End Namespace
