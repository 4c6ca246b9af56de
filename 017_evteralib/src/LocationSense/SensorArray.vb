' Combines several sensors into one detector. Start subscribes to each sensor's EvidenceDetected,
' and every event adds that sensor's IncrementEvidenceBy to a running count and raises
' EvidenceReceived. Once the count reaches the threshold, TriggerBurdenOfProof pauses every
' sensor, raises BurdenOfProofReached, resets the count and resumes the sensors. Stop unsubscribes
' and tears down every sensor. Start and Stop must alternate, and the threshold can only be
' changed while stopped.
Imports System.ComponentModel

Imports System.Linq
Imports System.Diagnostics

Namespace LocationSense
    ' Manages an array of sensors and calls events when evidence has been collected.
    Public Class SensorArray
        ' Raised when evidence is detected by any of the sensors
        Public Event EvidenceReceived(sender As Object, args As EvidenceEvent)

        ' Raised when the burden of proof has been reached (in total).
        Public Event BurdenOfProofReached(sender As Object, args As EvidenceEvent)

        Private _sensors As List(Of ISensor) = New List(Of ISensor)()
        Private _evidenceCount As Integer = 0
        Private _burdenOfProofThreshold As Integer = Configuration.location_sense.DEFAULT_BURDEN_OF_PROOF
        ''' <summary>
        ''' Named after the namespace, so trace listeners are configured under that name.
        ''' </summary>
        Private ReadOnly _myTraceSource As TraceSource = New TraceSource(Me.GetType.Namespace)
        Private _isStarted As Boolean = False

        ' Number of points of evidence received since the last start/burden
        ' reached
        Public ReadOnly Property EvidenceCount As Integer
            Get
                Return _evidenceCount
            End Get
        End Property

        Public Property BurdenOfProofThreshold As Integer
            Set(value As Integer)
                If _isStarted Then
                    Throw New InvalidOperationException("Cannot change burden of proof threshold while monitoring is active.")
                End If

                If value < 1 Then
                    Throw New ArgumentOutOfRangeException("value", "Burden of proof threshold must be at least 1.")
                End If

                _burdenOfProofThreshold = value
            End Set
            Get
                Return _burdenOfProofThreshold
            End Get
        End Property

        Public ReadOnly Property IsStarted As Boolean
            Get
                Return _isStarted
            End Get
        End Property

        Private ReadOnly Property SensorNames As String
            Get
                If _sensors.Count = 0 Then
                    Return "(none)"
                End If

                Return String.Join(", ", _sensors.Select(Function(s) s.Name))
            End Get
        End Property

        ''' <summary>
        ''' lastItem must not be Nothing, since its name and points label the event. Handlers of
        ''' BurdenOfProofReached run while the sensors are paused, and they still see EvidenceCount
        ''' at or above the threshold because the reset comes after the event.
        ''' </summary>
        Public Sub TriggerBurdenOfProof(lastItem As ISensor)
            _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Burden of proof reached ({0}>={1})", _evidenceCount, _burdenOfProofThreshold)

            ' Start by stopping all sensors
            PauseAll()

            ' Raise the event (with the latest sensor as the reason)
            RaiseEvent BurdenOfProofReached(Me, New EvidenceEvent(lastItem.Name, lastItem.IncrementEvidenceBy))
            ' Any excess is dropped: with a threshold of 3 and two sensors worth 2 points each,
            ' the second event brings the count to 4 and triggers, and the count restarts from 0,
            ' not 1.
            _evidenceCount = 0

            ResumeAll()
        End Sub

        Private Sub OnEvidenceDetected(sender As Object, args As EventArgs)
            ' The sender must be an ISensor; only sensors hooked up in Start route here.
            Dim sensor As ISensor = CType(sender, ISensor)
            _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Evidence detected by {0}, {1}+{2}={3}", sensor.Name, _evidenceCount, sensor.IncrementEvidenceBy, _evidenceCount + sensor.IncrementEvidenceBy)

            _evidenceCount += sensor.IncrementEvidenceBy

            RaiseEvent EvidenceReceived(Me, New EvidenceEvent(sensor.Name, sensor.IncrementEvidenceBy))

            ' Checked after EvidenceReceived is raised, so its handlers see the count including
            ' this event before any reset.
            If _evidenceCount >= _burdenOfProofThreshold Then
                TriggerBurdenOfProof(sensor)
            End If
        End Sub

        Public Sub Start(sensorsToActivate As List(Of ISensor))
            If sensorsToActivate Is Nothing Then Throw New ArgumentNullException("sensorsToActivate")

            If _isStarted Then
                Throw New InvalidOperationException("Monitoring is already started")
            End If

            ' Reset here rather than in Stop, so EvidenceCount still reports the last total after
            ' stopping.
            _evidenceCount = 0

            ' Hook up to all sensors
            For Each sensor In sensorsToActivate
                _sensors.Add(sensor)
                AddHandler sensor.EvidenceDetected, AddressOf OnEvidenceDetected
            Next

            _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Monitoring started ({0}). Sensors: {1}", _evidenceCount, SensorNames)
            ' Set only after all handlers are attached; an empty list is accepted and logged as
            ' (none).
            _isStarted = True
        End Sub

        ' Deliberated temporarily damper monitoring subsystems, basically calls their Pause() method.
        Private Sub PauseAll()
            For Each sensor In _sensors
                sensor.Pause()
            Next
            _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Monitoring paused ({0})", _evidenceCount)
        End Sub

        ' Delibertately resumes monitoring subsystems, basically calls their Resume() method.
        Private Sub ResumeAll()
            For Each sensor In _sensors
                sensor.Resume()
            Next
            _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Monitoring resumed ({0})", _evidenceCount)
        End Sub

        Public Sub [Stop]()
            If Not _isStarted Then
                Throw New InvalidOperationException("Monitoring is not started")
            End If

            ' Unhook and Teardown all sensors, then clear
            For Each sensor In _sensors
                RemoveHandler sensor.EvidenceDetected, AddressOf OnEvidenceDetected
                sensor.Teardown()
            Next
            ' Clearing lets the next Start begin with only the sensors it is given.
            _sensors.Clear()
            _isStarted = False

            _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Monitoring stopped ({0})", _evidenceCount)
        End Sub
    End Class
End Namespace
