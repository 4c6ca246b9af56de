Imports System.IO, System.ComponentModel

''' <summary>
''' This is used to configure how the .net framework 
''' trace collector writes messages to the trace file 
''' log.
''' </summary>
''' <remarks></remarks>
Public Class Traces
    Private Shared Sub finishSetupOf(listener As Logging.FileLogTraceListener)
        With listener
            ' Roll the file daily and change file size from 512k (default) to 50m
            .LogFileCreationSchedule = Logging.LogFileCreationScheduleOption.Daily
            .MaxFileSize = 52428800
            .Location = Logging.LogFileLocation.Custom
            If New Security.Principal.WindowsPrincipal(Security.Principal.WindowsIdentity.GetCurrent()).IsInRole(Security.Principal.WindowsBuiltInRole.Administrator) Then
                .CustomLocation = MyFolders.ApplicationLogs
            Else
                .CustomLocation = MyFolders.UserLogs
            End If
        End With
    End Sub
    Public Shared Sub finishSetupOfSharedListeners(listeners As System.Diagnostics.TraceListenerCollection)
        If listeners Is Nothing OrElse listeners.Count = 0 Then Return
        For Each item As TraceListener In listeners
            If TypeOf item Is Logging.FileLogTraceListener Then
                finishSetupOf(DirectCast(item, Logging.FileLogTraceListener))
            End If
        Next
    End Sub
End Class
