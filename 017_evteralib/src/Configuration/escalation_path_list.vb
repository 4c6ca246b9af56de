' A dictionary of escalation paths with no extra behaviour; callers choose the keys.
Namespace Configuration

    Public Class escalation_path_list
        Inherits Dictionary(Of String, escalation_path)

        Public Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace
