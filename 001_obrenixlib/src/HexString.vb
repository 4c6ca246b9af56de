Imports System.Text

''' <summary>
''' A partial implementation of a HEX string data type to assist with the serialsation/unserialisation of HEX strings
''' </summary>
Public Class HexString
    Public Property Value As Byte() = New Byte() {}

    Public Sub New(value As Byte())
        Me.Value = value
    End Sub

    Public Sub New(s As String)
        ' Nothing leaves Value as an empty array.
        If s Is Nothing Then Exit Sub

        ' Odd lengths are rejected because each byte takes exactly two hex digits.
        If (s.Length Mod 2) <> 0 Then Throw New FormatException
        If Text.RegularExpressions.Regex.IsMatch(s, "^[0-9A-Fa-f]*$") = False Then Throw New FormatException

        ' s.Length / 2 is a Double. E.g. 6 characters give upper bound 2, so 3 bytes, and "" gives
        ' an empty array.
        ReDim Me.Value(CInt((s.Length / 2) - 1))
        For i = 0 To Me.Value.Length - 1
            Me.Value(i) = Convert.ToByte(s.Substring(i * 2, 2), 16)
        Next
    End Sub

    Public Overrides Function ToString() As String
        If Me.Value Is Nothing Then Return Nothing

        Dim sb = New StringBuilder(Me.Value.Length * 2)
        For Each b As Byte In Me.Value
            ' Two uppercase digits per byte, so output always has even length.
            sb.Append(b.ToString("X02"))
        Next

        Return sb.ToString
    End Function
End Class
