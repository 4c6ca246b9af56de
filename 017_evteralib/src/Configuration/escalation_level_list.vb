' Holds an ordered list of escalation levels and renders it as one line. For two levels that tell
' groups A (wait 10 s) and B, the result is "tell [A] | wait 10s | tell [B]".
Namespace Configuration

    Public Class escalation_level_list
        Inherits System.Collections.Generic.List(Of escalation_level)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Function ToAlgorithmStringSingleLine() As String
            Dim items = New List(Of String)
            For Each item As escalation_level In Me
                ' When TargetGroups is Nothing, the comparison yields Nothing, which If treats as
                ' False, so "None" is shown.
                Dim escalationGroups = If(item.TargetGroups?.Count > 0, item.TargetGroups.ToString, "None")
                items.Add(String.Format("tell [{0}]", escalationGroups))

                items.Add(String.Format("wait {0}s", item.SecsBeforeEscalating))
            Next

            ' last item is always [wait #s] which makes no sense (at the end of the escalation path)
            If items.Count > 0 Then
                items.RemoveAt(items.Count - 1)
                Return String.Join(" | ", items)
            Else
                Return "Empty"
            End If
        End Function
    End Class
End Namespace
