Imports Microsoft.SqlServer.Types

''' <summary>
''' The responders to an emergency, one entry per station and session.
''' </summary>
Public Class AttendeeList
    Inherits Dictionary(Of StationIdSessionIdPair, Attendee)
End Class

''' <summary>
''' Where a responder is and how to reach them.
''' </summary>
Public Class Attendee
    Public Property LocationName As String
    Public Property PhoneNumber As String
    Public Property Position As SqlGeography
    Public Property UserName As String
End Class
