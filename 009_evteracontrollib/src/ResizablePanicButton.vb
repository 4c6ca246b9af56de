' A user control that draws a panic button. The button's image, tooltip and double-click
' availability come from three inputs: the operational status, the emergency phase and the
' colleague count in _heartCount. The HeartCount, Phase and OperationalStatus setters, and the
' animation timer, all go through RefreshAppearance, which moves to the UI thread first. Hovering
' shows a resize handle, and dragging it makes the parent window resize from its bottom-right
' corner. Timer1 or mouse-leave hides the handle again. The Paint handler can draw a tinted
' custom-alert image over the button, and double-clicks on the button or the handle are raised as
' this control's own DoubleClick.
Imports evtera.[lib]
Imports evtera.[lib].Emergency
Imports PictureButton.PushStateModule
Imports System.Drawing.Imaging
Imports obrenix.[lib]
Imports evtera.[lib].Configuration
Imports System.Resources

Public Class ResizablePanicButton
  ''' <summary>
  ''' The trace source is named after the runtime type, so a subclass logs under its own name.
  ''' </summary>
  Private _myTraceSource As New TraceSource(Me.GetType().FullName)

  Public Event PhaseChanged(sender As Object, e As EventArgs)

  ''' <summary>
  ''' Sentinel for an unknown colleague count. Because it is Int32.MaxValue, every "&gt; 0" test
  ''' treats it as having colleagues.
  ''' </summary>
  Public Const INDETERMINATE As Integer = System.Int32.MaxValue

  Private _heartCount As Integer = INDETERMINATE
  Public Property HeartCount As Integer
    Get
      Return _heartCount
    End Get
    Set(ByVal value As Integer)
      _heartCount = value
      ' Every assignment refreshes the appearance, even when the value is unchanged.
      RefreshAppearance()
    End Set
  End Property

  Private _phase As Emergency.Phases
  Public Property Phase As Emergency.Phases
    Get
      Return _phase
    End Get
    Set(ByVal value As Emergency.Phases)
      Dim oldPhase = _phase
      _phase = value

      ' The animation restarts only on entry to Raised. Setting Raised again keeps the
      ' current stage, and any other phase stops it.
      If value = Phases.Raised And oldPhase <> Phases.Raised Then ResetAnimation()
      ' Passing Infinite for both due time and period stops the animation timer without disposing
      ' it.
      If value <> Phases.Raised Then _animationTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
      RefreshAppearance()

      ' The event fires only on a real change, and only after the new appearance has been applied.
      If value <> oldPhase Then RaiseEvent PhaseChanged(Me, New System.EventArgs)
    End Set
  End Property

  ''' <summary>
  ''' Good is 4, so the values are not contiguous. Every state other than Good disables double-click
  ''' and suppresses the custom-alert overlay.
  ''' </summary>
  Public Enum OperationalStates
    LicenceInvalid
    LicenceExpired
    ReceiveOnly
    Good = 4
  End Enum

  Private _operationalStatus As OperationalStates = OperationalStates.Good

  Public Property OperationalStatus As OperationalStates
    Get
      Return _operationalStatus
    End Get
    Set(value As OperationalStates)
      _operationalStatus = value
      RefreshAppearance()
    End Set
  End Property

  ''' <summary>
  ''' Cycles 0, 1, 2 and picks which activation image is shown while Raised with no colleagues.
  ''' </summary>
  Private _activationAnimationStage As Byte = 0

  Private Sub ResetAnimation()
    _activationAnimationStage = 0
    ' The first tick comes after 1000 ms and then one every 1000 ms, so all three stages take
    ' three seconds.
    _animationTimer.Change(1000, 1000)
  End Sub

  Private _animationTimer As New Threading.Timer(AddressOf animationTimerCallback)
  ''' <summary>
  ''' Runs on a thread-pool thread, which is why RefreshAppearance marshals itself. It keeps ticking
  ''' while Raised even when colleagues exist, but then the image stays red.
  ''' </summary>
  Private Sub animationTimerCallback(state As Object)
    _activationAnimationStage += 1
    If _activationAnimationStage > 2 Then _activationAnimationStage = 0
    RefreshAppearance()
  End Sub

  ''' <summary>
  ''' Only stored and returned here.
  ''' </summary>
  Private _periodToShowAttendingImage As Integer

  Public Property PeriodToShowAttendingImage As Integer
    Get
      Return _periodToShowAttendingImage
    End Get
    Set(value As Integer)
      _periodToShowAttendingImage = value
    End Set
  End Property

  ''' <summary>
  ''' Only the centre point is tested. For (100,50,200,80) the centre is (200,90), and the result is
  ''' False if any screen contains that point. The "/" gives a Double that is implicitly converted
  ''' to Integer.
  ''' </summary>
  Public Function IsTooFarOffScreen(r As Rectangle) As Boolean
    Dim p As New Point(r.Left + (r.Width / 2), r.Top + r.Height / 2)
    For Each scr As Screen In Screen.AllScreens
      If scr.Bounds.Contains(p) Then
        'Good enough for us
        Return False
      End If
    Next
    Return True
  End Function

  Public Function IsTooFarOffScreen() As Boolean
    Return IsTooFarOffScreen(RectangleToScreen(Me.Bounds))
  End Function

  Private _GrabbedResizeHandle As Boolean = False
  ''' <summary>
  ''' Stopping before re-enabling restarts Timer1's interval, so each hover postpones the next hide
  ''' attempt.
  ''' </summary>
  Friend Sub ShowResizeHandle()
    _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "ShowResizeHandle")
    RealignResizeHandle(Me.Bounds)
    ResizeHandle.Visible = True
    If Timer1.Enabled Then Timer1.Stop()
    Timer1.Enabled = True
    Me.ParentForm.Invalidate()
  End Sub

  ''' <summary>
  ''' Called by mouse-leave and by every Timer1 tick. While the cursor is inside or a drag is in
  ''' progress, it returns and leaves the timer running, so later ticks retry.
  ''' </summary>
  Private Sub HideResizeHandle()
    _myTraceSource.TraceEvent(TraceEventType.Verbose, 0,
                               "HideResizeHandle: Bounds={0}, Cursor.Position={1}", Me.Bounds, Cursor.Position)
    If Me.Bounds.Contains(PointToClient(Cursor.Position)) Then
      _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "HideResizeHandle: No action cos mouse still within bounds")
      Exit Sub
    End If

    If _GrabbedResizeHandle Then
      _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "HideResizeHandle: No action cos resizing")

      Exit Sub
    End If

    ResizeHandle.Visible = False
    ' Disabling the timer here ends the retry loop that ShowResizeHandle started.
    Timer1.Enabled = False
    Me.ParentForm.Invalidate()
  End Sub

  Private Sub ResizeHandle_DoubleClick(sender As Object, e As EventArgs) Handles ResizeHandle.DoubleClick

    _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "ResizeHandle_DoubleClick")

    ' The handle sits over the button, so its double-click is forwarded only in the same Good
    ' state in which the button itself can enable double-click.
    If _operationalStatus <> OperationalStates.Good Then
      _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "ResizeHandle_DoubleClick. Ignored due to _operationalStatus")
      Exit Sub
    End If

    Me.OnDoubleClick(e)

  End Sub

  ''' <summary>
  ''' Untyped, so it is Object, and assignments convert implicitly to custom_alert. An equal value
  ''' causes no repaint.
  ''' </summary>
  Public Property CustomAlert
    Get
      Return _customAlert
    End Get
    Set(value)
      If Object.Equals(value, _customAlert) Then Exit Property
      _customAlert = value
      Me.Invalidate()
    End Set
  End Property

  Private _customAlert As custom_alert

  Private Sub ResizeHandle_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ResizeHandle.MouseDown
    If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
    ' The grab flag is set by a left-button press and cleared by left release or by leaving the
    ' handle.
    _GrabbedResizeHandle = True
  End Sub

  Private Sub ResizeHandle_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ResizeHandle.MouseUp
    If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
    _GrabbedResizeHandle = False
  End Sub

  Private Sub ResizeHandle_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ResizeHandle.MouseMove
    If Not _GrabbedResizeHandle Then Exit Sub

    ' The capture is released, then a non-client left-button-down with HTBOTTOMRIGHT is sent to
    ' the parent, so Windows runs its own bottom-right border resize of the parent.
    WinAPI.ReleaseCapture()
    WinAPI.SendMessage(Parent.Handle, WinAPI.WM_NCLBUTTONDOWN, WinAPI.HTBOTTOMRIGHT, 0)
    Parent.Invalidate()
  End Sub

  Private Sub ResizeHandle_MouseLeave(sender As Object, e As EventArgs) Handles ResizeHandle.MouseLeave
    _GrabbedResizeHandle = False
  End Sub

  Private Sub PictureButton_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles PictureButton1.Paint

    ' Only the Good state ever paints an overlay.
    If _operationalStatus <> OperationalStates.Good Then
      Exit Sub
    End If

    ' Only the clip size is used. The overlay is centred in a rectangle of that size anchored at
    ' (0,0).
    Dim paintBounds = System.Drawing.Rectangle.Round(e.Graphics.ClipBounds)

    ' The overlay is drawn only for Raised with colleagues and for AllClear. Other
    ' phases that pass this test only get the tooltip.
    If (_phase = Phases.Raised AndAlso _heartCount > 0) OrElse (_phase <> Phases.Responding AndAlso _phase <> Phases.Raised) Then
      If _customAlert IsNot Nothing Then
        Try
          ' A new ResourceManager is built on every paint, reading this assembly's non-localisable
          ' resources.
          Dim rm As New System.Resources.ResourceManager("evtera.control.lib.nonlocalisable", GetType(ResizablePanicButton).Assembly)

          ' The default alert draws nothing and leaves the tooltip as RefreshAppearance set it.
          If _customAlert.Key <> "customalert.default" Then
            Dim image As Bitmap

            ' A lookup that throws or a resource that is not a Bitmap is treated the same as a
            ' missing image.
            Try
              image = DirectCast(rm.GetObject(_customAlert.ImageResourceName), Bitmap)
            Catch ex As Exception
              image = Nothing
            End Try

            If image Is Nothing Then
              ' The hint is overwritten on the shared custom_alert object, so the missing-imagery
              ' message persists after this paint.
              _customAlert.Hint = My.Resources.localisable.CustomAlert_Missing_Imagery_Message
              image = DirectCast(rm.GetObject("border_none"), Bitmap)
            End If

            ' The image takes 60% of each dimension. For 100x100 that is 60x60, and the rectangle
            ' becomes (20,20,60,60) after Single-to-Integer conversion.
            Dim w = paintBounds.Width * 0.6F
            Dim h = paintBounds.Height * 0.6F

            Dim alertRectangle = New Rectangle(paintBounds.Width / 2 - w / 2,
                                               paintBounds.Height / 2 - h / 2,
                                               w,
                                               h)

            ' Raised reaches this point only with colleagues, because of the outer test. Phases
            ' other than AllClear and Raised draw nothing but still update the tooltip.
            Select Case _phase
              Case Phases.AllClear : If _heartCount > 0 Then
                                             DrawAlertTypeImageWithColor(e.Graphics, alertRectangle, image, Color.DarkGreen)
                                           Else
                                             DrawAlertTypeImageWithColor(e.Graphics, alertRectangle, image, Color.Gray)
                                           End If
              Case Phases.Raised : If _heartCount > 0 Then
                                         DrawAlertTypeImageWithColor(e.Graphics, alertRectangle, image, Color.DarkRed)
                                       End If
            End Select

            SetToolTip(If(_customAlert?.Hint, String.Empty))
          End If

        Catch ex As ArgumentNullException
          _myTraceSource.TraceEvent(TraceEventType.Error, 0, ex.Message)
        End Try
      End If
    End If
  End Sub

  Private Sub DrawAlertTypeImageWithColor(g As Graphics, rectangle As Rectangle, alertImage As Bitmap, color As Color)

    ' The matrix is an identity plus a translation row that adds the colour's channels scaled to
    ' 0..1, with alpha unchanged. For DarkGreen (0,100,0) it adds about 0.39 to green. Black
    ' pixels take the tint and white pixels saturate to white.
    Dim recolorMatrix = New ColorMatrix(New Single()() _
                                        {New Single() {1, 0, 0, 0, 0},
                                         New Single() {0, 1, 0, 0, 0},
                                         New Single() {0, 0, 1, 0, 0},
                                         New Single() {0, 0, 0, 1, 0},
                                         New Single() {color.R / 255, color.G / 255, color.B / 255, 0, 0}})

    Dim attr As New ImageAttributes
    attr.SetColorMatrix(recolorMatrix)

    g.DrawImage(alertImage,
                rectangle,
                0, 0, alertImage.Width, alertImage.Height,
                GraphicsUnit.Pixel, attr)
  End Sub

  ''' <summary>
  ''' Invoke is synchronous, so a timer callback blocks until the UI thread has applied the
  ''' appearance.
  ''' </summary>
  Private Sub RefreshAppearance()
    If Me.InvokeRequired Then
      Me.Invoke(New MethodInvoker(AddressOf RefreshAppearance))
      Exit Sub
    End If

    ' The status is checked before the phase. A non-Good status shows its fixed image in the Up
    ' state whatever the phase is.
    Select Case _operationalStatus
      Case OperationalStates.LicenceInvalid
        Me.PictureButton1.UpImage = My.Resources.nonlocalisable.keybutton
        Me.PictureButton1.State = PushState.Up
        SetToolTip(My.Resources.localisable.PanicButton_NoLicenceState_Tooltip)
        PictureButton1.DoubleClickEnabled = False
      Case OperationalStates.LicenceExpired
        PictureButton1.UpImage = My.Resources.nonlocalisable.expired
        Me.PictureButton1.State = PushState.Up
        SetToolTip(My.Resources.localisable.PanicButton_LicenceExpired_Tooltip)
        PictureButton1.DoubleClickEnabled = False
      Case OperationalStates.ReceiveOnly
        PictureButton1.UpImage = My.Resources.nonlocalisable.grey_receive_only
        Me.PictureButton1.State = PushState.Up
        SetToolTip(My.Resources.localisable.PanicButton_ReceiveOnly_Tooltip)
        PictureButton1.DoubleClickEnabled = False
      Case OperationalStates.Good
        Select Case _phase
          Case Emergency.Phases.Raised
            ' With no colleagues the animated activation images show. Otherwise a steady red image
            ' shows.
            If _heartCount <= 0 Then
              Select Case _activationAnimationStage
                Case 0 : PictureButton1.DownImage = My.Resources.nonlocalisable.activatestage1
                Case 1 : PictureButton1.DownImage = My.Resources.nonlocalisable.activatestage2
                Case 2 : PictureButton1.DownImage = My.Resources.nonlocalisable.activatestage3
              End Select

              SetToolTip(My.Resources.localisable.PanicButton_DownState_NoColleagues_Tooltip)
            Else
              PictureButton1.DownImage = My.Resources.nonlocalisable.red
              SetToolTip(My.Resources.localisable.PanicButton_DownState_Tooltip)
            End If

            Me.PictureButton1.State = PushState.Down
            PictureButton1.DoubleClickEnabled = True
          Case Emergency.Phases.Responding
            PictureButton1.DownImage = My.Resources.nonlocalisable.smiley
            PictureButton1.State = PushState.Down
            SetToolTip(My.Resources.localisable.PanicButton_AttendingState_Tooltip)
            PictureButton1.DoubleClickEnabled = False
          Case Emergency.Phases.AllClear
            ' With an unknown count the previous UpImage and tooltip are kept. The Up state and
            ' double-click are still applied.
            If _heartCount = INDETERMINATE Then
            ElseIf _heartCount <= 0 Then
              PictureButton1.UpImage = My.Resources.nonlocalisable.grey
              SetToolTip(My.Resources.localisable.PanicButton_NoColleagues_Tooltip)
            Else
              PictureButton1.UpImage = My.Resources.nonlocalisable.green
              SetToolTip(My.Resources.localisable.PanicButton_UpState_Tooltip)
            End If

            Me.PictureButton1.State = PushState.Up
            PictureButton1.DoubleClickEnabled = True
        End Select
    End Select

    ' Redrawn so the handle stays painted over the newly assigned image.
    ResizeHandle.Invalidate()

  End Sub

  Private Sub PictureButton_DoubleClick(sender As Object, e As EventArgs) Handles PictureButton1.DoubleClick
    _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "PictureButton_DoubleClick")
    Me.OnDoubleClick(e)
  End Sub

  Private Sub PanicButton_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ' Keeps the handle above PictureButton1 so it can receive mouse input.
    ResizeHandle.BringToFront()
  End Sub

  Private Sub PictureButton_MouseEnter(sender As Object, e As EventArgs) Handles PictureButton1.MouseEnter
    MyBase.OnMouseEnter(e)
  End Sub

  Private Sub PictureButton_MouseHover(sender As Object, e As EventArgs) Handles PictureButton1.MouseHover
    _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "PictureButton_MouseHover")
    ' The handle is shown before the hover is forwarded, so the control's own MouseHover handlers
    ' see it already visible.
    ShowResizeHandle()
    MyBase.OnMouseHover(e)
  End Sub

  Private Sub PictureButton_MouseLeave(sender As Object, e As EventArgs) Handles PictureButton1.MouseLeave
    _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "PictureButton_MouseLeave")
    HideResizeHandle()
    MyBase.OnMouseLeave(e)
  End Sub

  <DebuggerStepThrough()>
  Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
    HideResizeHandle()
  End Sub

  Private nwl As ResizablePanicButtonNativeWindowListener

  Protected Overrides Sub OnParentChanged(e As EventArgs)
    MyBase.OnParentChanged(e)
    ' A fresh listener is built for this control on every parent change.
    nwl = New ResizablePanicButtonNativeWindowListener(Me)
  End Sub

  Protected Overrides Sub OnResize(e As EventArgs)
    MyBase.OnResize(e)
    ' Keeps the handle placed correctly for the new size.
    RealignResizeHandle(Bounds)
  End Sub

  ''' <summary>
  ''' The handle goes at the 45° point of a circle of radius half the width. For width 100 the
  ''' radius is 50 and the offset is 50·sin45 ≈ 35.36, so the location is about (85,85). A 20x20
  ''' handle then reaches 105, so when the bounds are at the origin it snaps to the bottom-right
  ''' corner at (80,80).
  ''' </summary>
  Friend Sub RealignResizeHandle(buttonBounds As Rectangle)
    'Spiral from top-left
    Dim modulus As Single = buttonBounds.Width / 2
    Dim xy As Single = Math.Sin(CSng(45 * Math.PI / 180)) * modulus
    ResizeHandle.Location = New Point(modulus + xy,
                                      modulus + xy)

    _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "RealignResizeHandle: buttonBounds={0}, ResizeHandle.bounds={1}", buttonBounds, ResizeHandle.Bounds)
    If Not buttonBounds.Contains(ResizeHandle.Bounds) Then
      ResizeHandle.Location = New Point(buttonBounds.Width - ResizeHandle.Width,
                                        buttonBounds.Height - ResizeHandle.Height)
    End If
  End Sub

  Private Sub SetToolTip(s As String)
    ' Empty or Nothing deactivates the tooltip instead of assigning blank text, so the earlier
    ' text stays registered but hidden.
    If String.IsNullOrEmpty(s) Then
      ToolTip1.Active = False
    Else
      ToolTip1.SetToolTip(Me.PictureButton1, s)
      ToolTip1.Active = True
    End If
  End Sub
End Class
