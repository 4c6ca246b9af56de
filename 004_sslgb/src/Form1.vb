Imports System.ComponentModel
Imports System.IO
Imports Microsoft.Win32

Public Class Form1
    Private Class InstalledPathNotFoundException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Const ValueName_LastInstalledTo As String = "LastInstalledTo"

    Private Shared Function KeyNameForOSBitiness() As Object
        If Environment.Is64BitOperatingSystem Then
            Return "SOFTWARE\WOW6432Node\Little Green Button" ' 64bit
        Else
            Return "SOFTWARE\Little Green Button" ' 32bit
        End If
    End Function

    Private Function GetEVTERA3InstalledPath() As String
        Dim keySSLGB As RegistryKey = Nothing
        ' Opened in the 32-bit registry view; the subkey path is still chosen by OS bitness.
        Dim keyRoot As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
        Try
            keySSLGB = keyRoot.OpenSubKey(KeyNameForOSBitiness(), False)
            If keySSLGB Is Nothing Then
                Throw New InstalledPathNotFoundException(String.Format("Missing registry key (HKLM\{0})", KeyNameForOSBitiness()))
            End If

            ' Nothing means the value does not exist; an empty string is rejected separately
            ' below.
            Dim strInstallPath As String = keySSLGB.GetValue(ValueName_LastInstalledTo)
            If strInstallPath Is Nothing Then
                Throw New InstalledPathNotFoundException(String.Format("Missing registry value (HKLM\{0}\{1})", keySSLGB.Name, ValueName_LastInstalledTo))
            End If

            If strInstallPath = String.Empty Then
                Throw New InstalledPathNotFoundException(String.Format("Empty registry value (HKLM\{0}\{1})", keySSLGB.Name, ValueName_LastInstalledTo))
            End If

            Return strInstallPath
        Finally
            ' Runs on every exit path, so both keys are closed even when a missing key or value
            ' throws.
            If keySSLGB IsNot Nothing Then
                keySSLGB.Close()
            End If
            keyRoot.Close()
        End Try
    End Function

    ' Passes the command line arguments to the matching sslgbgui.exe
    ' instead of just starting the EXE.
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim astrArgs As String() = Environment.GetCommandLineArgs()
        Dim psiSSLGB As New ProcessStartInfo("sslgbgui.exe", String.Join(" ", astrArgs, 1, astrArgs.Length - 1))
        ' Must stay True: with shell execute the relative exe name is looked up in
        ' WorkingDirectory.
        psiSSLGB.UseShellExecute = True
        Try
            ' this relies on GetEVTERA3InstalledPath() giving us the non-subfolder path
            psiSSLGB.WorkingDirectory = GetEVTERA3InstalledPath()
            ' Falls back to the sslgbgui subfolder without checking it; a missing exe there
            ' surfaces as a Win32Exception below.
            If Not File.Exists(Path.Combine(psiSSLGB.WorkingDirectory, "sslgbgui.exe")) Then
                psiSSLGB.WorkingDirectory = Path.Combine(psiSSLGB.WorkingDirectory, "sslgbgui")
            End If
        Catch ex As InstalledPathNotFoundException
            MessageBox.Show(Me, String.Format("Little Green Button Screensaver could not start.  {0}.", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            ' Stops here so no start is attempted without an install folder.
            Exit Sub
        End Try

        ' Mono does not look a relative exe name up in WorkingDirectory, so it gets the full path.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then psiSSLGB.FileName = Path.Combine(psiSSLGB.WorkingDirectory, psiSSLGB.FileName)
        Dim sslgb As Process
        Try
            ' run EVTERA3 sslgbgui.exe with the same arguments as we got
            sslgb = Process.Start(psiSSLGB)

            ' hang out and wait as long as possible
            sslgb.WaitForExit()
        Catch ex2 As Win32Exception
            MessageBox.Show(Me, String.Format("Little Green Button Screensaver could not start.  Error code {1} ({0}).", ex2.Message, ex2.NativeErrorCode), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' exit so the wrapper exe doesn't stay in memory
        Me.Close()
    End Sub
End Class
