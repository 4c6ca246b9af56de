' Runs sslgbgui.exe with this program's own command-line arguments, from the folder held in the
' LastInstalledTo registry value. Form1_Load asks GetEVTERA3InstalledPath for that folder. If the
' lookup throws InstalledPathNotFoundException, it shows an error and closes. Otherwise it starts
' the process, waits for it to end, then closes.
Imports System.Diagnostics
Imports Microsoft.Win32

Public Class Form1
    Private Const ValueName_LastInstalledTo = "LastInstalledTo"

    Private Class InstalledPathNotFoundException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Picks the subkey path by the operating system's bitness. The result is used both to open the
    ''' key and in the missing-key message.
    ''' </summary>
    Private Shared Function KeyNameForOSBitiness() As Object
        If Environment.Is64BitOperatingSystem Then
            Return "SOFTWARE\WOW6432Node\Little Green Button"
        Else
            Return "SOFTWARE\Little Green Button"
        End If
    End Function

    ''' <summary>
    ''' Returns a non-empty LastInstalledTo value, or throws InstalledPathNotFoundException with a
    ''' message that names the missing key, missing value or empty value.
    ''' </summary>
    Private Function GetEVTERA3InstalledPath() As String
        Dim Key As RegistryKey = Nothing
        Dim HKLM As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
        Try
            Key = HKLM.OpenSubKey(KeyNameForOSBitiness, False)
            If Key Is Nothing Then
                Throw New InstalledPathNotFoundException(String.Format("Missing registry key (HKLM\{0})", KeyNameForOSBitiness))
            End If
            Dim LastInstalledTo As String = Key.GetValue(ValueName_LastInstalledTo)
            If LastInstalledTo Is Nothing Then
                Throw New InstalledPathNotFoundException(String.Format("Missing registry value (HKLM\{0}\{1})", Key.Name, ValueName_LastInstalledTo))
            End If
            If LastInstalledTo = String.Empty Then
                Throw New InstalledPathNotFoundException(String.Format("Empty registry value (HKLM\{0}\{1})", Key.Name, ValueName_LastInstalledTo))
            End If
            Return LastInstalledTo
        Finally
            If Key IsNot Nothing Then
                Key.Close()
            End If
            HKLM.Close()
        End Try
    End Function

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim astrArgs As String() = Environment.GetCommandLineArgs()
        ' Skips argument 0, the program path: {"launcher.exe", "/s"} joins one element into "/s",
        ' and with no extra arguments the count is 0, giving an empty string.
        Dim Startinfo As New ProcessStartInfo("sslgbgui.exe", String.Join(" ", astrArgs, 1, astrArgs.Length - 1))
        Try
            Startinfo.WorkingDirectory = GetEVTERA3InstalledPath()
        Catch ex As InstalledPathNotFoundException
            MessageBox.Show(Me, String.Format("Little Green Button Screensaver could not start.  {0}.", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End Try
        Try
            ' Blocks until the started program exits. A failed start is reported with its native
            ' error code.
            Process.Start(Startinfo).WaitForExit()
        Catch ex As System.ComponentModel.Win32Exception
            MessageBox.Show(Me, String.Format("Little Green Button Screensaver could not start.  Error code {1} ({0}).", ex.Message, ex.NativeErrorCode), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Me.Close()
    End Sub
End Class
