' Decides, for each sending IP endpoint, whether a data hash was already seen recently. It keeps
' one Filter per endpoint in a dictionary guarded by a lock on the instance. IsDuplicate creates
' an endpoint's Filter on first sight and hands the decision to it. A timer calls Purge every
' three periods to drop stale endpoints.
Imports System.Diagnostics
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Threading

Imports obrenix.lib
Imports belvotia.lib.ISM


Namespace ISM
''' <summary>A HashSet of IP/port combinations from which we don't want to see anything unless it's different from last time</summary>
Public Class FilterByEP
    Implements IDisposable

    Private _myTraceSource As New TraceSource(Me.GetType.Namespace)
    Private _cache As New Dictionary(Of IPEndPoint, Filter)
    Private _withinPeriod As TimeSpan = TimeSpan.FromMilliseconds(2000)
    ''' <summary>
    ''' Field initializers run in declaration order, so this reads the 2000 ms default above and
    ''' gives 6000 ms, which the timer uses as both its first due time and its interval.
    ''' </summary>
    Private _purgeEvery As TimeSpan = TimeSpan.FromMilliseconds(_withinPeriod.TotalMilliseconds * 3)
    ''' <summary>Periodically calls Purge()</summary>
    Private _purgeTimer As New Timer(New TimerCallback(AddressOf purgeTimerCallback), _
                                     Nothing, _purgeEvery, _purgeEvery)


    ''' <summary>Deduplication period: data from a specific IP Endpoint doem't change within this period</summary>
    Public Property WithinPeriod() As TimeSpan
        Get
            Return _withinPeriod
        End Get
        Set(ByVal value As TimeSpan)
            If value.TotalMilliseconds < 0 Then
                Throw New ArgumentOutOfRangeException("value", "Must be >= 0")
            End If
            _withinPeriod = value
            ' The timer picks up the new interval only when its next callback reaches the Finally
            ' block. Filters already cached keep the period they were created with.
            _purgeEvery = TimeSpan.FromMilliseconds(_withinPeriod.TotalMilliseconds * 3)
        End Set
    End Property


    Public Function IsDuplicate(ByVal ep As IPEndPoint, _
                                ByVal hashOfData As Byte(), _
                                ByVal timestamp As Date) As Boolean
        If ep Is Nothing Then Throw New ArgumentNullException("ep")
        If hashOfData Is Nothing Then Throw New ArgumentNullException("hashOfData")

        Dim result As Boolean

        ' Purge takes the same lock on the timer thread, so a Filter cannot be removed or purged
        ' while it is being checked here.
        SyncLock Me
            If Not _cache.ContainsKey(ep) Then
                Dim tempFilter As New Filter
                tempFilter.WithinPeriod = _withinPeriod
                _cache.Add(ep, tempFilter)
            End If

            result = _cache(ep).IsDuplicate(hashOfData, timestamp)

        End SyncLock

        If _myTraceSource.Switch.ShouldTrace(TraceEventType.Verbose) Then
            Dim outstr As New HexString(hashOfData)
            _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, _
                                      "FilterByEP.IsDuplicate: ep={0}, hash={1}, timestamp={2:HH:mm:ss.fff}, result={3}", _
                                      ep, outstr, timestamp, result)
        End If

        Return result
    End Function


    Public Sub Purge()
        Dim listToPurge As New Queue(Of IPEndPoint)
        ' With the default 2000 ms, a purge at 12:00:06.000 gives 12:00:04.000: an endpoint whose
        ' newest entry is 12:00:03.500 is removed, while one at 12:00:05.000 is kept and purged in
        ' place.
        Dim oldest As Date = Date.Now.Subtract(_withinPeriod)
        Dim beforeCount As Integer
        Dim afterCount As Integer

        SyncLock Me
            beforeCount = _cache.Count
            ' Keys are queued and removed after the loop because removing from a Dictionary during
            ' enumeration throws InvalidOperationException.
            For Each kvp As KeyValuePair(Of IPEndPoint, Filter) In _cache
                If kvp.Value.Newest < oldest _
                    Then
                    listToPurge.Enqueue(kvp.Key)
                Else
                    kvp.Value.Purge()
                End If
            Next
            Do While listToPurge.Count > 0
                _cache.Remove(listToPurge.Dequeue)
            Loop

            afterCount = _cache.Count
        End SyncLock

        _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, _
                                  "FilterByEP.Purge: before={0}, after={1}", _
                                  beforeCount, afterCount)
    End Sub


    Private Sub purgeTimerCallback(ByVal state As Object)
        Try
            Try
                ' Stopping the timer keeps a slow purge from overlapping the next tick.
                ' ObjectDisposedException means Dispose already ran, and the Finally block's
                ' restart is then ignored too.
                _purgeTimer.Change(System.Threading.Timeout.Infinite, _
                                   System.Threading.Timeout.Infinite)
            Catch ex As ObjectDisposedException
                Return
            End Try
            Me.Purge()
        Catch ex As Exception
            ' Failures are only traced, so purging resumes on the next interval.
            _myTraceSource.TraceEvent(TraceEventType.Error, 0, _
                                      "FilterByEP.purgeTimerCallback: {0}", ex)
        Finally
            Try
                _purgeTimer.Change(_purgeEvery, _purgeEvery)
            Catch ex As ObjectDisposedException
            End Try
        End Try
    End Sub


    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                _purgeTimer.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
