' Lists emergencies with lookups by Guid and filters by location and phase. Each Guid overload
' goes through Find with a PredicateWrapper around HasSameId, so the first emergency with that id
' is the one used.
Imports Microsoft.SqlServer.Types

Public Class EmergencyList
    Inherits System.Collections.Generic.List(Of Emergency)

    Private Function HasSameId(ByVal item As Emergency, ByVal argument As System.Guid) As Boolean
        Return item.ID = argument
    End Function

    Public Overloads Function Contains(ByVal id As System.Guid) As Boolean
        Return Find(New PredicateWrapper(Of Emergency, Guid)(id, AddressOf HasSameId)) IsNot Nothing
    End Function

    Public Overloads Function Find(ByVal id As System.Guid) As Emergency
        Return Find(New PredicateWrapper(Of Emergency, Guid)(id, AddressOf HasSameId))
    End Function

    Public Overloads Sub Remove(ByVal id As Guid)
        ' For an unknown id, Find returns Nothing; List.Remove then finds no such item and leaves
        ' the list unchanged.
        MyBase.Remove(Find(id))
    End Sub

    Public Overloads Function IndexOf(ByVal id As System.Guid) As Integer
        Dim match = Find(New PredicateWrapper(Of Emergency, Guid)(id, AddressOf HasSameId))
        If match Is Nothing Then
            Return -1
        End If
        ' Returns the position of the first match, located by reference once Find has returned the
        ' item.
        Return IndexOf(match)
    End Function

    Public Function SameLocation(ByVal aLocationName As String) As EmergencyList
        If String.IsNullOrEmpty(aLocationName) Then Throw New ArgumentNullException("aLocationName")
        Dim result = New EmergencyList()
        For Each it In Me
            If it.SameLocation(aLocationName) Then
                result.Add(it)
            End If
        Next
        Return result
    End Function

    Public Function SamePhase(ByVal aPhase As Emergency.Phases) As EmergencyList
        Dim result = New EmergencyList()
        For Each it In Me
            ' A bitwise test: passing Raised Or Responding (3) keeps emergencies in either phase,
            ' while AllClear (4) keeps only cleared ones.
            If (it.Phase And aPhase) > 0 Then
                result.Add(it)
            End If
        Next
        Return result
    End Function

End Class
