''' <summary>
''' The short names of Misc.Classifications typed by users: FR (for real) and JT (just testing).
''' </summary>
Public NotInheritable Class Classification
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Any other text gives Unknown.
    ''' </summary>
    Public Shared Function StringToEnum(value As String) As Misc.Classifications
        Select Case value
            Case "FR" : Return Misc.Classifications.ForReal
            Case "JT" : Return Misc.Classifications.JustTesting
            Case Else : Return Misc.Classifications.Unknown
        End Select
    End Function
End Class
