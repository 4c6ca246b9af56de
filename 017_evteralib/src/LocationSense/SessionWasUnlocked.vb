' Raises evidence each time the user unlocks the session. The constructor subscribes to the static
' SystemEvents.SessionSwitch event, and Dispose removes that subscription. Teardown must be
' called, or the static event keeps the instance alive and keeps calling it. While paused, switch
' notifications are dropped rather than queued.
Imports Microsoft.Win32

Namespace LocationSense
    ' Can be triggered by the unlocking the computer
    Public Class SessionWasUnlocked
        Implements ISensor
        Implements IDisposable

        Private _paused As Boolean = False
        Private _incrementEvidenceBy As Integer = 1

        Public ReadOnly Property Name As String Implements ISensor.Name
            Get
                Return Me.GetType().Name
            End Get
        End Property

        Public Property IncrementEvidenceBy As Integer Implements ISensor.IncrementEvidenceBy
            Get
                Return _incrementEvidenceBy
            End Get
            Set(value As Integer)
                If value <= 0 Then
                    Throw New ArgumentOutOfRangeException("IncrementEvidenceBy must be positive")
                End If

                _incrementEvidenceBy = value
            End Set
        End Property

        Public Event EvidenceDetected(sender As Object, e As EventArgs) Implements ISensor.EvidenceDetected

        Private Sub OnSessionSwitch(ByVal sender As Object, ByVal e As SessionSwitchEventArgs)
            If _paused Then
                Return
            End If

            Select Case e.Reason
                ' Empty case: VB does not fall through, so locking is ignored and only
                ' SessionUnlock raises the event.
                Case SessionSwitchReason.SessionLock
                Case SessionSwitchReason.SessionUnlock
                    RaiseEvent EvidenceDetected(Me, EventArgs.Empty)
            End Select
        End Sub

        Public Sub New()
            ' Subscribes at construction, so evidence can be raised before Setup, but it reaches
            ' nobody until a handler is attached to EvidenceDetected.
            AddHandler SystemEvents.SessionSwitch, AddressOf OnSessionSwitch
        End Sub

        Public Sub Setup(params As Dictionary(Of String, String)) Implements ISensor.Setup
            ' Do nothing
        End Sub

        Public Sub Pause() Implements ISensor.Pause
            _paused = True
        End Sub

        Public Sub [Resume]() Implements ISensor.Resume
            _paused = False
        End Sub

        Public Sub Teardown() Implements ISensor.Teardown
            Dispose()
        End Sub

        Private disposed As Boolean = False
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Makes repeated Teardown or Dispose calls harmless.
            If disposed Then
                Return
            End If

            ' The handler is removed only when called with True, which is what Dispose passes.
            If disposing Then
                RemoveHandler SystemEvents.SessionSwitch, AddressOf OnSessionSwitch
            End If

            disposed = True
        End Sub
    End Class
End Namespace
