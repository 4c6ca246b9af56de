''' <summary>
''' Holds custom alert keys as a list of strings that converts to and from comma-separated text.
''' ToString joins the keys with commas. Parse rejects null or empty input and splits on every
''' comma, keeping empty pieces, so "a,,b" gives three keys and "a,b" round-trips unchanged.
''' </summary>
Public Class CustomAlertKeyList
    Inherits List(Of String)

    Public Overrides Function ToString() As String
        Dim result As New System.Text.StringBuilder()
        For Each key In Me
            If result.Length > 0 Then
                result.Append(",")
            End If
            result.Append(key)
        Next
        Return result.ToString()
    End Function

    Public Sub New()
    End Sub

    Private Sub New(ByVal capacity As Integer)
        MyBase.New(capacity)
    End Sub

    Public Sub New(ByVal collection As IEnumerable(Of String))
        MyBase.New(collection)
    End Sub

    Public Shared Function Parse(ByVal s As String) As CustomAlertKeyList
        If String.IsNullOrEmpty(s) Then
            Throw New ArgumentNullException("s")
        End If
        Return New CustomAlertKeyList(s.Split({","}, StringSplitOptions.None))
    End Function

End Class
