Imports PictureButton
Imports Xunit

''' <summary>
''' The tests call the protected handlers directly through the subclasses below, so no real mouse
''' input or visible window is needed except where a timer must run.
''' </summary>
Public Class PictureButtonTests

    ' The mouse handlers are the ones Windows calls; these subclasses hand them to the test.
    Private Class Bi
        Inherits BiStatePictureButton
        Public Sub Press(x As Integer, y As Integer)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub
        Public Sub MoveTo(x As Integer, y As Integer)
            OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, x, y, 0))
        End Sub
        Public Sub DoubleClickIt()
            OnDoubleClick(EventArgs.Empty)
        End Sub
    End Class

    Private Class Tri
        Inherits TriStatePictureButton
        Public Sub Press()
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        End Sub
        Public Sub Release()
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        End Sub
        Public Sub LeaveIt()
            OnMouseLeave(EventArgs.Empty)
        End Sub
        Public Sub DoubleClickIt() ' as Windows gives it: down, up, double-click, up
            Press() : Release()
            OnDoubleClick(EventArgs.Empty)
            Release()
        End Sub
    End Class

    <Fact>
    Public Sub BiState_DoubleClickTogglesOnlyWhenEnabled()
        Dim up As New Bitmap(1, 1), down As New Bitmap(1, 1)
        Dim b As New Bi With {.UpImage = up, .DownImage = down}
        Dim changes = 0, doubleClicks = 0
        AddHandler b.PushStateChanged, Sub() changes += 1
        AddHandler b.DoubleClick, Sub() doubleClicks += 1
        ' Before any click the button shows UpImage.
        Assert.Same(up, b.Image)

        ' While DoubleClickEnabled is off, a double-click leaves the state Up. It raises neither
        ' PushStateChanged nor DoubleClick, which is why their sum is checked against zero.
        b.DoubleClickIt()
        Assert.Equal(PushState.Up, b.State)
        Assert.Equal(0, changes + doubleClicks)

        b.DoubleClickEnabled = True
        b.DoubleClickIt()
        Assert.Equal(PushState.Down, b.State)
        Assert.Same(down, b.Image)
        b.DoubleClickIt()
        Assert.Equal(PushState.Up, b.State)
        Assert.Same(up, b.Image)
        ' Each enabled double-click toggled once, and it raised one state change and one
        ' DoubleClick, so the two cycles give 2 of each.
        Assert.Equal(2, changes)
        Assert.Equal(2, doubleClicks)
    End Sub

    <Fact>
    Public Sub BiState_DragOfTwoPixelsMovesTheParentForm()
        Dim f As New Form, p As New Panel, b As New Bi With {.DragMeToMoveForm = True}
        p.Controls.Add(b)
        f.Controls.Add(p)
        ' The handle of the form to move is kept in a private field, so reflection is the only way
        ' the test can observe it.
        Dim target = GetType(BiStatePictureButton).GetField("_HandleOfParentForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

        b.Press(10, 10)
        ' A one-pixel move from the press point is below the drag threshold, so no form handle has
        ' been taken yet.
        b.MoveTo(11, 10)
        Assert.Equal(IntPtr.Zero, CType(target.GetValue(b), IntPtr))
        ' The move message (WM_NCLBUTTONDOWN, HTCAPTION) goes to the form above the panel.
        b.MoveTo(12, 10)
        ' The stored handle is the form's, not the panel's, even though the button sits directly
        ' on the panel.
        Assert.Equal(f.Handle, CType(target.GetValue(b), IntPtr))
        f.Dispose()
    End Sub

    <Fact>
    Public Sub TriState_ClicksCycleUpInbetweenDown_AndDoubleClickReturnsUp()
        ' A new Tri starts Up, so the first click moves it to Inbetween.
        Dim t As New Tri
        t.Press() : t.Release()
        Assert.Equal(PushState.Inbetween, t.State)
        t.Press() : t.Release()
        Assert.Equal(PushState.Down, t.State)
        ' Clicking at Down does not wrap around to Up; the cycle stops at Down.
        t.Press() : t.Release()
        Assert.Equal(PushState.Down, t.State)
        t.DoubleClickIt()
        Assert.Equal(PushState.Up, t.State)
        ' From Up, the press and release inside DoubleClickIt first give Inbetween, and the test
        ' expects the whole sequence to end at Down.
        t.DoubleClickIt()
        Assert.Equal(PushState.Down, t.State)
    End Sub

    <Fact>
    Public Sub TriState_TwoSecondHoldLatchesDown_LeavingCancelsIt()
        ' The buttons start from different states: held and left start Up, while heldFromInbetween
        ' starts at Inbetween. Both held buttons should still end at Down.
        Dim f As New Form, held As New Tri, left As New Tri, heldFromInbetween As New Tri With {.State = PushState.Inbetween}
        f.Controls.Add(held)
        f.Controls.Add(left)
        f.Controls.Add(heldFromInbetween)
        ' The form is shown and the loop below pumps window messages for three seconds, longer
        ' than the two-second hold, so that anything the buttons wait on through the message queue
        ' can fire.
        f.Show()
        held.Press()
        heldFromInbetween.Press()
        left.Press()
        left.LeaveIt()
        Dim until = Now.AddSeconds(3)
        While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        held.Release()
        heldFromInbetween.Release()
        Assert.Equal(PushState.Down, held.State)
        Assert.Equal(PushState.Down, heldFromInbetween.State)
        ' Left is never released, and it ends at Inbetween rather than Down: leaving the button
        ' cancelled its hold.
        Assert.Equal(PushState.Inbetween, left.State)
        f.Close()
    End Sub

End Class
