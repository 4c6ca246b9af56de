''' <summary>
''' The one-character wire form of Misc.Platforms used in IPM and ISM messages.
''' </summary>
Public NotInheritable Class Platform
    Private Sub New()
    End Sub

    Public Shared Function EnumToChar(value As Misc.Platforms) As Char
        Select Case value
            Case Misc.Platforms.Windows : Return "W"c
            Case Misc.Platforms.Android : Return "A"c
            Case Misc.Platforms.iOS : Return "I"c
            Case Else : Return "U"c
        End Select
    End Function

    ''' <summary>
    ''' A character that names no platform gives Unknown.
    ''' </summary>
    Public Shared Function CharToEnum(value As Char) As Misc.Platforms
        Select Case value
            Case "W"c : Return Misc.Platforms.Windows
            Case "A"c : Return Misc.Platforms.Android
            Case "I"c : Return Misc.Platforms.iOS
            Case Else : Return Misc.Platforms.Unknown
        End Select
    End Function
End Class
