' Holds a collection of LocationNames
' Note: This is currently implemented as dictionary with no associated
' objects (ugly) because there is no System.Collections.Generic.list with
' add-only semantics. Maybe later.
' See also: http://stackoverflow.com/questions/9407136/why-there-is-no-keyedcollection-in-c
Public Class LocationNameList
    Inherits Dictionary(Of LocationName, Object)

    ''' <summary>
    ''' Keys are compared by LocationName.Equals and GetHashCode, so entries are unique ignoring
    ''' case and surrounding whitespace.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Overloads Sub Add(ByVal logonSessions As LogonSessionList)
        If logonSessions Is Nothing Then
            Throw New ArgumentNullException("logonSessions")
        End If

        For Each logonSession In logonSessions.Values
            Dim name = New LocationName(logonSession.LocationName)
            ' Sessions sharing a location add one entry. The value slot is always Nothing.
            If Not ContainsKey(name) Then
                Add(name, Nothing)
            End If
        Next
    End Sub
End Class
