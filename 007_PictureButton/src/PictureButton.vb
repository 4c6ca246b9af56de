Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Runtime.InteropServices

''' <summary>
''' A PictureBox that's either UP or DOWN (i.e. "checked" or "unchecked").
''' </summary>
''' <remarks>
''' Someone needed a PictureBox control that was a check button!.
''' </remarks>
Public Class BiStatePictureButton
    Inherits PictureBox

    ''' <summary>
    ''' The source is named after the runtime type, so a subclass traces under its own name.
    ''' </summary>
    Private _myTraceSource As New TraceSource(Me.GetType.FullName)

    ''' <summary>
    ''' Encapsulates the name of the build in .PropertyChanged() methods in WinForms
    ''' </summary>
    ''' <remarks>
    ''' See 
    ''' http://stackoverflow.com/questions/1181045/c-sharp-automatic-property-changed-implemented-how-do-i-implement-it-def-of-ch
    ''' </remarks>
    Public Event PushStateChanged As EventHandler

    Private _upImage As Image
    Private _downImage As Image

    Private _state As PushState
    Private _dragMeToMoveForm As Boolean = False
    Private _doubleClickEnabled As Boolean

    Private _interpolationMode As InterpolationMode = InterpolationMode.Bilinear

    Private _HandleOfParentForm As IntPtr = IntPtr.Zero
    Private _leftMouseButtonDownAt As Point = Point.Empty

    ''' <summary>
    ''' The HIDDEN Image property
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Overloads ReadOnly Property Image() As Image
        Get
            Return MyBase.Image
        End Get
    End Property

    ''' <summary>
    ''' Image shown when in the UP position
    ''' </summary>
    <Category("Appearance")> _
    <Description("Image to show when the button is in the up position")> _
    Public Property UpImage() As Image
        Get
            Return _upImage
        End Get
        Set(ByVal value As Image)
            _upImage = value
            ShowImage()
        End Set
    End Property

    ''' <summary>
    ''' Image shown when in the DOWN position
    ''' </summary>
    <Category("Appearance")> _
    <Description("Image to show when the button is in the down position")> _
    Public Property DownImage() As Image
        Get
            Return _downImage
        End Get
        Set(ByVal value As Image)
            _downImage = value
            ShowImage()
        End Set
    End Property

    ''' <summary>
    ''' The current state (up or down, checked or unchecked)
    ''' </summary>
    <Category("Appearance")> _
    <Description("Indicates the state of the component")> _
    Public Property State() As PushState
        Get
            Return _state
        End Get
        Set(ByVal value As PushState)
            ' Setting State redraws only when the value changes and never raises PushStateChanged.
            ' Only ChangeStateTo raises it.
            Dim changing As Boolean = (value <> _state)
            _state = value
            If (changing) Then
                ShowImage()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Enables/disables the functionality of allowing the user to drag the button around the screen and moving its parent form.
    ''' </summary>
    ''' <remarks>Warning: Don't set this to TRUE unless you really want users to be able to move their parent form or their buttons and dragging these buttons should do naught!</remarks>
    <Category("Behavior")> _
    <Description("When TRUE, dragging this control causes the form to the moved around the screen")> _
    Public Property DragMeToMoveForm() As Boolean
        Get
            Return _dragMeToMoveForm
        End Get
        Set(ByVal value As Boolean)
            _dragMeToMoveForm = value
        End Set
    End Property

    ''' <summary>
    ''' When true, allows "double-clicks" to toggle the selection state of the control.
    ''' </summary>
    <Category("Behavior")> _
    <Description("When TRUE, this control accepts double-clicks")> _
    Public Property DoubleClickEnabled() As Boolean
        Get
            Return _doubleClickEnabled
        End Get
        Set(ByVal value As Boolean)
            _doubleClickEnabled = value
        End Set
    End Property

    <Category("Appearance")> _
    <Description("The algorithm that is used when images are scaled or rotated.  See http://msdn.microsoft.com/en-us/library/system.drawing.drawing2d.interpolationmode.aspx")> _
    Public Property InterpolationMode() As InterpolationMode
        Get
            Return _interpolationMode
        End Get
        Set(value As InterpolationMode)
            _interpolationMode = value
        End Set
    End Property

    ''' <summary>
    ''' Changes the state of this component
    ''' </summary>
    ''' <param name="newState">the nexr state to go to</param>
    Private Sub ChangeStateTo(ByVal newState As PushState)
        State = newState
        ' This is raised even when newState equals the current state.
        RaiseEvent PushStateChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub ShowImage()
        ' A state with no matching Case leaves the current image as it is. For example, this
        ' happens with Inbetween on this class.
        Select Case _state
            Case PushState.Up
                If (_upImage IsNot Nothing) Then
                    MyBase.Image = _upImage
                Else
                    ' With no image assigned for a state, InitialImage is shown instead.
                    MyBase.Image = Me.InitialImage
                End If
            Case PushState.Down
                If (_downImage IsNot Nothing) Then
                    MyBase.Image = _downImage
                Else
                    MyBase.Image = Me.InitialImage
                End If
        End Select
    End Sub

    Private Function HandleOfParentForm() As IntPtr
        ' The form handle is cached after the first lookup. OnParentChanged clears it so the next
        ' call searches again.
        If (Not _HandleOfParentForm.Equals(IntPtr.Zero)) Then
            Return _HandleOfParentForm
        End If

        Dim pf As Control = Me.Parent
        While (Not pf Is Nothing)
            If (TypeOf pf Is Form) Then
                _HandleOfParentForm = pf.Handle
                Exit While
            End If
            pf = pf.Parent
        End While

        Return _HandleOfParentForm
    End Function


