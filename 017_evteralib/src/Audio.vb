''' <summary>
''' Escalator reaches level 0 at once, then moves up one level after each level's
''' SecsBeforeEscalating. It raises OnSend at every level and, if configured, again every repeat
''' interval, until Cancel runs.
''' </summary>
Public Class Escalator : Implements IDisposable
    Private _disposedValue As Boolean = False        ' To detect redundant calls
    Private _myTraceSource As TraceSource = New TraceSource(Me.GetType().FullName)

    ''' <summary>Pending escalation timer (escalation interval)</summary>
    Private _escalate As Threading.Timer

    ''' <summary>Pending send-once timer (send interval)</summary>
    Private _repeat As Threading.Timer

#Region "Life-cycle events"
    Public Event OnSend(sender As Object, e As EscalatorSendEventArgs)
    Public Event OnEscalated(sender As Object, e As EscalatedEventArgs)
    Public Event OnFinished(sender As Object, e As EscalatorFinishedEventArgs)
#End Region

#Region "Properties"
    Private _cancelled As Boolean
    ''' <summary>Whether an emergency broadcast has been cancelled</summary>
    ''' <remarks>When we cancel it's simply because it was acknowledged (or it's a false alarm).</remarks>
    Public ReadOnly Property Cancelled As Boolean
        Get
            Return _cancelled
        End Get
    End Property

    Private _level As Integer
    ''' <summary>Escalation level where we are currently in</summary>
    ''' <value>a 0-based index into _levels()</value>
    ''' <remarks>As long as we haven't been cancelled</remarks>
    Public ReadOnly Property Level As Integer
        Get
            Return _level
        End Get
    End Property

    Private _emergency As Emergency

    ''' <summary>Represents a sequence of escalation levels</summary>
    Private _levels() As Configuration.escalation_level

    ''' <summary>Milliseconds, or negative to stop repeating</summary>
    Private _msecsBeforeRepeating As Integer

#End Region

