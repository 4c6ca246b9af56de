' Groups unrelated static helpers: a screen-saver query, process bitness, making a window topmost,
' and comparing two StringDictionary instances.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports obrenix.lib.WinAPI
Imports SWS = System.Collections.Specialized.StringDictionary

Public Class Misc

    Public Shared Function IsScreenSaverRunning() As Boolean
        Const SPI_GETSCREENSAVERRUNNING As Integer = 114
        Dim value As Integer = -1
        ' A zero return raises Win32Exception, whose parameterless form picks up the last Win32
        ' error; any nonzero value counts as running.
        If SystemParametersInfo(SPI_GETSCREENSAVERRUNNING, 0, value, 0) = 0 Then
            Throw New Win32Exception
        End If
        Return value <> 0
    End Function

    Public Shared Function BitnessOfProcess() As Integer
        ' Pointer size decides the answer: 4 bytes means 32-bit, 8 bytes means 64-bit.
        If IntPtr.Size = 4 Then
            Return 32
        ElseIf IntPtr.Size = 8 Then
            Return 64
        Else
            Throw New Exception("Could not determine ""bitness"" of current process")
        End If
    End Function

    Public Shared Sub SetTopMost(ByVal hWnd As IntPtr)
        If CObj(hWnd) Is Nothing Then Throw New ArgumentNullException(NameOf(hWnd))
        ' IgnoreMove and IgnoreResize leave position and size alone, so only the z-order changes.
        Dim fail As Boolean = SetWindowPos(hWnd, New IntPtr(HWND_TOPMOST), 0, 0, 0, 0, SetWindowPosFlags.IgnoreMove Or SetWindowPosFlags.IgnoreResize) = False
        If fail Then
            Throw New Win32Exception(Marshal.GetLastWin32Error())
        End If
    End Sub

    Public Shared Function StringDictionaryEqual( _
                ByVal first As SWS, _
                ByVal second As SWS _
            ) As Boolean


        ' This also covers the case where both are Nothing.
        If ReferenceEquals(first, second) Then
            Return True
        End If

        If first Is Nothing OrElse second Is Nothing Then
            Return False
        End If

        If first.Count <> second.Count Then
            Return False
        End If

        ' StringDictionary keys are case-insensitive, so {"A"="x"} and {"a"="x"} match; values
        ' compare case-sensitively, so "X" and "x" do not.
        For Each key As String In first.Keys
            If Not second.ContainsKey(key) Then
                Return False
            End If

            If Not Object.Equals(first(key), second(key)) Then
                Return False
            End If
        Next

        Return True
    End Function
End Class
