Imports System.IO
Imports Microsoft.Win32

Namespace InstallerCustomAction

    ''' <summary>
    ''' Keeps Windows from loading DLLs out of the current folder into the given programs: each
    ''' program name gets CWDIllegalInDllSearch = &amp;HFFFFFFFF under Image File Execution Options.
    ''' </summary>
    Public Class ProtectAgainstDLLHijack
        Private Const ImageFileExecutionOptions As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Image File Execution Options"
        Private Const ValueName As String = "CWDIllegalInDllSearch"
        Private Const NeverSearchCurrentFolder As Integer = &HFFFFFFFF

        Private Shared Function KeyName(exeName As String) As String
            Return ImageFileExecutionOptions & "\" & exeName
        End Function

        ''' <summary>
        ''' The names of the files in folder matching mask that are not protected yet.
        ''' </summary>
        Public Function FindVulnerableFiles(folder As String, mask As String) As List(Of String)
            Dim result As New List(Of String)
            For Each fileName In Directory.GetFiles(folder, mask)
                Dim exeName = Path.GetFileName(fileName)
                Using key = Registry.LocalMachine.OpenSubKey(KeyName(exeName))
                    If key Is Nothing OrElse Not NeverSearchCurrentFolder.Equals(key.GetValue(ValueName)) Then result.Add(exeName)
                End Using
            Next
            Return result
        End Function

        Public Sub Protect(exeName As String)
            Using key = Registry.LocalMachine.CreateSubKey(KeyName(exeName))
                key.SetValue(ValueName, NeverSearchCurrentFolder, RegistryValueKind.DWord)
            End Using
        End Sub

        ''' <summary>
        ''' Removes the value, and the program's key when nothing else is left in it.
        ''' </summary>
        Public Sub Unprotect(exeName As String)
            Dim nowEmpty As Boolean
            Using key = Registry.LocalMachine.OpenSubKey(KeyName(exeName), True)
                If key Is Nothing Then Return
                key.DeleteValue(ValueName, False)
                nowEmpty = key.ValueCount = 0 AndAlso key.SubKeyCount = 0
            End Using
            If nowEmpty Then Registry.LocalMachine.DeleteSubKey(KeyName(exeName), False)
        End Sub
    End Class

End Namespace
