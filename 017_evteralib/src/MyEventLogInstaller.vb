Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection

''' <summary>
''' RunInstaller(True) lets installer tools find and run this class.
''' </summary>
<RunInstaller(True)>
Public Class MyEventLogInstaller
    Inherits Installer
    Private myEventLogInstaller As EventLogInstaller

    Public Sub New()
        ' Create an instance of an EventLogInstaller.
        myEventLogInstaller = New EventLogInstaller()

        ' Set the source name of the event log.
        ' Set the event log that will be used to publish the events.
        myEventLogInstaller.Source = "EVTERA Service"
        myEventLogInstaller.Log = "EVTERA"

        Dim assemblyPath As String = Assembly.GetExecutingAssembly().Location

        ' No category resource is registered for this source. (Mono's EventLogInstaller throws
        ' NotImplementedException on CategoryCount; 0 is its default.)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then myEventLogInstaller.CategoryCount = 0

        ' Specify the .dll file that contains the message resource strings
        myEventLogInstaller.MessageResourceFile = Path.Combine(Path.GetDirectoryName(assemblyPath), "lgbeventlogmsgs.dll")

        ' Specify that the source is left in place on uninstall.
        myEventLogInstaller.UninstallAction = UninstallAction.NoAction

        ' Add myEventLogInstaller to the Installers collection.
        Installers.Add(myEventLogInstaller)

    End Sub


    Protected Overrides Sub OnBeforeInstall(savedState As IDictionary)
        MyBase.OnBeforeInstall(savedState)

        Me.Context.LogMessage("myEventLogInstaller.MessageResourceFile = " & myEventLogInstaller.MessageResourceFile)

        ' An existing source is removed so that installation registers it again with the log
        ' and message file set above.
        If EventLog.SourceExists("EVTERA Service") Then
            Context.LogMessage("Event Log source EVTERA Service already exists. It will be deleted")
            EventLog.DeleteEventSource("EVTERA Service")
        End If
    End Sub

    Protected Overrides Sub OnAfterInstall(savedState As IDictionary)
        'workaround for shortcomings of EventLogInstaller - at least in .net 2.0
        Dim evteraLog As New EventLog("EVTERA")
        ' This runs after the log has been created by the install. With OverwriteAsNeeded, the
        ' retention-days argument of 0 is ignored.
        ' Mono's event logs have no overflow policy (NotSupportedException).
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then evteraLog.ModifyOverflowPolicy(OverflowAction.OverwriteAsNeeded, 0)
        MyBase.OnAfterInstall(savedState)
    End Sub

End Class
