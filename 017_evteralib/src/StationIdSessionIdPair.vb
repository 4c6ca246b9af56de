Imports System.Net.NetworkInformation
Imports System.Security.Principal

''' <summary>
''' Identifies one responder: a logon session on a station. Two pairs with the same station and
''' session are equal.
''' </summary>
Public Class StationIdSessionIdPair
    Private ReadOnly _stationId As PhysicalAddress
    Private ReadOnly _sessionId As SecurityIdentifier

    Public Sub New(stationId As PhysicalAddress, sessionId As SecurityIdentifier)
        _stationId = stationId
        _sessionId = sessionId
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other = TryCast(obj, StationIdSessionIdPair)
        Return other IsNot Nothing AndAlso Object.Equals(_stationId, other._stationId) AndAlso Object.Equals(_sessionId, other._sessionId)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return If(_stationId Is Nothing, 0, _stationId.GetHashCode()) Xor If(_sessionId Is Nothing, 0, _sessionId.GetHashCode())
    End Function
End Class
