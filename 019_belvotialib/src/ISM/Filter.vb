Namespace ISM
''' <summary>The data seen from one IP endpoint within a period: the same hash again within the
''' period is a duplicate.</summary>
Public Class Filter
    Private ReadOnly _seen As New Dictionary(Of String, Date)
    Private _newest As Date = Date.MinValue

    Public Property WithinPeriod As TimeSpan = TimeSpan.FromMilliseconds(2000)

    ''' <summary>When the latest data arrived.</summary>
    Public ReadOnly Property Newest As Date
        Get
            Return _newest
        End Get
    End Property

    Public Function IsDuplicate(ByVal hashOfData As Byte(), ByVal timestamp As Date) As Boolean
        Dim key As String = Convert.ToBase64String(hashOfData)
        Dim seenAt As Date
        If timestamp > _newest Then _newest = timestamp
        If _seen.TryGetValue(key, seenAt) AndAlso timestamp - seenAt <= WithinPeriod Then Return True
        _seen(key) = timestamp
        Return False
    End Function

    ''' <summary>Forgets what arrived before now less WithinPeriod.</summary>
    Public Sub Purge()
        Dim oldest As Date = Date.Now.Subtract(WithinPeriod)
        For Each key In _seen.Where(Function(kvp) kvp.Value < oldest).Select(Function(kvp) kvp.Key).ToList()
            _seen.Remove(key)
        Next
    End Sub
End Class
End Namespace
