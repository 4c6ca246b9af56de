' Subclasses a form's window handle to catch WM_HOTKEY messages and pass the hotkey id to a
' callback. It attaches when the form's handle is created and detaches when the handle is
' destroyed, so it follows the handle if the form recreates it.
Imports System.Security.Permissions
Imports System.Diagnostics

Public Class HotkeyNativeWindowListener
    Inherits NativeWindow

    Private _hooked As Form
    Private _callback As HotkeyMessageReceived

    Friend Sub New(formToHook As Form, callback As HotkeyMessageReceived)
        If formToHook Is Nothing Then
            Throw New ArgumentNullException("formToHook")
        End If

        If callback Is Nothing Then
            Throw New ArgumentNullException("callback")
        End If

        AddHandler formToHook.HandleCreated, AddressOf OnHandleCreated
        AddHandler formToHook.HandleDestroyed, AddressOf OnHandleDestroyed
        _hooked = formToHook
        _callback = callback
    End Sub

    Private Sub OnHandleCreated(sender As Object, e As EventArgs)
        AssignHandle(DirectCast(sender, Form).Handle)
    End Sub

    Private Sub OnHandleDestroyed(sender As Object, e As EventArgs)
        ReleaseHandle()
    End Sub

    <DebuggerStepThrough()> _
    <PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
    Protected Overrides Sub WndProc(ByRef m As Message)
        Const WM_HOTKEY As Integer = &H312

        If (m.Msg = WM_HOTKEY) Then
            ' For WM_HOTKEY, wParam carries the id that was given to RegisterHotKey.
            _callback(CInt(m.WParam))
        End If

        ' Every message, hotkey or not, still goes to the base handler so the form keeps its
        ' normal processing.
        MyBase.WndProc(m)
    End Sub

    Friend Delegate Sub HotkeyMessageReceived(id As Integer)

End Class
