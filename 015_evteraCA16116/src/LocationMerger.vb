''' <summary>
''' Copies into the first location only the fields that are set on the second: a non-empty name and
''' telephone number, a group other than the default, and a non-null position and SRID. Both
''' arguments must be non-null.
''' </summary>
Friend Class LocationMerger

    Public Shared Sub Merge(into As [lib].Configuration.location, from As [lib].Configuration.location)
        If into Is Nothing Then Throw New ArgumentNullException(NameOf(into))
        If from Is Nothing Then Throw New ArgumentNullException(NameOf(from))

        If Not String.IsNullOrEmpty(from.Name) Then into.Name = from.Name
        If Not from.GroupId = into.DEFAULT_GROUP_ID Then into.GroupId = from.GroupId
        If Not from.Position.IsNull Then into.Position = from.Position
        If Not from.SRID.IsNull Then into.SRID = from.SRID
        If Not String.IsNullOrEmpty(from.TelephoneNumber) Then into.TelephoneNumber = from.TelephoneNumber

    End Sub

End Class