#Region "Events"



    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "OnMouseDown")
        If (e.Button = MouseButtons.Left) Then
            _leftMouseButtonDownAt = e.Location
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "OnMouseUp")
        If (e.Button = MouseButtons.Left) Then
            _leftMouseButtonDownAt = Point.Empty
        End If
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "OnMouseMove. _leftMouseButtonDownAt={0}, _dragMeToMoveForm={1}, location={2}", _leftMouseButtonDownAt, _dragMeToMoveForm, e.Location)

        ' Point.Empty means no left press is pending. A press on the top-left pixel (0,0) equals
        ' Point.Empty, so that pixel cannot start a drag.
        If ((_leftMouseButtonDownAt <> Point.Empty) AndAlso _dragMeToMoveForm) Then
            Dim dx As New Point(e.Location.X - _leftMouseButtonDownAt.X, e.Location.Y - _leftMouseButtonDownAt.Y)
            ' The drag starts only after the pointer has moved at least 2 pixels on either axis
            ' from the press point. A press at (10,10) followed by a move to (11,10) does nothing,
            ' while a move to (12,10) gives dx.X = 2 and starts the drag.
            If (Math.Abs(dx.X) >= 2 OrElse Math.Abs(dx.Y) >= 2) Then
                obrenix.lib.WinAPI.ReleaseCapture()
                ' The message goes to the handle found by HandleOfParentForm. That handle is
                ' IntPtr.Zero when no Form is among the parents.
                obrenix.lib.WinAPI.SendMessage(HandleOfParentForm(), obrenix.lib.WinAPI.WM_NCLBUTTONDOWN, New IntPtr(2), IntPtr.Zero)
            End If
        End If

        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "OnMouseEnter")
        ' Entering clears the press point, so a stale press from an earlier visit cannot start a
        ' drag.
        _leftMouseButtonDownAt = Point.Empty
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "OnMouseLeave")
        ' Leaving clears the press point, so a drag starts only from a press made while over the
        ' control.
        _leftMouseButtonDownAt = Point.Empty
        MyBase.OnMouseLeave(e)
    End Sub

    ''' <summary>
    ''' Toggles state when double-clicked
    ''' </summary>
    ''' <remarks>
    ''' When a double click occurs, you get: MouseDown->MouseUp->DoubleClick->MouseUp
    ''' </remarks>
    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "OnDoubleClick, current state={0}, DoubleClickEnabled={1}", _state.ToString, _doubleClickEnabled)

        If (_doubleClickEnabled) Then
            Select Case _state
                Case PushState.Up
                    ChangeStateTo(PushState.Down)
                ' Any state other than Up, Inbetween included, toggles to Up.
                Case Else
                    ChangeStateTo(PushState.Up)
            End Select

            ' The base call sits inside the If, so the public DoubleClick event is raised only
            ' when DoubleClickEnabled is true.
            MyBase.OnDoubleClick(e)
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The mode is set before the base paint so the image is drawn with it. Changing
        ' InterpolationMode does not invalidate, so the new mode shows at the next repaint.
        e.Graphics.InterpolationMode = _interpolationMode
        MyBase.OnPaint(e)

    End Sub

    Protected Overrides Sub OnParentChanged(e As EventArgs)
        _HandleOfParentForm = IntPtr.Zero
        MyBase.OnParentChanged(e)
    End Sub