#Region "ctor"
    ''' <summary>Creates Escalator for a new emergency broadcast</summary>
    Public Sub New()
    End Sub
#End Region

#Region "Public interface"
    ''' <summary>Cancels pending escalation if our emergency broadcast is acknowledged</summary>
    ''' <param name="msgIn">an inbound message</param>
    ''' <remarks>Only when it's not already cancelled</remarks>
    Public Sub ResponseReceived(msgIn As IPM.IInterProcessMessage)
        ' Messages that arrive before Trigger or after Cancel are ignored. Only a message
        ' whose ID matches this emergency cancels it.
        If msgIn Is Nothing Then Throw New ArgumentNullException("msgIn")
        If _emergency Is Nothing Then Exit Sub
        If Me.Cancelled Then Exit Sub
        Select Case True
            Case TypeOf msgIn Is IPM.Message.AttendingEmergency
                Dim attending As IPM.Message.AttendingEmergency = DirectCast(msgIn, IPM.Message.AttendingEmergency)
                If attending.ID = _emergency.ID Then
                    Me.Cancel()
                End If
                Exit Select
            Case TypeOf msgIn Is IPM.Message.EmergencyOver
                Dim over As IPM.Message.EmergencyOver = DirectCast(msgIn, IPM.Message.EmergencyOver)
                If over.ID = _emergency.ID Then
                    Me.Cancel()
                End If
                Exit Select
        End Select
    End Sub

    ''' <summary>Triggers and escalates an emergency to target groups in charge of monitoring</summary>
    ''' <param name="e">Emergency broadcast raised by this user or another person in charge</param>
    ''' <param name="levels">Sequence of escalation levels and groups to target at each level</param>
    Public Sub Trigger(e As Emergency, levels As List(Of Configuration.escalation_level), secsBeforeRepeating As Integer)
        If e Is Nothing Then Throw New ArgumentNullException("e")
        If levels Is Nothing Then Throw New ArgumentNullException("levels")

        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Trigger: Emergency.ID={0}", e.ID)

        _emergency = e
        ' Target groups build up across levels, so they start empty for each trigger.
        _emergency.TargetGroups.Clear()
        ' Starts at -1 because Escalate increments before use, so the first run lands on level
        ' 0.
        _level = -1
        _levels = levels.ToArray
        ' Example: 30 seconds gives 30000 ms. Zero or negative gives -1, which Threading.Timer
        ' treats as infinite, so there is only one send per level.
        If secsBeforeRepeating > 0 Then
            _msecsBeforeRepeating = CInt(TimeSpan.FromSeconds(CDbl(secsBeforeRepeating)).TotalMilliseconds)
        Else
            _msecsBeforeRepeating = -1
        End If

        _cancelled = False
        ' Created disabled, and before the escalation timer starts, so Escalate can always
        ' call Change on it.
        _repeat = New Threading.Timer(New Threading.TimerCallback(AddressOf SendOnce), Nothing, -1, -1)
        SyncLock Me
            ' A due time of 0 runs the first escalation right away on a thread-pool thread.
            _escalate = New Threading.Timer(New Threading.TimerCallback(AddressOf Escalate), Nothing, 0, -1)
        End SyncLock
    End Sub

    ''' <summary>Cancels any pending escalation</summary>
    ''' <remarks>Anybody can call it when it's no longer needed</remarks>
    Public Sub Cancel()
        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Cancel")

        SyncLock Me
            ' Cancel can be called more than once. OnFinished is raised at most once per
            ' trigger, and never before Trigger.
            If _cancelled Then Exit Sub
            If _emergency Is Nothing Then Exit Sub
            _cancelled = True
            If _escalate IsNot Nothing Then
                _escalate.Dispose()
                _escalate = Nothing
            End If
            If _repeat IsNot Nothing Then
                _repeat.Dispose()
                _repeat = Nothing
            End If
        End SyncLock

        ' Report it
        Dim eventArgs As New EscalatorFinishedEventArgs With {
            .Emergency = _emergency
        }
        ' Raised after the lock is released, so handlers run without holding it.
        RaiseEvent OnFinished(Me, eventArgs)
    End Sub
#End Region

#Region "Implementation"
    ''' <summary>Escalate to the next level</summary>
    Private Sub Escalate(stateInfo As Object)
        Try
            SyncLock Me
                If _cancelled Then Exit Sub
                _level += 1
                ' With an empty levels list this index throws. The catch below logs it, and
                ' nothing is sent.
                _emergency.TargetGroups.AddRange(_levels(_level).TargetGroups)
                _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Escalate: Level={0}", _level)
                ' The timer is only rescheduled while a higher level remains. The top level
                ' stays active until cancelled.
                If _level < (_levels.Length - 1) Then
                    ' Example: 120 seconds gives 120000 ms.
                    Dim msecsBeforeEscalating As Int64 = CType(TimeSpan.FromSeconds(CDbl(_levels(_level).SecsBeforeEscalating)).TotalMilliseconds, System.Int64)
                    _escalate.Change(msecsBeforeEscalating, -1)
                End If

                ' Report it
                Dim eventArgs As New EscalatedEventArgs With {
                    .Emergency = _emergency,
                    .Sequence = _level,
                    .Level = _levels(_level)
                }
                ' Raised while the lock is held. A handler calling Cancel on this same thread
                ' re-enters the lock, because Monitor locks are reentrant.
                RaiseEvent OnEscalated(Me, eventArgs)

                ' Each escalation sends at once and then restarts the repeat cycle for the new
                ' level.
                _repeat.Change(0, _msecsBeforeRepeating)

                If _level >= (_levels.Length - 1) Then
                    _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Escalate: Escalation reached highest level")
                End If
            End SyncLock
        Catch ex As Exception
            ' Exceptions are logged, not rethrown, because an unhandled exception in a timer
            ' callback ends the process.
            _myTraceSource.TraceEvent(TraceEventType.Error, 0, "Escalate: {0}", ex)
        End Try
    End Sub

    Private Sub SendOnce(stateInfo As Object)
        Try
            ' Report it
            Dim eventArgs = New EscalatorSendEventArgs
            SyncLock Me
                ' The cancel check is done under the lock. OnSend itself is raised after the
                ' lock is released.
                If _cancelled Then Exit Sub
                eventArgs.Emergency = _emergency
            End SyncLock
            RaiseEvent OnSend(Me, eventArgs)
        Catch ex As Exception
            _myTraceSource.TraceEvent(TraceEventType.Error, 0, "Escalate: {0}", ex)
        End Try
    End Sub
#End Region

#Region "Implements IDisposable"
    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            If disposing Then
                ' Disposing an active escalator cancels it, which raises OnFinished.
                Me.Cancel()
            End If
        End If
        Me._disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

''' <summary>Application data of OnSend event</summary>
Public Class EscalatorSendEventArgs
    Public Property Emergency As Emergency
End Class

''' <summary>Application data of OnFinished event</summary>
Public Class EscalatorFinishedEventArgs
    Inherits EventArgs
    Public Property Emergency As Emergency
End Class
