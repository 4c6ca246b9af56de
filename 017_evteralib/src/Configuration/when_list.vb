' Lists escalation entries; CanRaise gathers every entry's keys in order, keeping duplicates.
Imports System.Collections.Generic

Namespace Configuration

    Public Class when_list
        Inherits List(Of [when])

        Public Function CanRaise() As String()
            Dim result = New List(Of String)
            For Each eachWhen In Me
                result.AddRange(eachWhen.Keys.ToArray())
            Next
            Return result.ToArray()
        End Function

    End Class

End Namespace
