' Stands in for the Windows Installer host of the MSI-handle custom actions (a Public Shared Function
' taking the session handle as text and returning the result code): it opens a session in msi.dll (the
' stubs/win32 stand-in here), sets CustomActionData, passes on the session's log lines and calls the
' action with the handle.
'   mono MsiHost.exe <assembly> <class> <method> "<CustomActionData>"
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports obrenix.lib

Public Module MsiHost

    Public Delegate Function InstallUIHandler(context As IntPtr, messageType As Integer, <MarshalAs(UnmanagedType.LPWStr)> message As String) As Integer

    <DllImport("msi.dll", CharSet:=CharSet.Unicode, EntryPoint:="MsiOpenPackageW")>
    Private Function MsiOpenPackage(packagePath As String, ByRef hProduct As IntPtr) As Integer
    End Function

    <DllImport("msi.dll", CharSet:=CharSet.Unicode, EntryPoint:="MsiSetExternalUIW")>
    Private Function MsiSetExternalUI(handler As InstallUIHandler, messageFilter As Integer, context As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Runs the action in a new session holding customActionData, handing each session log line to
    ''' log, and returns the action's result.
    ''' </summary>
    Public Function Run(action As Func(Of String, Integer), customActionData As String, log As Action(Of String)) As Integer
        Dim handle As IntPtr
        Dim ret = MsiOpenPackage("", handle)
        If ret <> 0 Then Throw New Win32Exception(ret)
        Dim handler As InstallUIHandler = Function(context, messageType, message)
                                              log(message)
                                              Return 0
                                          End Function
        MsiSetExternalUI(handler, -1, IntPtr.Zero)
        Try
            WinAPI.MsiSetProperty(handle, "CustomActionData", customActionData)
            Return action(handle.ToString())
        Finally
            MsiSetExternalUI(Nothing, 0, IntPtr.Zero)
            WinAPI.MsiCloseHandle(handle)
            GC.KeepAlive(handler)
        End Try
    End Function

    Function Main(args As String()) As Integer
        If args.Length <> 4 Then
            Console.Error.WriteLine("usage: MsiHost.exe <assembly> <class> <method> ""<CustomActionData>""")
            Return 1
        End If
        Dim method = Assembly.LoadFrom(args(0)).GetType(args(1), True).GetMethod(args(2))
        Return Run(Function(handle) CInt(method.Invoke(Nothing, {handle})), args(3), AddressOf Console.WriteLine)
    End Function

End Module
