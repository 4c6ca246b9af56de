' Raises EvidenceDetected every time a repeating timer elapses, with the interval read from
' Setup's parameters. Setup creates and starts the timer, so Pause and Resume work only after it,
' and Teardown disposes the timer.
Imports evtera.lib.LocationSense
Imports System.Timers

Namespace LocationSense
Public Class TimeElapsed
    Implements ISensor
    Implements IDisposable

    Private _incrementEvidenceBy As Integer = 1
    Public Event EvidenceDetected(sender As Object, e As EventArgs) Implements ISensor.EvidenceDetected

    Private WithEvents _timer As System.Timers.Timer
    Private disposed As Boolean = False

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

    ''' <summary>
    ''' A Timers.Timer without a synchronizing object fires this on a thread-pool thread, so
    ''' handlers run off the caller's thread.
    ''' </summary>
    Private Sub OnTimedEvent(sender As Object, e As ElapsedEventArgs) Handles _timer.Elapsed
        RaiseEvent EvidenceDetected(Me, EventArgs.Empty)
    End Sub

    Public Sub Setup(params As Dictionary(Of String, String)) Implements ISensor.Setup
        If params Is Nothing Then Throw New ArgumentNullException(NameOf(params))
        If Not params.ContainsKey("starting_value_milliseconds") Then
            Throw New ArgumentException("Parameter 'starting_value_milliseconds' is required.")
        End If
        Dim value As UInteger
        ' Unsigned parsing rejects negatives and text. "60000" gives a one-minute interval and
        ' "-5" throws here; "0" parses, but the Timer constructor rejects a zero interval.
        If Not UInteger.TryParse(params("starting_value_milliseconds"), value) Then
            Throw New ArgumentException("Parameter 'starting_value_milliseconds' must be numeric")
        End If
        _timer = New System.Timers.Timer(value)
        _timer.AutoReset = True 'Set to False to only ever elapse once; True continues to elapse
        _timer.Start()
    End Sub

    ''' <summary>
    ''' Before Setup, _timer is Nothing, so this and Resume throw.
    ''' </summary>
    Public Sub Pause() Implements ISensor.Pause
        _timer.Stop()
    End Sub

    Public Sub [Resume]() Implements ISensor.Resume
        _timer.Start()
    End Sub

    Public Sub Teardown() Implements ISensor.Teardown
        Me.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes repeated calls do nothing, and the null-conditional covers a sensor torn
        ' down before Setup.
        If Not Me.disposed Then
            If disposing Then
                ' Dispose managed resources
                _timer?.Dispose()
            End If
            Me.disposed = True
        End If
    End Sub

End Class
End Namespace
