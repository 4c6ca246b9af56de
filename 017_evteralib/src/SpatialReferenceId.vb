''' <summary>
''' The spatial reference system (SRID) of a position, e.g. 4326 for GPS (WGS 84). Null means not
''' set. As text it is the number, or "Null".
''' </summary>
Public Class SpatialReferenceId
    Private Const NULL_TEXT As String = "Null"
    Private Const WGS84 As Integer = 4326

    Private ReadOnly _value As Integer?

    Private Sub New(value As Integer?)
        _value = value
    End Sub

    Public Shared ReadOnly Property Null As SpatialReferenceId = New SpatialReferenceId(Nothing)

    Public Shared ReadOnly Property GPS As SpatialReferenceId = New SpatialReferenceId(WGS84)

    Public ReadOnly Property IsNull As Boolean
        Get
            Return Not _value.HasValue
        End Get
    End Property

    ''' <summary>
    ''' Reads what ToString writes; an empty string is Null too.
    ''' </summary>
    Public Shared Function Parse(s As String) As SpatialReferenceId
        If String.IsNullOrEmpty(s) OrElse s = NULL_TEXT Then Return Null
        Return New SpatialReferenceId(Integer.Parse(s, Globalization.CultureInfo.InvariantCulture))
    End Function

    Public Overrides Function ToString() As String
        Return If(_value.HasValue, _value.Value.ToString(Globalization.CultureInfo.InvariantCulture), NULL_TEXT)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other = TryCast(obj, SpatialReferenceId)
        Return other IsNot Nothing AndAlso Nullable.Equals(_value, other._value)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return _value.GetHashCode()
    End Function
End Class
