' Stand-in for GMap.NET.MapProviders (GMap.NET): the map providers and their list. The online
' tile and geocoding services cannot be reached from here, so every geocoding request answers
' GeoCoderStatusCode.ERROR and no point.

Namespace MapProviders

    Public MustInherit Class GMapProvider
        Public Property MinZoom As Integer = 1
        Public Property MaxZoom As Integer? = 17
    End Class

    ''' <summary>The providers that geocode: here every request fails.</summary>
    Public MustInherit Class GeocodingMapProvider
        Inherits GMapProvider
        Implements GeocodingProvider

        Public Function GetPoint(keywords As String, ByRef status As GeoCoderStatusCode) As PointLatLng? Implements GeocodingProvider.GetPoint
            status = GeoCoderStatusCode.ERROR
            Return Nothing
        End Function
    End Class

    Public Class OpenStreetMapProvider
        Inherits GeocodingMapProvider

        Friend Sub New()
        End Sub
    End Class

    Public Class GoogleMapProvider
        Inherits GeocodingMapProvider

        Friend Sub New()
        End Sub
    End Class

    ''' <summary>One shared instance of each provider, all of them in List.</summary>
    Public NotInheritable Class GMapProviders
        Public Shared ReadOnly OpenStreetMap As New OpenStreetMapProvider()
        Public Shared ReadOnly GoogleMap As New GoogleMapProvider()
        Public Shared ReadOnly List As New List(Of GMapProvider) From {OpenStreetMap, GoogleMap}

        Private Sub New()
        End Sub
    End Class

End Namespace
