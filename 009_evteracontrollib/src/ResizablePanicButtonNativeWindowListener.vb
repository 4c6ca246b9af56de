' Hooks the parent form of a ResizablePanicButton to adjust interactive resizing and moves before
' Windows applies them. The form's handle is assigned on HandleCreated and released on
' HandleDestroyed. WM_SIZING rectangles are reshaped from the control's size and passed to the
' control so it can realign and show its resize handle. WM_WINDOWPOSCHANGING moves or sizes that
' the control reports as too far off screen are blocked.
Imports obrenix.lib.WinAPI

Public Class ResizablePanicButtonNativeWindowListener
    Inherits System.Windows.Forms.NativeWindow
    Private _hooked As control.lib.ResizablePanicButton

    Public Sub New(controlToHook As control.lib.ResizablePanicButton)
        If controlToHook Is Nothing Then Throw New ArgumentNullException("controlToHook")
        ' Both the control and its ParentForm must exist at construction, and a form handle
        ' created before this point is not picked up, since only later HandleCreated events assign
        ' it.
        If controlToHook.ParentForm Is Nothing Then Throw New ArgumentNullException("controlToHook.ParentForm")
        AddHandler controlToHook.ParentForm.HandleCreated, AddressOf OnHandleCreated
        AddHandler controlToHook.ParentForm.HandleDestroyed, AddressOf OnHandleDestroyed
        _hooked = controlToHook
    End Sub

    Private Sub OnHandleCreated(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.AssignHandle(CType(sender, Form).Handle)
    End Sub

    Private Sub OnHandleDestroyed(ByVal sender As Object, ByVal e As EventArgs)
        Me.ReleaseHandle()
    End Sub

    <System.Diagnostics.DebuggerStepThrough>
    <Security.Permissions.PermissionSetAttribute(Security.Permissions.SecurityAction.Demand, Name:="FullTrust")>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_SIZING Then
            Dim sizingRect As RECT = CType(Runtime.InteropServices.Marshal.PtrToStructure(m.LParam, GetType(RECT)), RECT)
            Dim wParam As Integer

            wParam = m.WParam.ToInt32()
            If wParam = WMSZ_LEFT Or wParam = WMSZ_RIGHT Then
                ' Rewrites one edge of the proposed screen rectangle from the control's current
                ' size; for example, dragging the right edge while the control is 80 wide sets
                ' Bottom to Top + 80.
                sizingRect.Bottom = sizingRect.Top + 1 * _hooked.Width / 1
            ElseIf wParam = WMSZ_TOP Or wParam = WMSZ_BOTTOM Then
                sizingRect.Right = sizingRect.Left + 1 * _hooked.Height / 1
            ElseIf wParam = WMSZ_BOTTOMRIGHT Then
                sizingRect.Bottom = sizingRect.Top + 1 * _hooked.Width / 1
            ElseIf wParam = WMSZ_TOPLEFT Then
                sizingRect.Left = sizingRect.Right - 1 * _hooked.Height / 1
            End If

            ' Writing the edited RECT back into the LParam buffer is what makes Windows use it
            ' when MyBase.WndProc runs below.
            Runtime.InteropServices.Marshal.StructureToPtr(sizingRect, m.LParam, True)

            Dim ResizedRect As Rectangle = New Rectangle(sizingRect.Left, sizingRect.Top, sizingRect.Right - sizingRect.Left, sizingRect.Bottom - sizingRect.Top)

            ' The WM_SIZING rectangle is in screen coordinates, so it is converted to the
            ' control's client coordinates first.
            _hooked.RealignResizeHandle(_hooked.RectangleToClient(ResizedRect))
            _hooked.ShowResizeHandle()
        Else
            If m.Msg = WM_WINDOWPOSCHANGING Then
                PreventMoveOffScreen(m.LParam)
            End If
        End If
        MyBase.WndProc(m)    '  windows handles the resize
    End Sub

    <DebuggerStepThroughAttribute()>
    Private Sub PreventMoveOffScreen(LParam As IntPtr)
        Dim Changing As Boolean = False
        Dim windowPosition As WINDOWPOS = DirectCast(Runtime.InteropServices.Marshal.PtrToStructure(LParam, GetType(WINDOWPOS)), WINDOWPOS)

        ' Adding SWP_NOMOVE or SWP_NOSIZE makes Windows keep the current position or size, and the
        ' structure is written back only when a flag was added.
        If (windowPosition.flags And SWP_NOMOVE) = 0 Then
            If _hooked.IsTooFarOffScreen(New Rectangle(windowPosition.x, windowPosition.y, windowPosition.cx, windowPosition.cy)) Then
                windowPosition.flags = windowPosition.flags Or SWP_NOMOVE
                Changing = True
            End If
        End If
        If (windowPosition.flags And SWP_NOSIZE) = 0 Then
            If _hooked.IsTooFarOffScreen(New Rectangle(windowPosition.x, windowPosition.y, windowPosition.cx, windowPosition.cy)) Then
                windowPosition.flags = windowPosition.flags Or SWP_NOSIZE
                Changing = True
            End If
        End If
        If Changing Then Runtime.InteropServices.Marshal.StructureToPtr(windowPosition, LParam, True)
    End Sub

End Class
