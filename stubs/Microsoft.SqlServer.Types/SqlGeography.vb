' Stand-in for Microsoft.SqlServer.Types.SqlGeography (SQL Server's geography type): points on the
' earth given in well-known text, "POINT (longitude latitude [z])", with the Null value.
Imports System.Data.SqlTypes
Imports System.Globalization

''' <summary>
''' A geography point, or Null. Parse reads well-known text and ToString writes it back; Null
''' prints as "Null".
''' </summary>
Public Class SqlGeography

    Private ReadOnly _isNull As Boolean
    Private ReadOnly _lat As Double
    Private ReadOnly _long As Double
    Private ReadOnly _z As Double?

    Private Sub New()
        _isNull = True
    End Sub

    Private Sub New(lat As Double, [long] As Double, z As Double?)
        _lat = lat
        _long = [long]
        _z = z
    End Sub

    Public Shared ReadOnly Property Null As SqlGeography
        Get
            Return New SqlGeography()
        End Get
    End Property

    Public ReadOnly Property IsNull As Boolean
        Get
            Return _isNull
        End Get
    End Property

    ''' <summary>
    ''' Reads "POINT (long lat)" or "POINT (long lat z)" (a trailing M value is read and dropped).
    ''' Malformed text, or a latitude outside -90 to 90, throws FormatException.
    ''' </summary>
    Public Shared Function Parse(s As SqlString) As SqlGeography
        If s.IsNull Then Return Null
        Dim text As String = s.Value.Trim()
        Dim open As Integer = text.IndexOf("("c)
        If open < 0 OrElse Not text.EndsWith(")") OrElse
           Not String.Equals(text.Substring(0, open).Trim(), "POINT", StringComparison.OrdinalIgnoreCase) Then
            Throw New FormatException(String.Format("'{0}' is not a well-known text point.", text))
        End If
        Dim parts As String() = text.Substring(open + 1, text.Length - open - 2).Split(
            New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        If parts.Length < 2 OrElse parts.Length > 4 Then
            Throw New FormatException(String.Format("'{0}' does not hold 2 to 4 coordinates.", text))
        End If
        Dim values(parts.Length - 1) As Double
        For i As Integer = 0 To parts.Length - 1
            values(i) = Double.Parse(parts(i), NumberStyles.Float, CultureInfo.InvariantCulture)
            If Double.IsNaN(values(i)) OrElse Double.IsInfinity(values(i)) Then
                Throw New FormatException(String.Format("'{0}' is not a coordinate.", parts(i)))
            End If
        Next
        If values(1) < -90 OrElse values(1) > 90 Then
            Throw New FormatException("Latitude values must be between -90 and 90 degrees.")
        End If
        Return New SqlGeography(values(1), values(0), If(parts.Length > 2, values(2), CType(Nothing, Double?)))
    End Function

    Public Function STGeometryType() As SqlString
        Return If(_isNull, SqlString.Null, New SqlString("Point"))
    End Function

    Public ReadOnly Property Lat As SqlDouble
        Get
            Return If(_isNull, SqlDouble.Null, New SqlDouble(_lat))
        End Get
    End Property

    Public ReadOnly Property [Long] As SqlDouble
        Get
            Return If(_isNull, SqlDouble.Null, New SqlDouble(_long))
        End Get
    End Property

    ''' <summary>The elevation, or SqlDouble.Null when the point has none.</summary>
    Public ReadOnly Property Z As SqlDouble
        Get
            Return If(_isNull OrElse Not _z.HasValue, SqlDouble.Null, New SqlDouble(_z.Value))
        End Get
    End Property

    ''' <summary>Well-known text, longitude first, for example "POINT (-0.1281 51.5083)".</summary>
    Public Overrides Function ToString() As String
        If _isNull Then Return "Null"
        Dim coordinates As New List(Of Double) From {_long, _lat}
        If _z.HasValue Then coordinates.Add(_z.Value)
        Return String.Format("POINT ({0})",
            String.Join(" ", coordinates.Select(Function(c) c.ToString("R", CultureInfo.InvariantCulture))))
    End Function

End Class
