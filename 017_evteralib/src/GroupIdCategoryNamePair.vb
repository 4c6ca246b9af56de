''' <summary>A pair of group-id and category name taken from station_settings#watch</summary>
Public Class GroupIdCategoryNamePair

    Private _groupId As Integer
    ''' <summary>Group id</summary>
    Public ReadOnly Property GroupId As Integer
        Get
            ' The group id comes from the constructor only.
            Return _groupId
        End Get
    End Property

    Private _categoryName As String
    ''' <summary>Name of a watchlist category</summary>
    Public ReadOnly Property CategoryName As String
        Get
            Return _categoryName
        End Get
    End Property

#Region "Overridables"
    Public Sub New(ByVal aGroupId As Integer, ByVal aCategoryName As String)
        ' Rejected because GetHashCode and ToString both use the name.
        If aCategoryName Is Nothing Then Throw New ArgumentNullException("aCategoryName")
        _groupId = aGroupId
        _categoryName = aCategoryName
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other As GroupIdCategoryNamePair = TryCast(obj, GroupIdCategoryNamePair)
        If other Is Nothing Then Return False
        ' The category name compares case-insensitively. For example, (3, "Fire") equals (3,
        ' "FIRE").
        Return _groupId.Equals(other.GroupId) _
            AndAlso String.Compare(_categoryName, other.CategoryName, True) = 0
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' The name is lowercased so that pairs Equals treats as equal also get the same hash.
        Return _groupId.GetHashCode Xor _categoryName.ToLower.GetHashCode
    End Function

    Public Overrides Function ToString() As String
        ' For example, (3, "Fire") gives "3|Fire".
        Return _groupId.ToString & "|" & _categoryName
    End Function
#End Region

End Class
