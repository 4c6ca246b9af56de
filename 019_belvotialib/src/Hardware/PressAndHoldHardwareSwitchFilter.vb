' Reports a press only when the switch stays Down for the Within span. A Down starts a timer, and
' any later position change, Up or Down, cancels it. The timer callback raises PressDetected once
' per hold and disposes the timer, so a long hold does not repeat.
Namespace Hardware
    Public Class PressAndHoldHardwareSwitchFilter
        Implements IHardwareSwitchFilter

        Public Event PressDetected(ByVal sender As Object, ByVal e As EventArgs) Implements IHardwareSwitchFilter.PressDetected

        Private _timer As Threading.Timer
        Private _Within As TimeSpan = TimeSpan.FromSeconds(3)
        ''' <summary>
        ''' A new object is made for each Down. A callback still queued from a cancelled timer
        ''' carries an older token and is ignored.
        ''' </summary>
        Private _token As Object

        Private Sub TimerTick(ByVal state As Object)
            SyncLock Me
                If _timer Is Nothing OrElse state IsNot _token Then Return
                _timer.Dispose()
                _timer = Nothing
            End SyncLock

            ' The event is raised after the timer is gone and outside the lock.
            RaiseEvent PressDetected(Me, EventArgs.Empty)
        End Sub

        Public Sub PositionHasChanged(ByVal position As IHardwareSwitch.Positions) Implements IHardwareSwitchFilter.PositionHasChanged
            SyncLock Me
                If _timer IsNot Nothing Then
                    _timer.Dispose()
                    _timer = Nothing
                End If
                If position = IHardwareSwitch.Positions.Down Then
                    _token = New Object()
                    ' The period equals the due time, but the first tick disposes the timer, so it
                    ' fires once. A changed Within only applies from the next Down.
                    _timer = New Threading.Timer(AddressOf TimerTick, _token, _Within, _Within)
                End If
            End SyncLock
        End Sub

        Public Property Within() As TimeSpan
            Set(ByVal value As TimeSpan)
                If value.TotalMilliseconds < 100 Then
                    Throw New ArgumentOutOfRangeException("Within", "Value >= 100 milliseconds required")
                Else
                    _Within = value
                End If
            End Set
            Get
                Return _Within
            End Get
        End Property
    End Class
End Namespace
