' Turns a quick burst of switch presses into one detection. PositionHasChanged timestamps each
' Down and drops stamps older than the Within window. When at least Threshold stamps fall inside
' the window, it clears the history and raises PressDetected. Up positions are only traced.
Namespace Hardware

    Public Class MultiPressHardwareSwitchFilter
        Implements IHardwareSwitchFilter

        Public Event PressDetected(ByVal sender As Object, ByVal e As EventArgs) Implements IHardwareSwitchFilter.PressDetected

        ''' <summary>
        ''' Down timestamps that may still count. They are shared between calls and guarded by
        ''' SyncLock Me.
        ''' </summary>
        Private _presses As New List(Of Date)
        Private _myTraceSource As New System.Diagnostics.TraceSource(Me.GetType.Namespace)
        Private _threshold As Integer = 3
        Private _within As TimeSpan = TimeSpan.FromSeconds(3)

        Public Sub PositionHasChanged(ByVal position As IHardwareSwitch.Positions) Implements IHardwareSwitchFilter.PositionHasChanged
            _myTraceSource.TraceEvent(TraceEventType.Information, 0, "MultiPressHardwareSwitchFilter.PositionHasChanged: position={0}", position)

            If position = IHardwareSwitch.Positions.Down Then
                Dim additionTime As Date = Now
                ' With the defaults, take Downs at 0 s, 1 s and 2.5 s: at 2.5 s the cutoff is -0.5
                ' s, all three count, and the event fires.
                Dim tooOld As Date = additionTime.Subtract(_within)
                Dim withinCount As Integer = 0
                Dim outdated As New List(Of Date)

                SyncLock Me
                    _presses.Add(additionTime)

                    For Each press As Date In _presses
                        ' The test is strictly newer than the cutoff, so a press exactly Within
                        ' old counts as outdated.
                        If press > tooOld Then
                            'Within interesting time frame
                            withinCount += 1
                        Else
                            'Outdated
                            outdated.Add(press)
                        End If
                    Next

                    If withinCount < _threshold Then
                        For Each press As Date In outdated
                            _presses.Remove(press)
                        Next
                    Else
                        ' Clearing after a detection makes the next press start a fresh count, so
                        ' a fourth quick press does not fire again.
                        _presses.Clear()
                    End If
                End SyncLock

                ' The event is raised outside the lock, so handlers never run while _presses is
                ' held.
                If withinCount >= _threshold Then
                    RaiseEvent PressDetected(Me, EventArgs.Empty)
                End If
            End If
        End Sub

        Public Property Threshold() As Integer
            Set(ByVal value As Integer)
                ' A threshold of 1 makes every Down fire.
                If value <= 0 Then
                    Throw New ArgumentOutOfRangeException("Threshold", "Value > 0 required")
                Else
                    _threshold = value
                End If
            End Set
            Get
                Return _threshold
            End Get
        End Property

        Public Property Within() As TimeSpan
            Set(ByVal value As TimeSpan)
                If value.TotalMilliseconds < 100 Then
                    Throw New ArgumentOutOfRangeException("Within", "Value >= 100 milliseconds required")
                Else
                    _within = value
                End If
            End Set
            Get
                Return _within
            End Get
        End Property

    End Class

End Namespace
