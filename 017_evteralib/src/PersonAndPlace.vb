' Holds a platform, a location name and a user name, and turns them into a display label. The
' platform is stored but not used when building the label.
Imports System.Text

Public Class PersonAndPlace
    Public Property onPlatform As Misc.Platforms
    Public Property locationName As String
    Public Property username As String
    ''' <summary>
    ''' The three-argument constructor keeps this default. If the four-argument constructor passes
    ''' Nothing, StringBuilder.Append adds nothing, so the two parts are joined directly.
    ''' </summary>
    Public Property separator As String = " - "

    Public Sub New(ByVal onPlatform As Misc.Platforms, ByVal locationName As String, ByVal username As String)
        Me.onPlatform = onPlatform
        Me.locationName = locationName
        Me.username = username
    End Sub

    Public Sub New(ByVal onPlatform As Misc.Platforms, ByVal locationName As String, ByVal username As String, ByVal separator As String)
        Me.onPlatform = onPlatform
        Me.locationName = locationName
        Me.username = username
        Me.separator = separator
    End Sub

    ''' <summary>
    ''' Adds the separator only when both parts are non-empty. For example, user "user1" and
    ''' location "Lab 2" give "user1 - Lab 2". If one part is empty, only the other appears, and if
    ''' both are empty, the label is "???".
    ''' </summary>
    Public Function Description() As String
        Dim sb = New StringBuilder
        If Not String.IsNullOrEmpty(username) Then
            sb.Append(username)
        End If
        If Not String.IsNullOrEmpty(locationName) Then
            If sb.Length > 0 Then
                sb.Append(separator)
            End If
            sb.Append(locationName)
        End If
        If sb.Length = 0 Then sb.Append("???")
        Return sb.ToString
    End Function
End Class
