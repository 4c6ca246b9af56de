''' <summary>
''' Holds one SqlGeography position, which any caller can read or set.
''' </summary>
Public Class MapMarkerPositionMoveEventArgs
    Public Property Position As Microsoft.SqlServer.Types.SqlGeography
End Class
