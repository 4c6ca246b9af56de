' Registers one system-wide hotkey on a companion form and raises HotkeyPressed when it fires. A
' HotkeyNativeWindowListener watches the form's messages and calls back with the hotkey id, and
' the constructor picks the callback by OS version. On version 6.1 and later, Register adds
' MOD_NOREPEAT so the OS suppresses auto-repeat. Older systems rely on a 50 ms filter in the
' handler instead. Available separately probes whether a key combination is free.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Public Class Hotkey

    ''' <summary>
    ''' These are the ids passed to RegisterHotKey. The probe id is removed right after a successful
    ''' probe, and both handlers act only on TriggerButton.
    ''' </summary>
    Private Enum SystemWideHotkeys
        ProbeHotkeyAvailability = &H1
        TriggerButton = &H2
    End Enum

    Private _myTraceSource As New TraceSource(Me.GetType.FullName)

    Public Event HotkeyPressed(sender As Object, e As EventArgs)

    Private _companion As Form
    Private _listener As HotkeyNativeWindowListener
    Private _Win7OrHigher As Boolean

    ''' <summary>
    ''' Used only by the repeat filter. Starting at MinValue lets the first press through.
    ''' </summary>
    Private _lastPress As DateTime = DateTime.MinValue

    Public Sub New(companion As Form)
        If companion Is Nothing Then
            Throw New ArgumentNullException("toForm")
        End If

        _companion = companion

        Dim v = Environment.OSVersion.Version
        _Win7OrHigher = (v.Major = 6 AndAlso v.Minor >= 1 OrElse v.Major > 6)

        If _Win7OrHigher Then
            _listener = New HotkeyNativeWindowListener(companion, AddressOf HandleHotKey)
        Else
            _listener = New HotkeyNativeWindowListener(companion, AddressOf HandleHotKeyPreventRepeat)
        End If
    End Sub

    ''' <summary>
    ''' Returns -1 when the combination could be registered and 0 when another registration already
    ''' holds it. It throws for any other Win32 error.
    ''' </summary>
    Public Shared Function Available(handle As IntPtr, key As evtera.lib.HotkeyAndModifiers) As Integer
        Dim result = obrenix.lib.WinAPI.RegisterHotKey(handle, SystemWideHotkeys.ProbeHotkeyAvailability, key.Modifiers, CInt(key.KeyOnly))
        If result = 0 Then
            If Marshal.GetLastWin32Error = obrenix.lib.WinAPI.WinAPIError.ERROR_HOTKEY_ALREADY_REGISTERED Then
                Return 0
            Else
                Throw New Win32Exception
            End If
        Else
            'operation successful, if we arrived here it is because the hotkey is free to register.

            'unregister it.
            obrenix.lib.WinAPI.UnregisterHotKey(handle, SystemWideHotkeys.ProbeHotkeyAvailability)

            Return -1
        End If
    End Function

    Public Function Register(key As evtera.lib.HotkeyAndModifiers) As Integer
        Dim m = key.Modifiers

        If _Win7OrHigher Then
            m = m Or obrenix.lib.WinAPI.MOD_NOREPEAT
        Else
            'handleable.. only in hotkey handler.
        End If

        ' Returns the Win32 error code on failure and 0 on success, so callers test for a non-zero
        ' value.
        Dim result = obrenix.lib.WinAPI.RegisterHotKey(_companion.Handle, SystemWideHotkeys.TriggerButton, m, CInt(key.KeyOnly))
        If result = 0 Then
            Return Marshal.GetLastWin32Error
        Else
            Return 0
        End If
    End Function

    Public Sub UnRegister()
        Dim result As Integer = obrenix.lib.WinAPI.UnregisterHotKey(_companion.Handle, SystemWideHotkeys.TriggerButton)
        If result = 0 Then
            Return
        Else
            Return
        End If
    End Sub

    Private Sub HandleHotKey(id As Integer)
        If id <> SystemWideHotkeys.TriggerButton Then
            Return
        End If

        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "HandleHotKey: id={0}", id)

        RaiseEvent HotkeyPressed(Me, EventArgs.Empty)
    End Sub

    Private Sub HandleHotKeyPreventRepeat(id As Integer)
        If id <> SystemWideHotkeys.TriggerButton Then
            Return
        End If

        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "HandleHotKeyPreventRepeat: id={0}", id)

        Dim now = Date.Now
        Dim diff = now.Subtract(_lastPress)
        _lastPress = now

        ' _lastPress is updated before this check, so a steady stream of presses each under 50 ms
        ' apart keeps being ignored.
        If diff.TotalMilliseconds < 50 Then
            '!would see this are Windows OS bug rather than user action.
            _myTraceSource.TraceEvent(TraceEventType.Information, 0, "HandleHotKeyPreventRepeat: Ignored key press < 50 msecs after the previous")
            Return
        End If

        RaiseEvent HotkeyPressed(Me, EventArgs.Empty)
    End Sub

End Class
