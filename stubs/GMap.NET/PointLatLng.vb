' Stand-in for GMap.NET.PointLatLng (GMap.NET): a latitude/longitude pair, or Empty.

''' <summary>
''' A point made with New is never empty, not even at (0, 0); only Empty (the default value) is.
''' </summary>
Public Structure PointLatLng

    Public Shared ReadOnly Empty As PointLatLng = New PointLatLng()

    Private _notEmpty As Boolean

    Public Sub New(lat As Double, lng As Double)
        Me.Lat = lat
        Me.Lng = lng
        _notEmpty = True
    End Sub

    Public Property Lat As Double
    Public Property Lng As Double

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Not _notEmpty
        End Get
    End Property

End Structure
