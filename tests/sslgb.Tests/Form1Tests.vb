Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class Form1Tests

    <Theory>
    <InlineData("")>
    <InlineData("sslgbgui")>
    Public Sub Load_StartsSslgbguiFromTheInstallFolderAndWaits(subfolder As String)
        ' Each run uses a fresh random folder as the install location; the theory covers the
        ' program sitting directly in it and in its sslgbgui subfolder.
        Dim installedTo = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim exeDir = Path.Combine(installedTo, subfolder)
        Directory.CreateDirectory(exeDir)
        ' A stand-in sslgbgui.exe that takes a second, then writes where it ran and its arguments.
        Dim gui = Path.Combine(exeDir, "sslgbgui.exe")
        File.WriteAllText(gui, "#!/bin/sh" & vbLf & "sleep 1" & vbLf & "pwd > args.txt" & vbLf & "echo ""$@"" >> args.txt" & vbLf)
        Process.Start("chmod", "+x """ & gui & """").WaitForExit()

        Dim key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(
            If(Environment.Is64BitOperatingSystem, "SOFTWARE\WOW6432Node\Little Green Button", "SOFTWARE\Little Green Button"))
        Dim before = key.GetValue("LastInstalledTo")
        ' The registry value is pointed at the temporary folder; its previous value is kept so the
        ' Finally block can put it back, or delete it if there was none.
        key.SetValue("LastInstalledTo", installedTo)
        Try
            Dim f As New Form1
            f.Show()
            ' Show runs Load, which must start the program and close the form; since the script
            ' sleeps a second, args.txt existing here shows Load waited for it.
            Assert.True(f.IsDisposed)
            Dim lines = File.ReadAllLines(Path.Combine(exeDir, "args.txt"))
            ' The working directory is the program's own folder, and the arguments passed on are
            ' this process's own, without the executable path.
            Assert.Equal(exeDir, lines(0))
            Dim args = Environment.GetCommandLineArgs()
            Assert.Equal(String.Join(" ", args.Skip(1)), lines(1))
        Finally
            If before Is Nothing Then key.DeleteValue("LastInstalledTo") Else key.SetValue("LastInstalledTo", before)
            key.Close()
            Directory.Delete(installedTo, True)
        End Try
    End Sub

End Class