#End Region


End Class

''' <summary>
''' A PictureBox that's supposed to be DOWN, UP, or "betweem".
''' </summary>
''' <remarks>
''' The tristate, press-and-release, bounce back to UP is the most common
''' </remarks>
Public Class TriStatePictureButton
    Inherits PictureBox

    ''' <summary>
    ''' Encapsulates the name of the build in .PropertyChanged() methods in WinForms
    ''' </summary>
    ''' <remarks>
    ''' See 
    ''' http://stackoverflow.com/questions/1181045/c-sharp-automatic-property-changed-implemented-how-do-i-implement-it-def-of-ch
    ''' </remarks>
    Public Event PushStateChanged As EventHandler

    Private _upImage As Image
    Private _inbetweenImage As Image
    Private _downImage As Image

    Private _state As PushState

    ''' <summary>
    ''' The callback runs on a thread-pool thread, not the UI thread.
    ''' </summary>
    Private _waitFor As New Threading.Timer(AddressOf TimerElapsed, Nothing, System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
    Private _mouseDown As Boolean = True

    Private ignoreNextMouseUp As Boolean = False

    ''' <summary>
    ''' The HIDDEN Image property
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Overloads ReadOnly Property Image() As Image
        Get
            Return MyBase.Image
        End Get
    End Property

    ''' <summary>
    ''' Image shown when in the UP position
    ''' </summary>
    <Category("Appearance")> _
    <Description("Image to show when the button is in the up position")> _
    Public Property UpImage() As Image
        Get
            Return _upImage
        End Get
        Set(ByVal value As Image)
            _upImage = value
            ShowImage()
        End Set
    End Property

    ''' <summary>
    ''' Image shown when in the "inbetween" position
    ''' </summary>
    <Category("Appearance")> _
    <Description("Image to show when the button is in the ""inbetween"" position")> _
    Public Property InbetweenImage() As Image
        Get
            Return _inbetweenImage
        End Get
        Set(ByVal value As Image)
            _inbetweenImage = value
            ShowImage()
        End Set
    End Property

    ''' <summary>
    ''' Image shown when in the DOWN position
    ''' </summary>
    <Category("Appearance")> _
    <Description("Image to show when the button is in the down position")> _
    Public Property DownImage() As Image
        Get
            Return _downImage
        End Get
        Set(ByVal value As Image)
            _downImage = value
            ShowImage()
        End Set
    End Property

    ''' <summary>
    ''' The current state for this component
    ''' </summary>
    <Category("Appearance")> _
    <Description("Indicates the state of the component")> _
    Public Property State() As PushState
        Get
            Return _state
        End Get
        Set(ByVal value As PushState)
            Dim changing As Boolean = (value <> _state)
            _state = value
            If (changing) Then
                ShowImage()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changes the state of this component
    ''' </summary>
    ''' <param name="newState">the nexr state to go to</param>
    Private Sub ChangeStateTo(ByVal newState As PushState)
        State = newState
        RaiseEvent PushStateChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Sets the Image shown based on the current state
    ''' </summary>
    Private Sub ShowImage()
        Select Case _state
            Case PushState.Up
                If (_upImage IsNot Nothing) Then
                    MyBase.Image = _upImage
                Else
                    MyBase.Image = Me.InitialImage
                End If
            Case PushState.Inbetween
                If (_inbetweenImage IsNot Nothing) Then
                    MyBase.Image = _inbetweenImage
                Else
                    MyBase.Image = Me.InitialImage
                End If
            Case PushState.Down
                If (_downImage IsNot Nothing) Then
                    MyBase.Image = _downImage
                Else
                    MyBase.Image = Me.InitialImage
                End If
        End Select
    End Sub

    Private Sub StartClickAndHoldTimer()
        ' A 2000 ms due time with period 0 fires the callback once, two seconds after the press.
        _waitFor.Change(2000, 0)
    End Sub

    Private Sub StopClickAndHoldTimer()
        ' -1 (Timeout.Infinite) for both values stops the timer.
        _waitFor.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
    End Sub

    Private Sub TimerElapsed(ByVal stateInfo As Object)
        ' The timer is stopped first so no further callback follows this one.
        StopClickAndHoldTimer()

        ' Held is marshalled to the UI thread with Invoke because it changes the image. If the
        ' mouse was released or left before the callback ran, nothing happens.
        If (_mouseDown AndAlso Me.InvokeRequired) Then
            Me.Invoke(New MethodInvoker(AddressOf Held))
        End If
    End Sub

    Private Sub Held()
        ' A hold of two seconds latches the button Down, and the release that follows is ignored.
        ChangeStateTo(PushState.Down)
        ignoreNextMouseUp = True
        Me.ShowImage()
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        Select Case _state
            Case PushState.Up, PushState.Inbetween
                ChangeStateTo(PushState.Down)
            Case Else
                ChangeStateTo(PushState.Up)
        End Select

        ' A double-click arrives as MouseDown, MouseUp, DoubleClick, MouseUp. Ignoring the
        ' trailing MouseUp keeps it from undoing this toggle.
        ignoreNextMouseUp = True
        MyBase.OnDoubleClick(e) '' provides DoubleClick event for public
    End Sub

    ''' <remarks>
    ''' Procedure call sequence is:
    ''' OnMouseDown
    ''' OnMouseUp
    ''' Once you click on the form, focus is given to the form and you get:
    ''' OnGotFocus
    ''' OnClick
    ''' OnDoubleClick
    ''' OnMouseUp
    ''' </remarks>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' Releasing capture lets MouseLeave fire when the pointer moves off while held, and that
        ' cancels the hold timer.
        Me.Capture = False
        ' Click sequence: a press on Up goes to Inbetween and its release is ignored. A press on
        ' Inbetween lets the release move to Down. A press on Down ignores the release, so it
        ' stays Down.
        Select Case _state
            Case PushState.Up
                ChangeStateTo(PushState.Inbetween)
                ignoreNextMouseUp = True
            Case PushState.Down
                ignoreNextMouseUp = True
            Case Else
                ignoreNextMouseUp = False
        End Select

        ' The timer is started before _mouseDown is set. It cannot fire within the 2000 ms before
        ' the flag is read.
        StartClickAndHoldTimer()
        _mouseDown = True
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        ' Leaving while pressed cancels the hold, so Held will not latch Down.
        _mouseDown = False
        StopClickAndHoldTimer()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        _mouseDown = False
        StopClickAndHoldTimer()

        ' The release changes state only when the press did not mark it ignored. Inbetween goes to
        ' Down and Down goes to Up.
        If (Not ignoreNextMouseUp) Then
            Select Case _state
                Case PushState.Inbetween
                    ChangeStateTo(PushState.Down)
                Case PushState.Down
                    ChangeStateTo(PushState.Up)
            End Select
        End If
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub

End Class


Public Module PushStateModule

    ''' <summary>
    ''' Indicates the current position/state of the PictureBox
    ''' </summary>
    ''' <remarks>
    ''' Same idea as <see cref="CheckState">a CheckState</see> except
    ''' with names more the way they should be.
    ''' Note that while a BOOL cannot be indeterminate so a CheckState
    ''' has three values so this three states defining an up state,
    ''' down state, and "none of the above".
    ''' </remarks>
    Public Enum PushState
        ''' <summary>
        ''' Up is 0, the default, so a new control starts Up.
        ''' </summary>
        Up ''' The unpressed (unchecked) state
        ''' <summary>
        ''' Only TriStatePictureButton assigns this state.
        ''' </summary>
        Inbetween ''' Inbetween state - FOR TRISTATE only
        Down ''' The pressed (checked) state
    End Enum
End Module
