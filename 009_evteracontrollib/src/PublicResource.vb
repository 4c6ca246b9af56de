''' <summary>
''' Shared members expose resources from the nonlocalisable resource set, and a check reports
''' whether a named entry exists.
''' </summary>
Public Class PublicResource
    Public Shared ReadOnly Property assist_call As System.IO.UnmanagedMemoryStream
        Get
            Return My.Resources.nonlocalisable.assist_call
        End Get
    End Property

    Public Shared ReadOnly Property ralrobex() As System.Drawing.Icon
        Get
            Return My.Resources.nonlocalisable.ralrobex
        End Get
    End Property

    Public Shared Function resource_exists(ByVal ResourceName As String) As Boolean
        Try
            ' Each call builds a new ResourceManager over this class's assembly.
            Dim objResourceManager = New System.Resources.ResourceManager("evtera.control.lib.nonlocalisable", GetType(PublicResource).Assembly)
            If (objResourceManager IsNot Nothing AndAlso ResourceName IsNot Nothing) Then
                Return objResourceManager.GetObject(ResourceName) IsNot Nothing
            End If
            ' A Nothing name gives False.
            Return False
        Catch exp As Exception
            ' Any exception from the lookup also gives False, so callers never see it thrown.
            Return False
        End Try
    End Function
End Class
