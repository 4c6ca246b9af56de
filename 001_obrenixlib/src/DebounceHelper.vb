Imports System.Threading
Imports System.Threading.Timer

''' <summary>
''' Runs only the last action given within the interval, and each Debounce call restarts the wait.
''' </summary>
Public Class DebounceHelper
    Implements IDisposable

    Private ReadOnly _intervalMs As Integer ' Debounce interval in milliseconds
    Private _timer As Timer ' Timer object
    Private _action As Action ' The action to be executed
    Private ReadOnly _lock As Object = New Object() ' Lock object for thread safety
    Private _disposed As Boolean = False ' Indicates whether the object has been disposed
    Private _generation As Integer ' Identifies the most recently created timer

    ''' <summary>
    ''' Constructor to initialize with the debounce interval
    ''' </summary>
    ''' <param name="intervalMs">Debounce interval in milliseconds</param>
    Public Sub New(intervalMs As Integer)
        ' Used as the timer's due time, so 0 fires at once and Timeout.Infinite never fires.
        _intervalMs = intervalMs
    End Sub

    ''' <summary>
    ''' Debounce method to trigger the action with the debounce effect
    ''' </summary>
    ''' <param name="action">The action to be executed after the debounce interval</param>
    Public Sub Debounce(action As Action)
        SyncLock _lock
            If _disposed Then
                Throw New ObjectDisposedException(Me.GetType.Name)
            End If

            ' Save the latest action
            _action = action

            ' If the timer is already running, cancel it
            If _timer IsNot Nothing Then
                ' Stopping the old timer before disposing it keeps it from starting another
                ' callback.
                _timer.Change(Timeout.Infinite, Timeout.Infinite)
                _timer.Dispose()
            End If

            ' Create a new timer to execute the action after the specified interval
            Interlocked.Increment(_generation)
            _timer = New Timer(AddressOf TimerCallback, _generation, _intervalMs, Timeout.Infinite)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Callback method executed by the timer after the debounce interval
    ''' </summary>
    ''' <param name="state">Generation of the timer that fired</param>
    Private Sub TimerCallback(state As Object)
        ' The action runs while the lock is held, so Debounce or Dispose from another thread waits
        ' until it returns. Calls from the same thread re-enter the lock.
        SyncLock _lock
            ' A callback that fires after Dispose, or from a replaced timer, does nothing.
            If _disposed OrElse Not _generation.Equals(state) Then
                Return
            End If

            ' Stop and dispose of the timer
            _timer?.Dispose()
            _timer = Nothing

            ' Execute the action
            _action?.Invoke()
        End SyncLock
    End Sub

#Region "IDisposable Support"

    ''' <summary>
    ''' Dispose method to release timer resources
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock _lock
            If _disposed Then Return

            ' Dispose of the timer if it's not already disposed
            _timer?.Dispose()
            _timer = Nothing

            ' Set the disposal flag
            _disposed = True
        End SyncLock

        ' Suppress finalization as timer resources are disposed
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
