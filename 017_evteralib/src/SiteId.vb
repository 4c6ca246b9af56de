''' <summary>
''' The number of the site a station belongs to, for example "10001" (the installer's SITEID). It
''' must fit the 6 SiteId bytes of the inter-station message header, so it is 1 to 2^48-1.
''' Leading zeros are dropped, so "010001" and "10001" are the same site.
''' </summary>
Public Class SiteId
    Private Const MAX_VALUE As ULong = (1UL << 48) - 1UL

    ''' <summary>No site known yet (a licence that holds nothing).</summary>
    Public Shared ReadOnly Empty As New SiteId(String.Empty, True)
    ''' <summary>Stands for every site, for listeners that take messages of any site.</summary>
    Public Shared ReadOnly AllSites As New SiteId("*", True)

    Public ReadOnly Property Value As String

    Private Sub New(value As String, unchecked As Boolean)
        Me.Value = value
    End Sub

    ''' <summary>Throws ArgumentException when Valid(value) is False.</summary>
    Public Sub New(value As String)
        If Not Valid(value) Then Throw New ArgumentException(String.Format("Invalid site id '{0}'", value), NameOf(value))
        Me.Value = ULong.Parse(value, Globalization.NumberStyles.None).ToString(Globalization.CultureInfo.InvariantCulture)
    End Sub

    Public Shared Function Valid(value As String) As Boolean
        Dim n As ULong
        Return ULong.TryParse(value, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, n) _
            AndAlso n >= 1UL AndAlso n <= MAX_VALUE
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other = TryCast(obj, SiteId)
        Return other IsNot Nothing AndAlso String.Equals(Value, other.Value, StringComparison.Ordinal)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Value.GetHashCode()
    End Function

    Public Overrides Function ToString() As String
        Return Value
    End Function
End Class
