Imports evtera.lib
Imports evtera.lib.Configuration
Imports evtera.lib.LocationSense
Imports Xunit

Public Class SensingTests

    ''' <summary>
    ''' Builds a sensor entry the way configuration holds it. The settings are read as key, value
    ''' pairs, so the count must be even: an odd count makes settings(i + 1) index past the end.
    ''' </summary>
    Private Shared Function Configured(type As String, points As UInteger, ParamArray settings As String()) As sensor
        Dim s As New sensor With {.Type = type, .Points = points}
        For i = 0 To settings.Length - 1 Step 2
            s.Settings(settings(i)) = settings(i + 1)
        Next
        Return s
    End Function

    <Fact>
    Public Sub ElapsedTimeAddsPointsUntilTheBurdenOfProof()
        Dim sensors = SensorFactory.FromConfiguration(New List(Of sensor) From {
            Configured("KeyWasPressed", 1000, "key", "F9"), Configured("SystemHasResumed", 1000), Configured("ACPowerConnectedOrDisconnected", 1000),
            Configured("SessionWasUnlocked", 1000), Configured("timeelapsed", 400, "starting_value_milliseconds", "30")})
        Assert.Equal(5, sensors.Count)
        Dim array As New SensorArray With {.BurdenOfProofThreshold = 1000}
        ' A concurrent queue is used because the events may be raised on a thread other than the
        ' test's.
        Dim evidence As New Concurrent.ConcurrentQueue(Of Integer)
        Dim burden As EvidenceEvent = Nothing, countAtBurden = 0
        AddHandler array.EvidenceReceived, Sub(s, e) evidence.Enqueue(e.IncrementBy)
        AddHandler array.BurdenOfProofReached,
            Sub(s, e)
                ' EvidenceCount is captured inside the handler, at the moment the threshold is
                ' crossed, so ticks arriving later cannot change the value checked.
                countAtBurden = array.EvidenceCount
                burden = e
            End Sub
        array.Start(sensors)
        ' Once the array has started, its threshold can no longer be changed and a second Start is
        ' refused.
        Assert.Throws(Of InvalidOperationException)(Sub() array.BurdenOfProofThreshold = 5)
        Assert.Throws(Of InvalidOperationException)(Sub() array.Start(sensors))
        ' Polls for up to five seconds. On a timeout SpinUntil returns False and the test fails
        ' instead of hanging.
        Assert.True(Threading.SpinWait.SpinUntil(Function() burden IsNot Nothing, 5000))
        array.Stop()
        Assert.Equal({400, 400, 400}, evidence.Take(3))
        Assert.Equal(1200, countAtBurden)
        Assert.Equal("TimeElapsed", burden.SensorName)
        ' Samples the count, waits 100 ms, and expects it unchanged, showing that Stop really
        ' halts the sensors.
        Dim after = evidence.Count
        Threading.Thread.Sleep(100)
        Assert.Equal(after, evidence.Count)
        ' Stopping an array that is already stopped is an error, just like starting one twice.
        Assert.Throws(Of InvalidOperationException)(Sub() array.Stop())
    End Sub

    <Fact>
    Public Sub AnAutomaticResumeIsEvidence()
        Dim resumed As New SystemHasResumed()
        Dim raised = 0
        ' Interlocked is used because the event may be raised on another thread.
        AddHandler resumed.EvidenceDetected, Sub(s, e) Threading.Interlocked.Increment(raised)
        ' Windows calls back with PBT_APMRESUMEAUTOMATIC (18) when the system wakes by itself.
        GetType(SystemHasResumed).GetMethod("OnPowerEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(resumed, {IntPtr.Zero, 18UI, IntPtr.Zero})
        ' Exactly one event must arrive within three seconds. A second event would make raised
        ' equal 2, and the condition would never be met.
        Assert.True(Threading.SpinWait.SpinUntil(Function() raised = 1, 3000))
        resumed.Teardown()
    End Sub

    <Fact>
    Public Sub BadConfigurationIsRefused()
        ' Assert.Throws matches the exact type. So a zero threshold and zero points must raise
        ' ArgumentOutOfRangeException, while the unknown key name and the non-numeric starting
        ' value inside the loop must raise plain ArgumentException, not a subclass.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() New SensorArray With {.BurdenOfProofThreshold = 0})
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() SensorFactory.FromConfiguration(New List(Of sensor) From {Configured("TimeElapsed", 0, "starting_value_milliseconds", "30")}))
        For Each bad In {Configured("KeyWasPressed", 1, "key", "NoSuchKey"), Configured("TimeElapsed", 1, "starting_value_milliseconds", "soon")}
            Assert.Throws(Of ArgumentException)(Function() SensorFactory.FromConfiguration(New List(Of sensor) From {bad}))
        Next
    End Sub

End Class
