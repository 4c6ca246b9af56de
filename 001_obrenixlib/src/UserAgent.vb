Imports System.Text
Imports System.ComponentModel

''' <summary>
''' Gets and sets the process's URL moniker user-agent string through WinAPI wrappers.
''' </summary>
Public Class UserAgent

    Public Shared Property AsString As String
        Get
            ' The call gets capacity minus one as the buffer size, and the getter returns whatever
            ' text it placed in the 512-character buffer.
            Dim sb As New StringBuilder(512)
            Dim cbUserAgent As Integer = 0
            ' &H10000001 = URLMON_OPTION_USERAGENT
            Dim result As Integer = WinAPI.UrlMkGetSessionOption(
              &H10000001, sb, sb.Capacity - 1, cbUserAgent,
              0
            )
            Return sb.ToString()
        End Get
        Set(value As String)
            If value Is Nothing Then Throw New ArgumentNullException("value")
            Dim sb As New StringBuilder(value)
            Dim result As Integer = WinAPI.UrlMkSetSessionOption(
              &H10000001, sb, sb.Length, 0
            )
            ' Any nonzero result is raised as a Win32Exception carrying that code.
            If result <> 0 Then Throw New Win32Exception(result)
        End Set
    End Property
End Class
