''' <summary>
''' What an activation code carries. A LicenceKey names the site only (codes of earlier versions);
''' a ConfigSiteCode also carries the site's configuration password. TypeId &lt; 1 means the code is
''' not complete.
''' </summary>
Public Enum ActivationCodeTypes
    LicenceKey = 0
    ConfigSiteCode = 1
End Enum

Public MustInherit Class ActivationCodeBase
    ''' <summary>The site number as typed, e.g. "010001"; New SiteId(...) takes it.</summary>
    Public ReadOnly Property SiteId As String
    Public ReadOnly Property TypeId As ActivationCodeTypes

    Protected Sub New(siteId As String, typeId As ActivationCodeTypes)
        Me.SiteId = siteId
        Me.TypeId = typeId
    End Sub
End Class

''' <summary>
''' Format 1: six digits of site number, then optionally eight letters or digits of site
''' configuration password ("SSSSSS" or "SSSSSS-PPPPPPPP").
''' </summary>
Public Class ActivationCodeType1
    Inherits ActivationCodeBase

    Friend Const SITE_ID_LENGTH As Integer = 6
    Friend Const PASSWORD_LENGTH As Integer = 8

    ''' <summary>Nothing for a LicenceKey.</summary>
    Public ReadOnly Property ConfigSitePassword As String

    Public Sub New(siteId As String, configSitePassword As String)
        MyBase.New(siteId, If(String.IsNullOrEmpty(configSitePassword), ActivationCodeTypes.LicenceKey, ActivationCodeTypes.ConfigSiteCode))
        Me.ConfigSitePassword = If(String.IsNullOrEmpty(configSitePassword), Nothing, configSitePassword)
    End Sub
End Class

Public Class ActivationCodeTypeDetector
    ''' <summary>
    ''' Spaces and dashes between groups are ignored and letters are taken in upper case. Throws
    ''' EmptyActivationCodeException, InvalidCharsInActivationCodeException,
    ''' InvalidLengthActivationCodeException or InvalidActivationCodeException (no site number).
    ''' </summary>
    Public Shared Function Detect(code As String) As ActivationCodeBase
        Dim s = If(code, String.Empty).Replace(" ", String.Empty).Replace("-", String.Empty).Trim().ToUpperInvariant()
        If s.Length = 0 Then Throw New EmptyActivationCodeException("The activation code is empty")
        If s.Any(Function(c) Not ((c >= "0"c AndAlso c <= "9"c) OrElse (c >= "A"c AndAlso c <= "Z"c))) Then
            Throw New InvalidCharsInActivationCodeException("The activation code may hold only letters and digits")
        End If
        If s.Length <> ActivationCodeType1.SITE_ID_LENGTH AndAlso s.Length <> ActivationCodeType1.SITE_ID_LENGTH + ActivationCodeType1.PASSWORD_LENGTH Then
            Throw New InvalidLengthActivationCodeException(String.Format("An activation code has {0} or {1} characters", ActivationCodeType1.SITE_ID_LENGTH, ActivationCodeType1.SITE_ID_LENGTH + ActivationCodeType1.PASSWORD_LENGTH))
        End If
        Dim site = s.Substring(0, ActivationCodeType1.SITE_ID_LENGTH)
        If Not SiteId.Valid(site) Then Throw New InvalidActivationCodeException("The activation code names no site")
        Return New ActivationCodeType1(site, s.Substring(ActivationCodeType1.SITE_ID_LENGTH))
    End Function
End Class
