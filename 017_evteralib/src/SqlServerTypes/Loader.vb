Imports System.IO
Imports System.Runtime.InteropServices

Namespace SqlServerTypes

    ''' <summary>
    ''' Loads the native spatial library that the Microsoft.SqlServer.Types package ships in
    ''' SqlServerTypes\x64 or \x86 beside the program, before any spatial type is used.
    ''' </summary>
    Public Class Utilities
        <DllImport("kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
        Private Shared Function LoadLibrary(libname As String) As IntPtr
        End Function

        Public Shared Sub LoadNativeAssemblies(rootApplicationPath As String)
            ' Elsewhere than Windows the spatial types are managed code (stubs/Microsoft.SqlServer.Types):
            ' there is nothing native to load.
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return
            Dim nativeBinaryPath = Path.Combine(rootApplicationPath, "SqlServerTypes", If(IntPtr.Size > 4, "x64", "x86"))
            LoadNativeAssembly(nativeBinaryPath, "msvcr120.dll")
            LoadNativeAssembly(nativeBinaryPath, "SqlServerSpatial140.dll")
        End Sub

        Private Shared Sub LoadNativeAssembly(nativeBinaryPath As String, assemblyName As String)
            If LoadLibrary(Path.Combine(nativeBinaryPath, assemblyName)) = IntPtr.Zero Then
                Throw New Exception(String.Format("Error loading {0} (ErrorCode: {1})", assemblyName, Marshal.GetLastWin32Error()))
            End If
        End Sub
    End Class

End Namespace
