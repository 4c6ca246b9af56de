' Each Record method checks its arguments, builds an EventInstance with the matching EventID and
' category 0, and writes it through a new EventLog that the Using block disposes. Emergency
' methods put the GUID's bytes in the entry's binary data and the location names in its
' replacement strings. Service methods record the process name, and the exception method records
' the exception text.
Imports System.Diagnostics

''' <summary>
''' Writes alarm events to the local EVTERA log under source "EVTERA Service". Each call opens and
''' disposes its own EventLog.
''' </summary>
Public Class MyEventLog

    Public Const SOURCENAME As String = "EVTERA Service"
    Public Const LOGNAME As String = "EVTERA"
    Public Const ResourceFileName As String = "lgbeventlogmsgs.dll"

    ''' <summary>
    ''' Each value becomes the instance ID of the written entry, so anything reading the log by ID
    ''' depends on these numbers.
    ''' </summary>
    Public Enum EventID
        SERVICE_STARTED = 1
        SERVICE_STOPPED = 2
        LOCAL_EMERGENCY_RAISED = 3
        LOCAL_EMERGENCY_CANCELLED = 4
        EMERGENCY_RESPONSE_RECEIVED = 5
        REMOTE_EMERGENCY_RAISED = 6
        REMOTE_EMERGENCY_CANCELLED = 7
        RESPOND_TO_REMOTE_EMERGENCY = 8
        UNHANDLED_EXCEPTION = 16
        'etc.
    End Enum

    Private Function NewEventLogObject() As EventLog
        ' "." targets the local computer; entries go to log LOGNAME under source SOURCENAME.
        Return New System.Diagnostics.EventLog(LOGNAME, ".", SOURCENAME)
    End Function

    Public Sub RecordServiceStart(processName As String)
        ' An empty name throws ArgumentNullException just as Nothing does.
        If String.IsNullOrEmpty(processName) Then Throw New System.ArgumentNullException("processName")
        Dim event1 As New EventInstance(EventID.SERVICE_STARTED, 0, System.Diagnostics.EventLogEntryType.Information)
        Using entryLogger As System.Diagnostics.EventLog = NewEventLogObject()
            entryLogger.WriteEvent(event1, processName)
        End Using
    End Sub

    Public Sub RecordServiceStop(processName As String)
        If String.IsNullOrEmpty(processName) Then Throw New System.ArgumentNullException("processName")
        Dim event1 As New EventInstance(EventID.SERVICE_STOPPED, 0, System.Diagnostics.EventLogEntryType.Information)
        Using entryLogger As System.Diagnostics.EventLog = NewEventLogObject()
            entryLogger.WriteEvent(event1, processName)
        End Using
    End Sub

    Public Sub RecordLocalEmergencyRaised(ByVal id As System.Guid, ByVal atLocationName As String)
        If String.IsNullOrEmpty(atLocationName) Then Throw New System.ArgumentNullException("atLocationName")
        Dim event1 As New EventInstance(EventID.LOCAL_EMERGENCY_RAISED, 0, System.Diagnostics.EventLogEntryType.Information)
        Using entryLogger As System.Diagnostics.EventLog = NewEventLogObject()
            ' A Byte() binds to WriteEvent's binary data parameter, so the GUID's 16 bytes go to
            ' the entry's data and atLocationName becomes the first replacement string.
            entryLogger.WriteEvent(event1, id.ToByteArray(), atLocationName)
        End Using
    End Sub

    Public Sub RecordLocalEmergencyCancelled(ByVal id As System.Guid, ByVal atLocationName As String)
        If String.IsNullOrEmpty(atLocationName) Then Throw New System.ArgumentNullException("atLocationName")
        Dim event1 As New EventInstance(EventID.LOCAL_EMERGENCY_CANCELLED, 0, System.Diagnostics.EventLogEntryType.Information)
        Using entryLogger As System.Diagnostics.EventLog = NewEventLogObject()
            entryLogger.WriteEvent(event1, id.ToByteArray(), atLocationName)
        End Using
    End Sub

    Public Sub RecordEmergencyResponseReceived(ByVal id As Guid, ByVal atLocationName As String, ByVal fromLocationName As String)
        If String.IsNullOrEmpty(atLocationName) Then Throw New System.ArgumentNullException("atLocationName")
        If String.IsNullOrEmpty(fromLocationName) Then Throw New System.ArgumentNullException("fromLocationName")
        Dim event1 As New EventInstance(EventID.EMERGENCY_RESPONSE_RECEIVED, 0, System.Diagnostics.EventLogEntryType.Information)
        Using entryLogger As System.Diagnostics.EventLog = NewEventLogObject()
            ' Replacement strings are written from, then at, which reverses the parameter order,
            ' so the first insertion string is fromLocationName.
            entryLogger.WriteEvent(event1, id.ToByteArray(), fromLocationName, atLocationName)
        End Using
    End Sub

    Public Sub RecordRemoteEmergencyRaised(ByVal id As System.Guid, ByVal atLocationName As String)
        If String.IsNullOrEmpty(atLocationName) Then Throw New System.ArgumentNullException("atLocationName")
        Dim event1 As New EventInstance(EventID.REMOTE_EMERGENCY_RAISED, 0, System.Diagnostics.EventLogEntryType.Information)
        Using entryLogger As System.Diagnostics.EventLog = NewEventLogObject()
            entryLogger.WriteEvent(event1, id.ToByteArray(), atLocationName)
        End Using
    End Sub

    Public Sub RecordRemoteEmergencyCancelled(ByVal id As System.Guid, ByVal atLocationName As String)
        If String.IsNullOrEmpty(atLocationName) Then Throw New System.ArgumentNullException("atLocationName")
        Dim event1 As New EventInstance(EventID.REMOTE_EMERGENCY_CANCELLED, 0, System.Diagnostics.EventLogEntryType.Information)
        Using entryLogger As System.Diagnostics.EventLog = NewEventLogObject()
            entryLogger.WriteEvent(event1, id.ToByteArray(), atLocationName)
        End Using
    End Sub

    Public Sub RecordResponseToRemoteEmergency(ByVal id As Guid, ByVal atLocationName As String, ByVal fromLocationName As String)
        If String.IsNullOrEmpty(atLocationName) Then Throw New System.ArgumentNullException("atLocationName")
        If String.IsNullOrEmpty(fromLocationName) Then Throw New System.ArgumentNullException("fromLocationName")
        Dim event1 As New EventInstance(EventID.RESPOND_TO_REMOTE_EMERGENCY, 0, System.Diagnostics.EventLogEntryType.Information)
        Using entryLogger As System.Diagnostics.EventLog = NewEventLogObject()
            ' Uses the same order as RecordEmergencyResponseReceived: fromLocationName first, then
            ' atLocationName.
            entryLogger.WriteEvent(event1, id.ToByteArray(), fromLocationName, atLocationName)
        End Using
    End Sub

    Public Sub RecordUnhandledException(ex As Exception)
        If ex Is Nothing Then Throw New System.ArgumentNullException(NameOf(ex))
        ' Only this method uses Error; every other Record method writes Information.
        Dim event1 As New EventInstance(EventID.UNHANDLED_EXCEPTION, 0, System.Diagnostics.EventLogEntryType.Error)
        Using entryLogger As System.Diagnostics.EventLog = NewEventLogObject()
            ' ToString carries the type, message, inner exceptions and stack trace as one
            ' replacement string.
            entryLogger.WriteEvent(event1, ex.ToString)
        End Using
    End Sub

End Class
