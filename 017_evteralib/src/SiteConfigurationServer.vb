Imports System.IO
Imports System.Net
Imports obrenix.lib
Imports evtera.lib.Configuration

''' <summary>
''' One site configuration (site.xml text) from the site configuration server
''' (global_settings.DownloadSiteConfigurationFrom, where {siteid} is this station's site and
''' {random} a random number) or from a file to import. It is read on the first use of Data or
''' LastModified. A file that is not XML is taken as base64 of the site configuration encrypted
''' with the global key (authenticated encryption).
''' </summary>
Public Class SiteConfigurationServer
    Private ReadOnly _since As DateTime
    Private _read As Boolean
    Private _data As String
    Private _lastModified As DateTime

    Public ReadOnly Property URI As Uri

    ''' <summary>From the server; with since later than DateTime.MinValue an unchanged file gives Data Nothing.</summary>
    Public Sub New(since As DateTime)
        _since = since
        URI = New Uri(global_settings.Fetch.DownloadSiteConfigurationFrom.OriginalString _
                      .Replace("{siteid}", Licence.Fetch.SiteId.Value) _
                      .Replace("{random}", New Random().Next().ToString()))
    End Sub

    Public Sub New(fromFile As Uri)
        If fromFile Is Nothing Then Throw New ArgumentNullException(NameOf(fromFile))
        _since = DateTime.MinValue
        URI = fromFile
    End Sub

    Public ReadOnly Property Data As String
        Get
            Read()
            Return _data
        End Get
    End Property

    ''' <summary>Local time the file was last changed.</summary>
    Public ReadOnly Property LastModified As DateTime
        Get
            Read()
            Return _lastModified
        End Get
    End Property

    Private Sub Read()
        If _read Then Return
        Dim text As String
        If URI.IsFile Then
            If Not File.Exists(URI.LocalPath) Then Throw New SiteConfigurationFileNotFoundException(URI, Nothing)
            text = File.ReadAllText(URI.LocalPath)
            _lastModified = File.GetLastWriteTime(URI.LocalPath)
        Else
            Dim request = CType(WebRequest.Create(URI), HttpWebRequest)
            If _since > DateTime.MinValue Then request.IfModifiedSince = _since
            Try
                Using response = CType(request.GetResponse(), HttpWebResponse), reader As New StreamReader(response.GetResponseStream())
                    text = reader.ReadToEnd()
                    _lastModified = response.LastModified
                End Using
            Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse AndAlso CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.NotFound
                Throw New SiteConfigurationFileNotFoundException(URI, ex)
            Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse AndAlso CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.NotModified
                _lastModified = _since
                _read = True
                Return
            End Try
        End If
        _data = Decrypted(text)
        _read = True
    End Sub

    Private Function Decrypted(text As String) As String
        If text.TrimStart().StartsWith("<") Then Return text
        Try
            Return HighlyCompatibleAuthenticatedCrypto.Decrypt(Convert.FromBase64String(text.Trim()), global_settings.Fetch.MyEvteraDotComEncryptionKey)
        Catch ex As Exception
            Throw New SiteConfigurationFileDecryptionException(URI, ex)
        End Try
    End Function
End Class
