Imports System.IO
Imports System.Text
Imports obrenix.lib
Imports evtera.lib.Configuration

''' <summary>
''' The site licence of this station, kept in licence.dat in MyFolders.ApplicationData. Its plain
''' form is XML text:
''' &lt;licence&gt;&lt;site_id/&gt;&lt;site_name/&gt;&lt;postal_code/&gt;&lt;expiry_day/&gt;&lt;grace_days/&gt;&lt;flags/&gt;
''' &lt;site_config_password/&gt;&lt;site_config_password_set/&gt;&lt;/licence&gt;
''' and ProtectionMeasure says how those bytes are protected with the global settings' key and IV.
''' A licence is valid when it names a site and an expiry day, and complete when it also holds the
''' site configuration password (from an activation code).
''' </summary>
Public Class Licence

    ''' <summary>
    ''' None: plain UTF-8 text (between processes of one station). LocalStorage: AES-CBC with the
    ''' global key and IV (licence.dat). Default: authenticated encryption with the global key
    ''' (between stations). All: Default, then LocalStorage over its base64 (licence files handed
    ''' out by the licence server).
    ''' </summary>
    <Flags>
    Public Enum ProtectionMeasure
        ''' <summary>
        ''' None is zero, so Protect and Unprotect select on the exact value rather than testing
        ''' bits, and any other number, such as 4, is rejected with ArgumentOutOfRangeException.
        ''' </summary>
        None = 0
        LocalStorage = 1
        [Default] = 2
        ''' <summary>
        ''' All is 3, the union of 1 and 2. Protect applies Default first and LocalStorage last, and
        ''' Unprotect removes them in reverse order, so bytes made with All can only be read back
        ''' with All.
        ''' </summary>
        All = LocalStorage Or [Default]
    End Enum

    <Flags>
    Public Enum InfoFlags
        ''' <summary>
        ''' Parse turns a missing flags element into 0, which is None.
        ''' </summary>
        None = 0
        ''' <summary>The licence server (or the legacy licence decoder) vouched for the data.</summary>
        Verified = 1
    End Enum

    ''' <summary>
    ''' FullPath joins this with MyFolders.ApplicationData on every call, so nothing about the
    ''' location is cached here.
    ''' </summary>
    Private Const FILE_NAME As String = "licence.dat"
    Private Const ROOT As String = "licence"

    ''' <summary>
    ''' Parse sets this to SiteId.Empty when site_id is missing or empty. Otherwise it builds a
    ''' SiteId, which throws on text that is not a valid site number, so one bad site_id makes the
    ''' whole load fail.
    ''' </summary>
    Public Property SiteId As SiteId = SiteId.Empty
    ''' <summary>Expiry as an OLE Automation day number (days since 30 December 1899); 0 = none.</summary>
    Public Property ExpiryDay As Integer
        Get
            Return _expiryDay
        End Get
        Friend Set(value As Integer)
            _expiryDay = value
        End Set
    End Property
    ''' <summary>
    ''' Like ExpiryDay, the setter is Friend: code outside this library can read the value, but can
    ''' only change it by loading a licence.
    ''' </summary>
    Public Property Flags As InfoFlags
        Get
            Return _flags
        End Get
        Friend Set(value As InfoFlags)
            _flags = value
        End Set
    End Property
    Private _expiryDay As Integer
    Private _flags As InfoFlags
    ''' <summary>
    ''' Nothing when the licence has no grace_days element. ToXml then writes no element, and
    ''' HasExpired and ToString count it as 0.
    ''' </summary>
    Public ReadOnly Property GraceDays As Integer?
    Public ReadOnly Property SiteName As String = String.Empty
    Private _postalCode As String = String.Empty
    ''' <summary>
    ''' Nothing or empty both mean no password; IsComplete, ToXml and KeepSiteConfigPasswordOf all
    ''' test it with String.IsNullOrEmpty.
    ''' </summary>
    Private _siteConfigPassword As String
    ''' <summary>
    ''' SetSiteConfigPassword stores this in UTC and ToXml writes it as round-trip "o" text, so
    ''' NewerThan compares instants; MinValue means never set.
    ''' </summary>
    Private _siteConfigPasswordSet As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Fetch and Persist share one cached licence under this lock. _instanceStamp is the last-write
    ''' time of licence.dat when the cache was filled, or MinValue when there was no file.
    ''' </summary>
    Private Shared ReadOnly _lock As New Object
    Private Shared _instance As Licence
    Private Shared _instanceStamp As DateTime

    Public Shared Function FullPath() As String
        Return Path.Combine(MyFolders.ApplicationData, FILE_NAME)
    End Function

    ''' <summary>
    ''' The stored licence, read again when licence.dat changes; an empty licence when there is
    ''' none or it cannot be read.
    ''' </summary>
    Public Shared Function Fetch() As Licence
        SyncLock _lock
            ' MinValue stands for "no file". Any new write changes the stamp, so the next Fetch
            ' reloads: a file rewritten at 10:00 no longer matches the cached 09:00 stamp.
            Dim stamp = If(File.Exists(FullPath), File.GetLastWriteTimeUtc(FullPath), DateTime.MinValue)
            If _instance Is Nothing OrElse stamp <> _instanceStamp Then
                Dim l As New Licence
                ' With no file, the cache holds an empty licence (IsValid False) rather than
                ' Nothing, so Fetch never returns Nothing.
                If stamp <> DateTime.MinValue Then
                    Try
                        Using f As New FileStream(FullPath, FileMode.Open, FileAccess.Read)
                            l.Load(f, ProtectionMeasure.LocalStorage)
                        End Using
                    Catch ex As Exception
                        ' Any failure, whether I/O, decryption, XML or an invalid site id, drops
                        ' the partly parsed object for a fresh empty one. The stamp is still
                        ' cached, so the same file is not read again until it changes.
                        Trace.TraceWarning("Licence.Fetch: {0} unreadable: {1}", FullPath, ex.Message)
                        l = New Licence
                    End Try
                End If
                _instance = l
                _instanceStamp = stamp
            End If
            Return _instance
        End SyncLock
    End Function

    Public Function Exists() As Boolean
        Return File.Exists(FullPath)
    End Function

    Public Sub Persist()
        SyncLock _lock
            ' Replaces the whole file, always with LocalStorage, the measure Fetch reads with.
            File.WriteAllBytes(FullPath, ToBytes(ProtectionMeasure.LocalStorage))
            ' Making this object the cache and taking the new write time stops the next Fetch from
            ' reading back the file just written. The caller's object becomes the shared instance.
            _instance = Me
            _instanceStamp = File.GetLastWriteTimeUtc(FullPath)
        End SyncLock
    End Sub

    Public Sub Load(stream As Stream, measure As ProtectionMeasure)
        If stream Is Nothing Then Throw New ArgumentNullException(NameOf(stream))
        ' Copies the whole stream into memory because Unprotect needs a complete byte array. Parse
        ' assigns every field, so loading into a used object replaces all of its earlier contents.
        Using m As New MemoryStream
            stream.CopyTo(m)
            Parse(Unprotect(m.ToArray, measure))
        End Using
    End Sub

    Public Shared Function FromBytes(data As Byte(), measure As ProtectionMeasure) As Licence
        If data Is Nothing Then Throw New ArgumentNullException(NameOf(data))
        Dim l As New Licence
        l.Parse(Unprotect(data, measure))
        Return l
    End Function

    Public Shared Function FromBase64(data As String, measure As ProtectionMeasure) As Licence
        ' Convert.FromBase64String throws FormatException on text that is not base64.
        Return FromBytes(Convert.FromBase64String(data), measure)
    End Function

    Public Function ToBytes(measure As ProtectionMeasure) As Byte()
        ' DisableFormatting protects the XML as one line with no indentation.
        Return Protect(ToXml.ToString(SaveOptions.DisableFormatting), measure)
    End Function

    Public Function ToBase64(measure As ProtectionMeasure) As String
        Return Convert.ToBase64String(ToBytes(measure))
    End Function

    Public Sub SetSiteConfigPassword(password As String, setOn As DateTime)
        _siteConfigPassword = password
        ' ToUniversalTime treats a time of Unspecified kind as local.
        _siteConfigPasswordSet = setOn.ToUniversalTime
    End Sub

    ''' <summary>Later expiry first; on the same expiry, the later site configuration password.</summary>
    Public Function NewerThan(other As Licence) As Boolean
        If other Is Nothing Then Throw New ArgumentNullException(NameOf(other))
        ' Example: both expire on day 45000, with passwords set at 09:00 and 08:00 UTC, gives
        ' True. A licence is not newer than an equal one, and a licence with no password
        ' (MinValue) never wins a tie.
        Return ExpiryDay > other.ExpiryDay OrElse (ExpiryDay = other.ExpiryDay AndAlso _siteConfigPasswordSet > other._siteConfigPasswordSet)
    End Function

    Public ReadOnly Property IsValid As Boolean
        Get
            Return Not SiteId.Equals(SiteId.Empty) AndAlso ExpiryDay > 0
        End Get
    End Property

    Public ReadOnly Property IsComplete As Boolean
        Get
            Return IsValid AndAlso Not String.IsNullOrEmpty(_siteConfigPassword)
        End Get
    End Property

    Public ReadOnly Property IsVerified As Boolean
        Get
            Return (Flags And InfoFlags.Verified) = InfoFlags.Verified
        End Get
    End Property

    Public ReadOnly Property ExpiryDate As Date
        Get
            ' ExpiryDay 0 gives 30 December 1899, so a licence with no expiry counts as expired.
            Return Date.FromOADate(ExpiryDay)
        End Get
    End Property

    ''' <summary>Expired once today is past the expiry date and its grace days.</summary>
    Public ReadOnly Property HasExpired As Boolean
        Get
            ' Local dates are compared: with expiry day E and 3 grace days, the licence holds
            ' through E+3 and has expired from E+4.
            Return Date.Today > ExpiryDate.AddDays(GraceDays.GetValueOrDefault)
        End Get
    End Property

    Public ReadOnly Property SiteNameAndPostalCode As String
        Get
            ' Example: "North" with "1234" gives "North, 1234"; with no postal code it is just
            ' "North".
            Return If(String.IsNullOrEmpty(_postalCode), SiteName, String.Format("{0}, {1}", SiteName, _postalCode))
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Shows only when the password was set, never the password itself.
        Return String.Format("site={0} name=""{1}"" expires={2:yyyy-MM-dd} grace={3} flags={4} password={5} valid={6} complete={7}",
                             SiteId, SiteNameAndPostalCode, ExpiryDate, GraceDays.GetValueOrDefault, Flags,
                             If(String.IsNullOrEmpty(_siteConfigPassword), "none", _siteConfigPasswordSet.ToString("o")), IsValid, IsComplete)
    End Function

    ''' <summary>A licence sent back by the licence server keeps the password this one holds.</summary>
    Friend Sub KeepSiteConfigPasswordOf(other As Licence)
        ' A password already held here is kept. Otherwise both the password and its set time come
        ' from other, even when other has none.
        If String.IsNullOrEmpty(_siteConfigPassword) Then SetSiteConfigPassword(other._siteConfigPassword, other._siteConfigPasswordSet)
    End Sub

    Private Function ToXml() As XElement
        ' Parse finds elements by name, so their order does not matter; grace_days and the
        ' password elements are appended after flags.
        Dim x As New XElement(ROOT,
                              New XElement("site_id", SiteId.Value),
                              New XElement("site_name", SiteName),
                              New XElement("postal_code", _postalCode),
                              New XElement("expiry_day", ExpiryDay),
                              New XElement("flags", CInt(Flags)))
        ' Leaving grace_days out, rather than writing 0, keeps "no grace" distinct from zero grace
        ' days after a round trip.
        If GraceDays.HasValue Then x.Add(New XElement("grace_days", GraceDays.Value))
        If Not String.IsNullOrEmpty(_siteConfigPassword) Then
            ' The set time is written only with a password, so a licence without one reads back
            ' with MinValue.
            x.Add(New XElement("site_config_password", _siteConfigPassword), New XElement("site_config_password_set", _siteConfigPasswordSet.ToString("o")))
        End If
        Return x
    End Function

    Private Sub Parse(text As String)
        Dim x = XElement.Parse(text)
        ' Only the local name is compared, so a namespace on the root element is accepted.
        If x.Name.LocalName <> ROOT Then Throw New FormatException(String.Format("<{0}> element expected", ROOT))
        Dim site = CStr(x.Element("site_id"))
        SiteId = If(String.IsNullOrEmpty(site), SiteId.Empty, New SiteId(site))
        ' _SiteName is the backing field of the read-only SiteName; assigning it here is the only
        ' way SiteName changes.
        _SiteName = If(CStr(x.Element("site_name")), String.Empty)
        _postalCode = If(CStr(x.Element("postal_code")), String.Empty)
        ' Converting an XElement to Integer? gives Nothing for a missing element and throws
        ' FormatException for text that is not a number.
        ExpiryDay = If(CType(x.Element("expiry_day"), Integer?), 0)
        Flags = CType(If(CType(x.Element("flags"), Integer?), 0), InfoFlags)
        _GraceDays = CType(x.Element("grace_days"), Integer?)
        _siteConfigPassword = CStr(x.Element("site_config_password"))
        ' RoundtripKind keeps the UTC kind that the "o" text carries, so NewerThan still compares
        ' UTC values after a load.
        _siteConfigPasswordSet = If(x.Element("site_config_password_set") Is Nothing, DateTime.MinValue,
                                    DateTime.Parse(x.Element("site_config_password_set").Value, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.RoundtripKind))
    End Sub

    Private Shared Function Protect(text As String, measure As ProtectionMeasure) As Byte()
        ' The global settings are fetched on every call, so the key and IV are read again each
        ' time.
        Dim gs = global_settings.Fetch
        Select Case measure
            Case ProtectionMeasure.None
                Return Encoding.UTF8.GetBytes(text)
            Case ProtectionMeasure.LocalStorage
                Return HighlyCompatibleCrypto.Encrypt(text, gs.MyEvteraDotComEncryptionIV, gs.MyEvteraDotComEncryptionKey)
            Case ProtectionMeasure.Default
                Return HighlyCompatibleAuthenticatedCrypto.Encrypt(text, gs.MyEvteraDotComEncryptionKey)
            Case ProtectionMeasure.All
                ' The inner result is bytes, so it is turned into base64 text before the
                ' LocalStorage step, which takes a string.
                Return Protect(Convert.ToBase64String(Protect(text, ProtectionMeasure.Default)), ProtectionMeasure.LocalStorage)
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(measure))
        End Select
    End Function

    Private Shared Function Unprotect(data As Byte(), measure As ProtectionMeasure) As String
        Dim gs = global_settings.Fetch
        Select Case measure
            Case ProtectionMeasure.None
                Return Encoding.UTF8.GetString(data)
            Case ProtectionMeasure.LocalStorage
                Return HighlyCompatibleCrypto.Decrypt(data, gs.MyEvteraDotComEncryptionIV, gs.MyEvteraDotComEncryptionKey)
            Case ProtectionMeasure.Default
                Return HighlyCompatibleAuthenticatedCrypto.Decrypt(data, gs.MyEvteraDotComEncryptionKey)
            Case ProtectionMeasure.All
                ' Mirrors Protect: the outer LocalStorage layer gives base64 text, which is
                ' decoded and then unprotected with Default.
                Return Unprotect(Convert.FromBase64String(Unprotect(data, ProtectionMeasure.LocalStorage)), ProtectionMeasure.Default)
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(measure))
        End Select
    End Function
End Class
