Imports evtera.control.lib
Imports evtera.lib
Imports PictureButton
Imports Xunit

''' <summary>
''' Tests read the button's private tooltip and face through Friendly and compare tooltips with
''' localised resource text.
''' </summary>
Public Class ResizablePanicButtonTests
    Inherits Station

    <Fact>
    Public Sub OperationalStatesAndPhasesChooseImageAndTooltip()
        Using f As New Form
            Dim b As New ResizablePanicButton
            f.Controls.Add(b)
            Dim tip = Friendly(Of ToolTip)(b, "ToolTip1"), face = Friendly(Of BiStatePictureButton)(b, "PictureButton1")
            Dim phaseChanges = 0
            AddHandler b.PhaseChanged, Sub() phaseChanges += 1
            ' Checks the tooltip against the resource key, the face's push state, that an image is
            ' set, and whether double-click is enabled.
            Dim check = Sub(key As String, state As PushState, doubleClickable As Boolean)
                            Assert.Equal(Text(key), tip.GetToolTip(face))
                            Assert.Equal(state, face.State)
                            Assert.NotNull(face.Image)
                            Assert.Equal(doubleClickable, face.DoubleClickEnabled)
                        End Sub

            ' Each status other than Good gives the Up state and no double-click, each with its
            ' own tooltip.
            b.OperationalStatus = ResizablePanicButton.OperationalStates.LicenceInvalid
            check("PanicButton_NoLicenceState_Tooltip", PushState.Up, False)
            b.OperationalStatus = ResizablePanicButton.OperationalStates.LicenceExpired
            check("PanicButton_LicenceExpired_Tooltip", PushState.Up, False)
            b.OperationalStatus = ResizablePanicButton.OperationalStates.ReceiveOnly
            check("PanicButton_ReceiveOnly_Tooltip", PushState.Up, False)

            b.OperationalStatus = ResizablePanicButton.OperationalStates.Good
            ' While Raised the face is Down, and the tooltip depends on whether the heart count is
            ' above zero (3) or zero.
            b.HeartCount = 3
            b.Phase = Emergency.Phases.Raised
            check("PanicButton_DownState_Tooltip", PushState.Down, True)
            b.HeartCount = 0
            check("PanicButton_DownState_NoColleagues_Tooltip", PushState.Down, True)
            ' While Responding the face stays Down but double-click is disabled.
            b.Phase = Emergency.Phases.Responding
            check("PanicButton_AttendingState_Tooltip", PushState.Down, False)
            ' At AllClear a heart count of 0 gives the no-colleagues tooltip, and 2 gives the
            ' ordinary up tooltip.
            b.Phase = Emergency.Phases.AllClear
            check("PanicButton_NoColleagues_Tooltip", PushState.Up, True)
            b.HeartCount = 2
            check("PanicButton_UpState_Tooltip", PushState.Up, True)
            ' An unknown count keeps what the last known one chose.
            b.HeartCount = ResizablePanicButton.INDETERMINATE
            check("PanicButton_UpState_Tooltip", PushState.Up, True)
            ' Setting AllClear again raises no event, so the count of 3 covers Raised, Responding
            ' and AllClear. The status changes above raised none.
            b.Phase = Emergency.Phases.AllClear
            Assert.Equal(3, phaseChanges)
        End Using
    End Sub

    <Fact>
    Public Sub TheRaisedAnimationEndsWithThePhase()
        Using f As New Form
            Dim b As New ResizablePanicButton
            f.Controls.Add(b)
            ' The form is shown so its timers can tick while messages are pumped below.
            f.Show()
            Dim face = Friendly(Of BiStatePictureButton)(b, "PictureButton1")
            b.Phase = Emergency.Phases.Raised
            b.Phase = Emergency.Phases.AllClear
            ' The animation would refresh the face once a second and undo what is set on it here.
            face.State = PushState.Down
            ' Two and a half seconds of pumping spans more than one of the once-a-second
            ' refreshes, had the animation still been running.
            Dim until = Now.AddSeconds(2.5)
            While Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            Assert.Equal(PushState.Down, face.State)
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickIsRaisedOnlyWhenGood()
        Using f As New Form
            Dim b As New ResizablePanicButton
            f.Controls.Add(b)
            Dim raised = 0
            AddHandler b.DoubleClick, Sub() raised += 1
            ' Both the face and the resize handle forward double-clicks as the button's
            ' DoubleClick.
            Dim face = Friendly(Of BiStatePictureButton)(b, "PictureButton1"), handle = Friendly(Of Control)(b, "ResizeHandle")

            ' Under LicenceExpired neither double-click is passed on.
            b.OperationalStatus = ResizablePanicButton.OperationalStates.LicenceExpired
            Invoke(face, "OnDoubleClick", EventArgs.Empty)
            Invoke(handle, "OnDoubleClick", EventArgs.Empty)
            Assert.Equal(0, raised)

            b.OperationalStatus = ResizablePanicButton.OperationalStates.Good
            ' When Good at AllClear, each of the two double-clicks raises DoubleClick once, for a
            ' total of 2.
            b.Phase = Emergency.Phases.AllClear
            Invoke(face, "OnDoubleClick", EventArgs.Empty)
            Invoke(handle, "OnDoubleClick", EventArgs.Empty)
            Assert.Equal(2, raised)
        End Using
    End Sub
End Class
