' Carries the geocoder status code and the provider that returned it when a geocoding lookup
' fails. Both are set by the constructor, which requires a provider.
Imports GMap.NET

Public Class GeoCodingException
    Inherits System.Exception

#Region "Properties"
    Private _statusCode As GeoCoderStatusCode
    Public Property StatusCode() As GeoCoderStatusCode
        Get
            Return _statusCode
        End Get
        Set(ByVal value As GeoCoderStatusCode)
            _statusCode = value
        End Set
    End Property

    Private _provider As GeocodingProvider
    Public Property Provider() As GeocodingProvider
        Get
            Return _provider
        End Get
        Set(ByVal value As GeocodingProvider)
            _provider = value
        End Set
    End Property
#End Region

#Region "ctor"
    Public Sub New(status As GeoCoderStatusCode, provider As GeocodingProvider)
        ' ToString dereferences _provider, so it is required here.
        If provider Is Nothing Then Throw New ArgumentNullException("provider")
        _statusCode = status
        _provider = provider
    End Sub

    ''' <summary>
    ''' This override replaces the default exception text, so its output has no message or stack
    ''' trace. It gives only the status name, then the provider's type name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0} from {1}", _statusCode.ToString, _provider.GetType.Name)
    End Function
#End Region

End Class
