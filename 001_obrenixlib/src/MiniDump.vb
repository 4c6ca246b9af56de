' Writes a memory dump of the running process into a file through dbghelp's MiniDumpWriteDump.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Diagnostics

Public Class MiniDump

    ''' <summary>
    ''' SetLastError lets the failure path read the Win32 error code after the call returns.
    ''' </summary>
    <DllImport("dbghelp.dll", SetLastError:=True)>
    Private Shared Function MiniDumpWriteDump(ByVal hProcess As IntPtr, _
    ByVal ProcessId As Int32, ByVal hFile As IntPtr, _
    ByVal DumpType As MINIDUMP_TYPE, ByVal ExceptionParam As IntPtr, _
    ByVal UserStreamParam As IntPtr, ByVal CallackParam As IntPtr) _
    As Boolean
    End Function 'MiniDumpWriteDump

    ''' <summary>
    ''' Flag values are combined with Or to choose what the dump contains.
    ''' </summary>
    Public Enum MINIDUMP_TYPE As Integer
        MiniDumpNormal = &H0
        MiniDumpWithDataSegs = &H1
        MiniDumpWithFullMemory = &H2
        MiniDumpWithHandleData = &H4
        MiniDumpFilterMemory = &H8
        MiniDumpScanMemory = &H10
        MiniDumpWithUnloadedModules = &H20
        MiniDumpWithIndirectlyReferencedMemory = &H40
        MiniDumpFilterModulePaths = &H80
        MiniDumpWithProcessThreadData = &H100
        MiniDumpWithPrivateReadWriteMemory = &H200
        MiniDumpWithoutOptionalData = &H400
        MiniDumpWithFullMemoryInfo = &H800
        MiniDumpWithThreadInfo = &H1000
        MiniDumpWithCodeSegs = &H2000
        MiniDumpWithoutAuxiliaryState = &H4000
        MiniDumpWithFullAuxiliaryState = &H8000
        MiniDumpWithPrivateWriteCopyMemory = &H10000
        MiniDumpIgnoreInaccessibleMemory = &H20000
        MiniDumpWithTokenInformation = &H40000
        MiniDumpWithModuleHeaders = &H80000
        MiniDumpFilterTriage = &H100000
        MiniDumpValidTypeFlags = &H1FFFFF
    End Enum 'MINIDUMP_TYPE

    Public Shared Sub MiniDumpToFile(ByVal fileToDump As String)

        ' An empty path is rejected the same way as Nothing.
        If String.IsNullOrEmpty(fileToDump) Then
            Throw New ArgumentNullException("fileToDump")
        End If

        Dim currentProcess As Process = Process.GetCurrentProcess

        ' FileMode.Create truncates an existing file or creates a new one.
        Using fs As FileStream = File.Open(fileToDump, FileMode.Create)
            ' The raw handle is valid only while fs is open inside this Using; the dump holds data
            ' segments and full process memory, so its size grows with the process's memory.
            If Not MiniDumpWriteDump(currentProcess.Handle, currentProcess.Id, fs.SafeFileHandle.DangerousGetHandle, MINIDUMP_TYPE.MiniDumpWithDataSegs Or MINIDUMP_TYPE.MiniDumpWithFullMemory, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero) Then
                ' The last Win32 error is converted to an HRESULT and stored as the exception's
                ' HResult.
                Throw New IOException("MiniDumpWriteDump failed.", Marshal.GetHRForLastWin32Error())
            End If
            fs.Flush()
        End Using
    End Sub

End Class
