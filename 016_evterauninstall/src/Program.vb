' Runs two uninstall steps from the console: System.CommandLine parses an optional --minimised
' flag, the window may be minimised without activation, then file protection and the event log are
' undone in that order. The first nonzero step result stops the sequence and becomes the process
' exit code; an exception is traced and gives exit code 1.
Imports System.CommandLine

Module Program
    Private myTrace As TraceSource

    Function PrepareCommandLine() As RootCommand
        Dim rc As New RootCommand("")
        With rc
            Dim minimise As New [Option](Of Boolean)("--minimised",
                                                   "Minimise the execution window, if specified")
            minimise.ArgumentHelpName = "minimised"
            .AddOption(minimise)
            ' The Task(Of Integer) returned here becomes the value of rc.Invoke.
            .SetHandler(Function(runMinimised As Boolean)
                            Return RunActions(runMinimised)
                        End Function,
                        minimise)
        End With
        Return rc
    End Function

    Function RunActions(Optional ByVal runMinimised As Boolean = False) As Task(Of Integer)
        If runMinimised Then
            Dim w As IntPtr = obrenix.lib.WinAPI.GetConsoleWindow()
            obrenix.lib.WinAPI.ShowWindow(w, obrenix.lib.WinAPI.SW_SHOWMINNOACTIVE)
        End If
        Dim ret As Integer
        ret = evtera.lib.InstallerCustomAction.ProtectFiles.OnUninstall()
        ' A nonzero code, say 3, skips the event-log step and is returned unchanged.
        If ret <> 0 Then
            Return Task.FromResult(ret)
        End If
        ret = evtera.lib.InstallerCustomAction.PrepareEventLog.OnUninstall()
        If ret <> 0 Then
            Return Task.FromResult(ret)
        End If
        ' Only reached with ret equal to 0.
        Return Task.FromResult(ret)
    End Function

    Sub Main(args As String())
        myTrace = New TraceSource("Program")
        evtera.lib.Traces.finishSetupOfSharedListeners(myTrace.Listeners)
        Try
            myTrace.TraceInformation("I am v{0} of {1}",
                                VersionInfo.MyFileVersion().ToString(),
                                Environment.GetCommandLineArgs()(0))
            Dim rc As RootCommand = PrepareCommandLine()
            Environment.ExitCode = rc.Invoke(args)
        Catch ex As Exception
            myTrace.TraceEvent(TraceEventType.Error, 0, ex.ToString())
            Environment.ExitCode = 1
        End Try
        ' Runs after both the normal and the error path, so trace output is written before exit.
        myTrace.Flush()
    End Sub

End Module
