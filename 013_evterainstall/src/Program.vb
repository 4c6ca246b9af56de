' Installer helper: parses options naming the .msi file plus optional licence and location values,
' then runs a fixed chain of install steps. Main creates the trace source, builds the parser and
' invokes it, and the parser calls RunActions with the parsed values. RunActions prepares folders
' and trace listeners, then calls each OnInstall step in order, stopping at the first nonzero
' result and returning it.
Imports System.CommandLine
Imports System.IO
Imports System.Reflection
Imports System.Threading.Tasks
Imports evtera.lib.InstallerCustomAction
Imports evtera.control.lib.InstallerCustomAction
Imports evtera.lib
Imports obrenix.lib

Friend Module Program

    ''' <summary>
    ''' Assigned in Main before parsing; RunActions and its error path use it, so RunActions must
    ''' not run before Main has set it.
    ''' </summary>
    Private myTrace As TraceSource

    Public Function PrepareCommandLine() As RootCommand
        Dim rootCommand As New RootCommand("")
        Dim minimisedOption = New [Option](Of Boolean)("--minimised", "Minimise the execution window, if specified") With {.ArgumentHelpName = "minimised"}
        rootCommand.AddOption(minimisedOption)
        ' Required, so parsing fails before the handler runs if --msifile is absent; only the
        ' file's folder is used later.
        Dim msiFileNameOption = New [Option](Of FileInfo)("--msifile", "Full path & name of the installation file (the .msi file)") With {.ArgumentHelpName = "filename", .IsRequired = True}
        rootCommand.AddOption(msiFileNameOption)
        Dim activationCodeOption = New [Option](Of String)("--activationCode", "Switch device to this licence") With {.ArgumentHelpName = "code"}
        rootCommand.AddOption(activationCodeOption)
        Dim locationNameOption = New [Option](Of String)("--locationName", "") With {.ArgumentHelpName = "name"}
        rootCommand.AddOption(locationNameOption)
        Dim locationTelNumberOption = New [Option](Of String)("--locationTel", "") With {.ArgumentHelpName = "tel"}
        rootCommand.AddOption(locationTelNumberOption)
        Dim locationLatOption = New [Option](Of String)("--locationLat", "") With {.ArgumentHelpName = "lat"}
        rootCommand.AddOption(locationLatOption)
        Dim locationLongOption = New [Option](Of String)("--locationLong", "") With {.ArgumentHelpName = "long"}
        rootCommand.AddOption(locationLongOption)
        Dim locationPromptOption = New [Option](Of String)("--locationPrompt", "")
        rootCommand.AddOption(locationPromptOption)
        ' Options are passed by position, so their order here must match RunActions' parameters;
        ' swapping two String options would silently swap their values.
        rootCommand.SetHandler(AddressOf RunActions, msiFileNameOption, minimisedOption, activationCodeOption, locationNameOption, locationTelNumberOption, locationLatOption, locationLongOption, locationPromptOption)
        Return rootCommand
    End Function

    Public Function RunActions(
                                msiFile As FileInfo,
                                Optional runMinimised As Boolean = False,
                                Optional activationCode As String = Nothing,
                                Optional locationName As String = Nothing,
                                Optional locationTelNumber As String = Nothing,
                                Optional locationLat As String = Nothing,
                                Optional locationLong As String = Nothing,
                                Optional locationPrompt As String = Nothing
                              ) As Task(Of Integer)

        If runMinimised Then
            Dim consoleWindowHandle = WinAPI.GetConsoleWindow()
            WinAPI.ShowWindow(consoleWindowHandle, WinAPI.SW_SHOWMINNOACTIVE)
        End If

        ' If folder preparation throws, the exception's HResult becomes the result and no install
        ' step runs.
        Try
            MyFolders.Prepare()
        Catch ex As Exception
            myTrace.TraceEvent(TraceEventType.Error, 0, ex.Message)
            Return Task.FromResult(ex.HResult)
        End Try
        ' Shared listeners are finished only after folder preparation succeeds; an error logged
        ' above goes out before this setup.
        Traces.finishSetupOfSharedListeners(myTrace.Listeners)
        myTrace.TraceInformation("I am v{0} of {1}", VersionInfo.MyFileVersion.ToString, Environment.GetCommandLineArgs()(0))

        ' A result of 0 continues the chain; any other value returns at once unchanged. For
        ' example, if Folders.OnInstall returned 5, PrepareEventLog and every later step would be
        ' skipped and 5 would be the result.
        Dim stepResult=MoveBadFilesAside.OnInstall
        If stepResult <> 0 Then
            Return Task.FromResult(stepResult)
        End If
        stepResult = StationSettingsMigration14178.OnInstall
        If stepResult <> 0 Then
            Return Task.FromResult(stepResult)
        End If
        stepResult = Folders.OnInstall
        If stepResult <> 0 Then
            Return Task.FromResult(stepResult)
        End If
        stepResult = PrepareEventLog.OnInstall
        If stepResult <> 0 Then
            Return Task.FromResult(stepResult)
        End If
        ' The licence step here and the media step below take the folder that holds the .msi file,
        ' not the file itself.
        stepResult = PrepareLicenceFile.OnInstall(msiFile.DirectoryName, activationCode)
        If stepResult <> 0 Then
            Return Task.FromResult(stepResult)
        End If
        stepResult = PrepareDeviceId.OnInstall()
        If stepResult <> 0 Then
            Return Task.FromResult(stepResult)
        End If
        stepResult = PrepareLocation.OnInstall(locationName, locationTelNumber, locationLat, locationLong, locationPrompt)
        If stepResult <> 0 Then
            Return Task.FromResult(stepResult)
        End If
        stepResult = PrepareMediaFolder.OnInstall(msiFile.DirectoryName)
        If stepResult <> 0 Then
            Return Task.FromResult(stepResult)
        End If
        stepResult = ProtectFiles.OnInstall
        If stepResult <> 0 Then
            Return Task.FromResult(stepResult)
        End If
        ' Reached only when every step returned 0, so this always returns 0.
        Return Task.FromResult(stepResult)
    End Function

    Public Sub Main(args As String())
        myTrace = New TraceSource("Program")
        Try
            Dim rootCommand = PrepareCommandLine()
            ' The invocation result becomes the process exit code; any exception escaping the
            ' parser or handler is logged in full and mapped to 1.
            Environment.ExitCode = rootCommand.Invoke(args)
        Catch ex As Exception
            myTrace.TraceEvent(TraceEventType.Error, 0, ex.ToString)
            Environment.ExitCode = 1
        End Try
        ' Writes out buffered trace output before the process ends.
        myTrace.Flush()

    End Sub

End Module
