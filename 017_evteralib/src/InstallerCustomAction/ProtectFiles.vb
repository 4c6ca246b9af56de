' Installer custom action that hardens executables against DLL hijacking on install and undoes it
' on uninstall. On install, Protect asks ProtectAgainstDLLHijack for the vulnerable .exe files in
' the folder of this assembly, protects each one, and records their names in a state file. On
' uninstall, Unprotect reads that file, unprotects each listed name and deletes the file. The
' state file is the only link between the two phases, so uninstall only undoes what install
' recorded. Each public entry point returns 0 on success and 1603, the Windows Installer
' fatal-error code, on any exception.
Imports System.IO

Namespace InstallerCustomAction

''' <summary>
''' MSI helper class.
''' </summary>
Public Class ProtectFiles

    ''' <summary>
    ''' Trace source.
    ''' </summary>
    Private Shared ReadOnly myTrace As New TraceSource(GetType(ProtectFiles).FullName)

    ''' <summary>
    ''' Files are looked for next to the executing assembly, not in a folder passed in by the
    ''' installer.
    ''' </summary>
    Private ReadOnly Property TargetDir As String
        Get
            Return Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
        End Get
    End Property

    Private Function StateFileName() As String
        ' Path.GetDirectoryName returns Nothing for a root path, and that Nothing is passed
        ' through here.
        Return If(TargetDir Is Nothing, Nothing, Path.Combine(TargetDir, "protected-image-files.txt"))
    End Function

    ''' <summary>
    ''' Names are joined with "|", so ["a.exe", "b.exe"] becomes "a.exe|b.exe".
    ''' </summary>
    Private Shared Function Stringify(s As List(Of String)) As String
        Return If(s Is Nothing, Nothing, String.Join("|", s.ToArray))
    End Function

    Private Shared Function Destringify(s As String) As List(Of String)
        ' Splitting an empty string yields one empty entry, which Unprotect skips.
        Return If(s Is Nothing, Nothing, New List(Of String)(s.Split("|")))
    End Function

    Private Sub Protect()
        myTrace.TraceInformation("Protect: version={0}", VersionInfo.MyFileVersion)
        Dim rpd As New ProtectAgainstDLLHijack
        Dim exeNames As List(Of String) = rpd.FindVulnerableFiles(TargetDir, "*.exe")
        If exeNames.Count = 0 Then
            myTrace.TraceInformation("Protect: No files found")
        Else
            For Each exename As String In exeNames
                myTrace.TraceInformation("Protect: Protecting {0}", exename)
                rpd.Protect(exename)
            Next
            myTrace.TraceInformation("Protect: Protected all .exe files")
            ' The state file is written only when at least one file was protected, so an install
            ' that finds none leaves nothing for uninstall to read.
            File.WriteAllText(StateFileName(), Stringify(exeNames))
        End If
    End Sub

    Private Sub Unprotect()
        myTrace.TraceInformation("Unprotect: version={0}", VersionInfo.MyFileVersion)
        Dim valueFromState As String = Nothing

        ' A missing state file means nothing was protected, so uninstall ends quietly.
        Try
            valueFromState = File.ReadAllText(StateFileName())
        Catch ex As FileNotFoundException
            myTrace.TraceInformation("OnUninstall: {0} not found, no action taken", StateFileName())
            Return
        End Try

        Dim rpd As New ProtectAgainstDLLHijack

        myTrace.TraceInformation("Unprotect: valueFromState={0}", valueFromState)
        Dim alist As List(Of String) = Destringify(valueFromState)

        For Each exename As String In alist
            ' Skips empty entries, for example those from an empty state file.
            If String.IsNullOrEmpty(exename) Then
                Continue For
            End If
            myTrace.TraceInformation("Unprotect: unprotecting {0} ...", exename)
            rpd.Unprotect(exename)
            myTrace.TraceInformation("Unprotect: done", exename)
        Next

        myTrace.TraceInformation("Unprotect: Unprotected all .exe files")

        ' A failed delete is only logged, so uninstall still reports success once every file is
        ' unprotected.
        Try
            File.Delete(StateFileName())
            myTrace.TraceInformation("Unprotect: deleted {0}", StateFileName())
        Catch ex As Exception
            myTrace.TraceEvent(TraceEventType.Error, 0, "Unprotect: error deleting {0}: {1}", StateFileName(), ex.ToString)
        End Try
    End Sub

    Public Shared Function OnInstall() As Integer
        Try
            Dim i As New ProtectFiles
            i.Protect()

            myTrace.TraceInformation("Success")
            Return 0

        Catch ex As Exception
            myTrace.TraceEvent(TraceEventType.Error, 0, ex.ToString)
            Return 1603
        End Try
    End Function

    Public Shared Function OnUninstall() As Integer
        Try
            Dim i As New ProtectFiles
            i.Unprotect()

            myTrace.TraceInformation("Success")
            Return 0

        Catch ex As Exception
            myTrace.TraceEvent(TraceEventType.Error, 0, ex.ToString)
            Return 1603
        End Try
    End Function
End Class
End Namespace
