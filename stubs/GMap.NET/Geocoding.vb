' Stand-in for GMap.NET's geocoding (GMap.NET): the GeocodingProvider interface and the
' GeoCoderStatusCode its answers carry.

Public Enum GeoCoderStatusCode
    UNKNOWN_ERROR = 0
    OK
    ''' <summary>The geocoding service could not answer.</summary>
    [ERROR]
End Enum

''' <summary>Turns place names into points.</summary>
Public Interface GeocodingProvider
    ''' <summary>The point for <paramref name="keywords"/>, or Nothing with a failure status.</summary>
    Function GetPoint(keywords As String, ByRef status As GeoCoderStatusCode) As PointLatLng?
End Interface
