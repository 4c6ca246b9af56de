Imports System.Net
Imports evtera.lib.Configuration

''' <summary>
''' Asks the licence server (global_settings.DownloadLicenceFrom) for the licence of a site. Over
''' HTTP(S) the request is GET &lt;url&gt;?siteid=&lt;site&gt;; a file:// URL is read as it is. The answer
''' is a first line "OK" and then the licence in base64 (ProtectionMeasure.All); anything else is a
''' refusal, whose first line tells why.
''' </summary>
Public Class LicenceServer

    ''' <summary>Throws when the server cannot be reached, refuses, or answers for another site.</summary>
    Public Function FetchLicence(request As Licence) As Licence
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Dim url = global_settings.Fetch.DownloadLicenceFrom
        If Not url.IsFile Then
            Dim b As New UriBuilder(url)
            b.Query = If(String.IsNullOrEmpty(b.Query), "", b.Query.Substring(1) & "&") & "siteid=" & Uri.EscapeDataString(request.SiteId.Value)
            url = b.Uri
        End If

        Dim answer As String
        Using wc As New WebClient
            answer = wc.DownloadString(url)
        End Using

        Dim lines = answer.Split(New String() {vbCrLf, vbLf}, 2, StringSplitOptions.None)
        If lines(0).Trim() <> "OK" OrElse lines.Length < 2 Then
            Throw New Exception(String.Format("The licence server refused site {0}: {1}", request.SiteId, lines(0).Trim()))
        End If
        Dim l = Licence.FromBase64(lines(1).Trim(), Licence.ProtectionMeasure.All)
        If Not l.SiteId.Equals(request.SiteId) Then
            Throw New Exception(String.Format("The licence server answered for site {0} instead of {1}", l.SiteId, request.SiteId))
        End If
        l.KeepSiteConfigPasswordOf(request)
        Return l
    End Function
End Class
