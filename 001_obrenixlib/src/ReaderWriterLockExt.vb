' Wraps a ReaderWriterLock with a configurable timeout and TraceSource logging of who took,
' released, upgraded or downgraded the lock. When tracing is enabled, each locking method captures
' its caller's stack frame. It then calls the matching ReaderWriterLock method and traces success
' at Information level. On ApplicationException it traces at Error level and rethrows the same
' exception. Callers keep the usual pairing: each acquire is matched by a release on the same
' thread, and the cookie from UpgradeToWriterLock is handed back to DowngradeFromWriterLock.
Imports System
Imports System.Diagnostics
Imports System.Threading

Public Class ReaderWriterLockExt

#Region "Member variables"

    ''' <summary>
    ''' Named after the runtime type's full name, so a subclass gets its own source to configure.
    ''' </summary>
    Dim _myTraceSource As TraceSource = New TraceSource(Me.GetType().FullName)

    Dim _lock As ReaderWriterLock = New ReaderWriterLock

    ''' <summary>
    ''' Frame depth passed to StackFrame: 1 skips the wrapper's own frame and describes its caller.
    ''' </summary>
    Const Skip1 As Integer = 1

    ''' <summary>
    ''' Default wait of 5000 ms, i.e. five seconds, for acquire and upgrade calls.
    ''' </summary>
    Const DEFAULT_MILLISECS_TO_WAIT_FOR_LOCK As Integer = 5000

    Dim _waitTimeout As Integer = DEFAULT_MILLISECS_TO_WAIT_FOR_LOCK

#End Region

#Region "Properties"

    ''' <summary>
    ''' Milliseconds each acquire or upgrade waits before ReaderWriterLock throws
    ''' ApplicationException; Timeout.Infinite (-1) waits without limit. A change applies only to
    ''' later calls.
    ''' </summary>
    Public Property WaitTimeout() As Integer
        Get
            Return _waitTimeout
        End Get
        Set(ByVal Value As Integer)
            _waitTimeout = Value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Shared lock: many threads may hold it at once, but not while a writer holds it; the wait
    ''' lasts up to WaitTimeout.
    ''' </summary>
    Public Sub AcquireReaderLock()
        Dim lastStackFrame As StackFrame = Nothing

        ' The frame is built only when Error tracing is on; with the standard SourceLevels values,
        ' any setting that passes Information also passes Error, so the Information branch below
        ' finds it set.
        If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Error)) Then
            ' Passing True asks for file and line data; without symbols the line reads 0 and the
            ' file name Nothing.
            lastStackFrame = New StackFrame(Skip1, True)
        End If

        Try
            ' A timeout surfaces as ApplicationException, which the Catch below traces and
            ' rethrows unchanged.
            _lock.AcquireReaderLock(_waitTimeout)

            If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Information)) Then
                _myTraceSource.TraceEvent( _
                    TraceEventType.Information, 0, _
                    "Reader lock acquired by {0} at line {1} of {2}", _
                    lastStackFrame.GetMethod().Name, _
                    lastStackFrame.GetFileLineNumber(), _
                    lastStackFrame.GetFileName() _
                    )
            End If
        Catch Ex As ApplicationException

            If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Error)) Then
                _myTraceSource.TraceEvent( _
                    TraceEventType.Error, 0, _
                    "Timeout acquiring reader lock for {0} at line {1} of {2}", _
                    lastStackFrame.GetMethod().Name, _
                    lastStackFrame.GetFileLineNumber(), _
                    lastStackFrame.GetFileName() _
                    )
            End If

            ' A bare Throw keeps the original stack trace.
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as AcquireReaderLock, for exclusive access.
    ''' </summary>
    Public Sub AcquireWriterLock()

        Dim lastStackFrame As StackFrame = Nothing

        If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Error)) Then
            lastStackFrame = New StackFrame(Skip1, True)
        End If

        Try
            ' Blocks until other readers and writers release or the timeout passes.
            _lock.AcquireWriterLock(_waitTimeout)

            If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Information)) Then
                _myTraceSource.TraceEvent( _
                    TraceEventType.Information, 0, _
                    "Writer lock acquired by {0} at line {1} of {2}", _
                    lastStackFrame.GetMethod().Name, _
                    lastStackFrame.GetFileLineNumber(), _
                    lastStackFrame.GetFileName() _
                    )
            End If
        Catch Ex As ApplicationException

            If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Error)) Then
                _myTraceSource.TraceEvent( _
                    TraceEventType.Error, 0, _
                    "Timeout acquiring writer lock for {0} at line {1} of {2}", _
                    lastStackFrame.GetMethod().Name, _
                    lastStackFrame.GetFileLineNumber(), _
                    lastStackFrame.GetFileName() _
                    )
            End If

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' lockCookie must be the value UpgradeToWriterLock returned on this thread; it restores the
    ''' reader lock that the upgrade gave up.
    ''' </summary>
    Public Sub DowngradeFromWriterLock( _
                ByRef lockCookie As LockCookie _
            )
        Dim lastStackFrame As StackFrame = Nothing

        If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Error)) Then
            lastStackFrame = New StackFrame(Skip1, True)
        End If

        Try
            _lock.DowngradeFromWriterLock(lockCookie)

            If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Information)) Then
                _myTraceSource.TraceEvent( _
                    TraceEventType.Information, 0, _
                    "Writer lock downgraded to reader lock by {0} at line {1} of {2}", _
                    lastStackFrame.GetMethod().Name, _
                    lastStackFrame.GetFileLineNumber(), _
                    lastStackFrame.GetFileName() _
                    )
            End If
        Catch Ex As ApplicationException

            ' DowngradeFromWriterLock takes no timeout, so the error text carries the exception
            ' message in {3} instead of naming a timeout.
            If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Error)) Then
                _myTraceSource.TraceEvent( _
                    TraceEventType.Error, 0, _
                    "{3} downgrading writer lock to reader lock for {0} at line {1} of {2}", _
                    lastStackFrame.GetMethod().Name, _
                    lastStackFrame.GetFileLineNumber(), _
                    lastStackFrame.GetFileName(), _
                    Ex.Message _
                    )
            End If

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Reports only whether the calling thread holds a reader lock, not whether other threads do.
    ''' </summary>
    Public Function IsReaderLockHeld() As Boolean
        Return _lock.IsReaderLockHeld
    End Function

    ''' <summary>
    ''' Likewise reports only for the calling thread.
    ''' </summary>
    Public Function IsWriterLockHeld() As Boolean
        Return _lock.IsWriterLockHeld
    End Function

    ''' <summary>
    ''' Each AcquireReaderLock must be matched by one call here on the same thread.
    ''' </summary>
    Public Sub ReleaseReaderLock()

        Dim lastStackFrame As StackFrame = Nothing

        If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Error)) Then
            lastStackFrame = New StackFrame(Skip1, True)
        End If

        Try
            ' Releasing a lock this thread does not hold throws ApplicationException, which lands
            ' in the Catch below.
            _lock.ReleaseReaderLock()

            If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Information)) Then
                _myTraceSource.TraceEvent( _
                    TraceEventType.Information, 0, _
                    "Reader lock released by {0} at line {1} of {2}", _
                    lastStackFrame.GetMethod().Name, _
                    lastStackFrame.GetFileLineNumber(), _
                    lastStackFrame.GetFileName() _
                    )
            End If
        Catch Ex As ApplicationException

            If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Error)) Then
                _myTraceSource.TraceEvent( _
                    TraceEventType.Error, 0, _
                    "{3} releasing reader lock by {0} at line {1} of {2}", _
                    lastStackFrame.GetMethod().Name, _
                    lastStackFrame.GetFileLineNumber(), _
                    lastStackFrame.GetFileName(), _
                    Ex.Message _
                    )
            End If

            Throw
        End Try

    End Sub

    Public Sub ReleaseWriterLock()
        Dim lastStackFrame As StackFrame = Nothing

        If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Error)) Then
            lastStackFrame = New StackFrame(Skip1, True)
        End If

        Try
            ' Each AcquireWriterLock call needs a matching release before other threads can take
            ' the lock.
            _lock.ReleaseWriterLock()

            If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Information)) Then
                _myTraceSource.TraceEvent( _
                    TraceEventType.Information, 0, _
                    "Writer lock released by {0} at line {1} of {2}", _
                    lastStackFrame.GetMethod().Name, _
                    lastStackFrame.GetFileLineNumber(), _
                    lastStackFrame.GetFileName() _
                    )
            End If
        Catch Ex As ApplicationException

            If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Error)) Then
                _myTraceSource.TraceEvent( _
                    TraceEventType.Error, 0, _
                    "{3} releasing writer lock by {0} at line {1} of {2}", _
                    lastStackFrame.GetMethod().Name, _
                    lastStackFrame.GetFileLineNumber(), _
                    lastStackFrame.GetFileName(), _
                    Ex.Message _
                    )
            End If

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the cookie that DowngradeFromWriterLock needs to restore the caller's earlier lock
    ''' state.
    ''' </summary>
    Public Function UpgradeToWriterLock() As LockCookie
        Dim lastStackFrame As StackFrame = Nothing

        If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Error)) Then
            lastStackFrame = New StackFrame(Skip1, True)
        End If

        Try
            ' The upgrade releases the reader lock before waiting, so other writers can get in
            ' first, and data read earlier may have changed.
            Dim lockCookie As LockCookie = _lock.UpgradeToWriterLock(_waitTimeout)

            If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Information)) Then
                _myTraceSource.TraceEvent( _
                    TraceEventType.Information, 0, _
                    "Upgraded to writer lock by {0} at line {1} of {2}", _
                    lastStackFrame.GetMethod().Name, _
                    lastStackFrame.GetFileLineNumber(), _
                    lastStackFrame.GetFileName() _
                    )
            End If

            ' Returned from inside the Try, so a timeout never yields a cookie.
            Return lockCookie

        Catch Ex As ApplicationException

            If (_myTraceSource.Switch.ShouldTrace(TraceEventType.Error)) Then
                _myTraceSource.TraceEvent( _
                    TraceEventType.Error, 0, _
                    "Timeout upgrading to writer lock for {0} at line {1} of {2}", _
                    lastStackFrame.GetMethod().Name, _
                    lastStackFrame.GetFileLineNumber(), _
                    lastStackFrame.GetFileName() _
                    )
            End If

            Throw

        End Try
    End Function

#End Region

End Class
