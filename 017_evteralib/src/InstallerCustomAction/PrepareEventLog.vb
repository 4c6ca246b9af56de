Imports System.IO

Namespace InstallerCustomAction

Public Class PrepareEventLog

    Private Shared ReadOnly myTrace As New TraceSource(GetType(PrepareEventLog).FullName)
    Public Sub New()
        'NOP
    End Sub

    ''' <remarks>Uses
    ''' System.Diagnostics
    ''' System.IO
    ''' System.Reflection
    ''' </remarks>
    Private Shared Function SourceCreationParams() As Object
        Dim myDLL As String = Reflection.Assembly.GetExecutingAssembly.Location
        ' The source "EVTERA Service" is registered under the log "EVTERA", and its message
        ' texts are expected in lgbeventlogmsgs.dll in the same folder as this assembly.
        Return New EventSourceCreationData("EVTERA Service", "EVTERA") With {
                                                                             .CategoryCount = 0,
                                                                             .MessageResourceFile = Path.Combine(Path.GetDirectoryName(myDLL), "lgbeventlogmsgs.dll")
                                                                         }
    End Function

    ''' <summary>
    ''' Invoked on upgrade or installation (depending on availability of a previous version)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Invoked immediately after files have been copied.</remarks>
    Public Shared Function OnInstall() As Integer
        Try
            Const myEventSource As String = "EVTERA Service"
            Dim initialSourceExistsValue As Boolean = EventLog.SourceExists(myEventSource)

            If initialSourceExistsValue Then
                Dim logName As String = EventLog.LogNameFromSourceName(myEventSource, ".")
                Const lname As String = "EVTERA"
                ' Windows ties a source to only one log. A source that is registered under another
                ' log, or whose log is gone, is deleted so that it can be created again under
                ' "EVTERA".
                If Not EventLog.Exists(logName) OrElse logName <> lname Then
                    EventLog.DeleteEventSource(myEventSource)
                    initialSourceExistsValue = False
                End If
            End If

            If Not initialSourceExistsValue Then
                myTrace.TraceInformation("Event source {0} not found or log {1} missing, create it now ...", myEventSource, "EVTERA")
                EventLog.CreateEventSource(CType(SourceCreationParams(), EventSourceCreationData))

                myTrace.TraceInformation("Event source {0} created", myEventSource)
            Else
                myTrace.TraceInformation("Event source {0} already exists ...", myEventSource)
            End If

            Dim logMgr As New EventLog("EVTERA")
            ' When the log is full, the oldest entries are overwritten. The retention of 0 days
            ' only matters for OverwriteOlder.
            ' Mono's event logs have no overflow policy (NotSupportedException).
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then logMgr.ModifyOverflowPolicy(OverflowAction.OverwriteAsNeeded, 0)
            myTrace.TraceInformation("Modified OverflowAction of event log {0}", "EVTERA")

            Return 0

        Catch ex As Exception
            myTrace.TraceEvent(TraceEventType.Error, 0, ex.ToString)
            ' 1603 is the Windows Installer code for a failed install. Errors are returned as this
            ' code instead of being thrown.
            Return 1603
        End Try
    End Function

    Public Shared Function OnUninstall() As Integer
        Try
            Const myEventSource As String = "EVTERA Service"
            myTrace.TraceInformation("Delete event source {0} ...", myEventSource)

            ' A missing source is not an error, so uninstall still returns 0.
            If EventLog.SourceExists(myEventSource) Then
                EventLog.DeleteEventSource(myEventSource)
                myTrace.TraceInformation("Delete event source {0} ... DONE", myEventSource)
            Else
                myTrace.TraceInformation("Delete event source {0} ... NOT FOUND", myEventSource)
            End If
            Const myEventLog As String = "EVTERA"
            Try
                myTrace.TraceInformation("Delete event log {0} ...", myEventLog)
                EventLog.Delete(myEventLog)
                myTrace.TraceInformation("Delete event log {0} ... DONE", myEventLog)
            Catch ex As InvalidOperationException
                myTrace.TraceInformation("Delete event log {0} ... NOT FOUND", myEventLog)
            End Try
            Return 0

        Catch ex As Exception
            myTrace.TraceEvent(TraceEventType.Error, 0, ex.ToString)
            Return 1603
        End Try
    End Function
End Class
End Namespace
