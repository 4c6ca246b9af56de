Imports System.IO

Namespace Global.obrenix.extension

    ''' <summary>
    ''' Reads the values of an INI file: [section] headers and key=value lines; names match without
    ''' regard to case, and a line starting with ';' is a comment.
    ''' </summary>
    Public Class IniFile
        Private ReadOnly _path As String

        Public Sub New(ByVal path As String)
            _path = path
        End Sub

        ''' <summary>
        ''' The value of the key in the section, or the default when the file, the section or the key
        ''' is missing.
        ''' </summary>
        Public Function GetString(ByVal section As String, ByVal key As String, ByVal [default] As String) As String
            If Not File.Exists(_path) Then Return [default]
            Dim current As String = Nothing
            For Each raw In File.ReadAllLines(_path)
                Dim line = raw.Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    current = line.Substring(1, line.Length - 2).Trim()
                ElseIf Not line.StartsWith(";") AndAlso line.Contains("=") AndAlso String.Equals(current, section, StringComparison.OrdinalIgnoreCase) Then
                    Dim i = line.IndexOf("="c)
                    If String.Equals(line.Substring(0, i).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                        Return line.Substring(i + 1).Trim()
                    End If
                End If
            Next
            Return [default]
        End Function
    End Class

End Namespace
