' Converts between place names, GMap.NET points and SQL Server geography values. The private
' constructor makes callers use By or ByGoogle, which accept only a map provider that also
' geocodes. FromPostalCode goes through From, which asks _provider for a point and turns the
' answer into an SqlGeography through PointLatLngToSQLGeography. The shared helpers build
' geography points as well-known text in long-lat-elevation order.
Imports GMap.NET
Imports GMap.NET.MapProviders
Imports Microsoft.SqlServer.Types
Imports System.Data.SqlTypes
Imports System.Globalization

Public Class GeoCoding
    Private _provider As GeocodingProvider

#Region "Static utilities"
    ''' <summary>Rounds an geography point to given digits</summary>
    Public Shared Function SqlGeographyPointRounded(p As SqlGeography, digits As Byte) As SqlGeography
        ' A Nothing, Null or non-point geography is returned as it was, so only points are
        ' rounded.
        If p Is Nothing Then Return p
        If p.IsNull Then Return p
        If p.STGeometryType().Value <> "Point" Then Return p

        ' Math.Round rounds midpoints to even by default. For example, 52.51234 with digits=2
        ' becomes 52.51.
        Dim lat As Double = Math.Round(p.Lat.Value, digits)
        Dim [long] As Double = Math.Round(p.Long.Value, digits)
        Dim elev As Nullable(Of Double)
        If Not p.Z.IsNull Then
            elev = Math.Round(p.Z.Value, digits)
        Else
            elev = Nothing
        End If
        ' InvariantCulture keeps the decimal point as a dot under any current culture. When elev
        ' is Nothing, the third slot formats as empty text.
        Dim wkt As String = String.Format(CultureInfo.InvariantCulture,
                                          "POINT ({0} {1} {2})",
                                          [long], lat, elev)
        Return SqlGeography.Parse(wkt)
    End Function

    ''' <summary>Changes latitude and longitude of given point to SQLGeography format</summary>
    Public Shared Function LatAndLongAndZToSQLGeography(lat As Double, [long] As Double, z As Nullable(Of Double)) As SqlGeography
        ' Note: Well-known text is X-Y-Z whereas the World has settled to Long-Lat-Elev
        Dim wkt As String = String.Format(CultureInfo.InvariantCulture,
                                          "POINT ({0} {1} {2})",
                                          [long], lat, z)
        Return SqlGeography.Parse(wkt)
    End Function

    ''' <summary>
    ''' A Null geography maps to PointLatLng.Empty, and PointLatLngToSQLGeography maps Empty back to
    ''' SqlGeography.Null, so an empty value keeps its meaning both ways.
    ''' </summary>
    Public Shared Function SQLGeographyToPointLatLng(point As SqlGeography) As PointLatLng
        If point.IsNull Then
            Return PointLatLng.Empty
        Else
            Return New PointLatLng(CDbl(point.Lat), CDbl(point.Long))
        End If
    End Function

    Public Shared Function PointLatLngToSQLGeography(point As PointLatLng) As SqlGeography
        If point.IsEmpty Then
            Return SqlGeography.Null
        Else
            ' An empty PointLatLng has no elevation, so z is Nothing. For example, Lat 52.5 and
            ' Lng 13.4 give "POINT (13.4 52.5 )".
            Return LatAndLongAndZToSQLGeography(point.Lat, point.Lng, Nothing)
        End If
    End Function

#End Region

#Region "Properties"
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
    Private Sub New(provider As GMapProvider)
        If provider Is Nothing Then Throw New ArgumentNullException("provider")
        ' Any GMapProvider is accepted by type, but one that can't geocode is rejected here rather
        ' than on first use.
        _provider = TryCast(provider, GeocodingProvider)
        If _provider Is Nothing Then
            Throw New Exception(
                String.Format("{0} does not implement GeocodingProvider", provider.GetType.Name))
        End If
    End Sub

    Public Shared Function By(provider As GMapProvider) As GeoCoding
        If provider Is Nothing Then Throw New ArgumentNullException("provider")
        Return New GeoCoding(provider)
    End Function

    Public Shared Function ByGoogle() As GeoCoding
        Return New GeoCoding(GMapProviders.GoogleMap)
    End Function
#End Region

#Region "Functions"
    Private Function From(placenames() As String) As SqlGeography
        Dim status As GeoCoderStatusCode = 0 ' Not OK
        ' The place names are joined with commas. For example, {"12345", "Germany"} becomes
        ' "12345,Germany".
        Dim p As Nullable(Of PointLatLng) = _provider.GetPoint(String.Join(",", placenames), status)

        ' A status other than OK, or an OK status with no point, both end in a GeoCodingException,
        ' so callers never get a Null geography from a failed lookup.
        If status <> GeoCoderStatusCode.OK Then
            Throw New GeoCodingException(status, _provider)
        ElseIf Not p.HasValue Then
            Throw New GeoCodingException(status, _provider)
        Else
            Return PointLatLngToSQLGeography(p.Value)
        End If
    End Function

    Public Function FromPostalCode(thePostalCode As String, theCountryName As String) As SqlGeography
        Return From(New String() {thePostalCode, theCountryName})
    End Function
#End Region

End Class
