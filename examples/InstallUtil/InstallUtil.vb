' Stands in for the .NET Framework's InstallUtil. Mono's installutil hands the Installer classes no
' context and no parameters, runs no child installers and installs on /u; Mono's EventLogInstaller,
' ServiceInstaller and ServiceProcessInstaller throw NotImplementedException. This host runs each
' RunInstaller(True) class of an assembly, and its child installers, the way InstallUtil does; an
' EventLogInstaller is done by its plain equivalent, an event source, and the service installers are
' passed over (Mono has no service control manager; mono-service runs a service).
'   mono InstallUtil.exe [/u] [/name=value ...] <assembly>
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Reflection
Imports System.ServiceProcess

Public Module InstallUtil

    Private Sub Raise(installer As Installer, stage As String, state As IDictionary)
        GetType(Installer).GetMethod(stage, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(installer, {state})
    End Sub

    Private Sub Perform(installer As Installer, install As Boolean, state As IDictionary, log As Action(Of String))
        Dim stage = If(install, "Install", "Uninstall")
        log($"{installer.GetType().FullName}: {stage}")
        Select Case True
            Case TypeOf installer Is EventLogInstaller
                With DirectCast(installer, EventLogInstaller)
                    If install AndAlso Not EventLog.SourceExists(.Source) Then
                        EventLog.CreateEventSource(New EventSourceCreationData(.Source, .Log) With {.MessageResourceFile = .MessageResourceFile})
                    ElseIf Not install AndAlso .UninstallAction = UninstallAction.Remove AndAlso EventLog.SourceExists(.Source) Then
                        EventLog.DeleteEventSource(.Source)
                    End If
                End With
                Return
            Case TypeOf installer Is ServiceInstaller, TypeOf installer Is ServiceProcessInstaller
                log($"{installer.GetType().FullName}: no service control manager here")
                Return
        End Select
        Raise(installer, "OnBefore" & stage, state)
        If install Then installer.Install(state) Else installer.Uninstall(state)
        For Each child As Installer In installer.Installers
            child.Context = installer.Context
            Perform(child, install, state, log)
        Next
        Raise(installer, "OnAfter" & stage, state)
    End Sub

    ''' <summary>
    ''' Installs (or with /u uninstalls) the Installer classes of the assembly that the last argument
    ''' names, handing them the /name=value arguments as Context.Parameters; returns the exit code.
    ''' </summary>
    Public Function Run(args As String(), log As Action(Of String)) As Integer
        Dim context As New InstallContext()
        For Each arg In args.Take(args.Length - 1)
            Dim nameAndValue = arg.TrimStart("/"c, "-"c).Split({"="c}, 2)
            context.Parameters(nameAndValue(0)) = If(nameAndValue.Length = 2, nameAndValue(1), "true")
        Next
        Dim install = Not (context.Parameters.ContainsKey("u") OrElse context.Parameters.ContainsKey("uninstall"))
        context.Parameters("assemblypath") = IO.Path.GetFullPath(args.Last())
        Try
            For Each type In Assembly.LoadFrom(context.Parameters("assemblypath")).GetTypes()
                Dim attribute = type.GetCustomAttribute(Of RunInstallerAttribute)()
                If Not type.IsSubclassOf(GetType(Installer)) OrElse attribute Is Nothing OrElse Not attribute.RunInstaller Then Continue For
                Dim installer = DirectCast(Activator.CreateInstance(type), Installer)
                installer.Context = context
                Perform(installer, install, New Hashtable(), log)
            Next
        Catch ex As Exception
            log($"An exception occurred during the {If(install, "Install", "Uninstall")} phase: {If(TryCast(ex, TargetInvocationException)?.InnerException, ex)}")
            Return 1
        End Try
        log($"The {If(install, "install", "uninstall")} has completed.")
        Return 0
    End Function

    Function Main(args As String()) As Integer
        If args.Length = 0 OrElse Not IO.File.Exists(args.Last()) Then
            Console.Error.WriteLine("usage: InstallUtil.exe [/u] [/name=value ...] <assembly>")
            Return 1
        End If
        Return Run(args, AddressOf Console.WriteLine)
    End Function

End Module
