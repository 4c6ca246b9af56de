Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' The Windows declarations that the obrenix and evtera parts call: user32, kernel32, advapi32,
''' msi, urlmon and powrprof.
''' </summary>
Public Class WinAPI

    ''' <summary>
    ''' Passed as hWndInsertAfter to SetWindowPos (as an IntPtr), it puts the window above all
    ''' non-topmost windows and keeps it there.
    ''' </summary>
    Public Const HWND_TOPMOST As Integer = -1
    Public Const ERROR_SUCCESS As Integer = 0
    ''' <summary>
    ''' MsiGetProperty returns this when the buffer is too short; pcchValueBuf then holds the length
    ''' needed without the terminating null.
    ''' </summary>
    Public Const ERROR_MORE_DATA As Integer = 234
    Public Const SW_SHOWMINNOACTIVE As Integer = 7
    ''' <summary>
    ''' Sent with HTBOTTOMRIGHT as wParam, after ReleaseCapture has freed the mouse, this message
    ''' makes Windows run its own resize drag from the bottom-right corner.
    ''' </summary>
    Public Const WM_NCLBUTTONDOWN As Integer = &HA1
    Public Const HTBOTTOMRIGHT As Integer = 17
    Public Const MOD_NOREPEAT As Integer = &H4000
    Public Const WM_POWERBROADCAST As Integer = &H218
    ''' <summary>
    ''' Value of SYSTEM_POWER_STATUS.ACLineStatus when Windows cannot tell whether the machine is on
    ''' mains power.
    ''' </summary>
    Public Const AC_LINE_UNKNOWN As Byte = 255
    ''' <summary>
    ''' For WM_SIZING, wParam is one of the WMSZ_ edges below and lParam points to a RECT that the
    ''' handler may change in place.
    ''' </summary>
    Public Const WM_SIZING As Integer = &H214
    ''' <summary>
    ''' For WM_WINDOWPOSCHANGING, lParam points to a WINDOWPOS; setting SWP_NOSIZE or SWP_NOMOVE in
    ''' its flags keeps the size or position unchanged.
    ''' </summary>
    Public Const WM_WINDOWPOSCHANGING As Integer = &H46
    Public Const WMSZ_LEFT As Integer = 1
    Public Const WMSZ_RIGHT As Integer = 2
    Public Const WMSZ_TOP As Integer = 3
    Public Const WMSZ_TOPLEFT As Integer = 4
    Public Const WMSZ_BOTTOM As Integer = 6
    Public Const WMSZ_BOTTOMRIGHT As Integer = 8
    Public Const SWP_NOSIZE As Integer = &H1
    Public Const SWP_NOMOVE As Integer = &H2

    ''' <summary>
    ''' IgnoreResize and SWP_NOSIZE are the same bit, as are IgnoreMove and SWP_NOMOVE, so either
    ''' name may be used in the uFlags of SetWindowPos.
    ''' </summary>
    <Flags>
    Public Enum SetWindowPosFlags As UInteger
        IgnoreResize = &H1
        IgnoreMove = &H2
        SWP_NOSIZE = &H1
        SWP_NOMOVE = &H2
    End Enum

    ''' <summary>
    ''' Values start at 1, matching the native enumeration, and each later member follows by one, so
    ''' TokenGroups is 2.
    ''' </summary>
    Public Enum TOKEN_INFORMATION_CLASS
        TokenUser = 1
        TokenGroups
        TokenPrivileges
        TokenOwner
        TokenPrimaryGroup
        TokenDefaultDacl
        TokenSource
        TokenType
        TokenImpersonationLevel
        TokenStatistics
        TokenRestrictedSids
        TokenSessionId
    End Enum

    ''' <summary>
    ''' Only the header of the TokenGroups buffer: GetTokenInformation writes this count followed by
    ''' that many SID_AND_ATTRIBUTES entries.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure TOKEN_GROUPS
        Public GroupCount As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure SID_AND_ATTRIBUTES
        Public Sid As IntPtr
        Public Attributes As Integer
    End Structure

    ''' <summary>
    ''' Read with Marshal.GetLastWin32Error after RegisterHotKey returns zero, which works because
    ''' that import sets SetLastError.
    ''' </summary>
    Public Enum WinAPIError As Integer
        ERROR_HOTKEY_ALREADY_REGISTERED = 1409
    End Enum

    ''' <summary>
    ''' cbSize must be set to Marshal.SizeOf of this structure; dwTimeout is the flash interval in
    ''' milliseconds, zero meaning the cursor blink rate.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure FLASHWINFO
        Public cbSize As UInteger
        Public hwnd As IntPtr
        Public dwFlags As UInteger
        Public uCount As UInteger
        Public dwTimeout As UInteger
    End Structure

    <Flags>
    Public Enum FlashWindowFlags As UInteger
        FLASHW_STOP = 0
        FLASHW_CAPTION = 1
        FLASHW_TRAY = 2
        FLASHW_ALL = 3
        FLASHW_TIMER = 4
        FLASHW_TIMERNOFG = &HC
    End Enum

    ''' <summary>
    ''' Byte fields use 255 for an unknown value, and the Integer lifetimes, in seconds, use -1.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure SYSTEM_POWER_STATUS
        Public ACLineStatus As Byte
        Public BatteryFlag As Byte
        Public BatteryLifePercent As Byte
        Public SystemStatusFlag As Byte
        Public BatteryLifeTime As Integer
        Public BatteryFullLifeTime As Integer
    End Structure

    Public Delegate Function DeviceNotifyCallbackRoutine(context As IntPtr, type As UInt32, setting As IntPtr) As UInt32

    ''' <summary>
    ''' The delegate in Callback must stay referenced while the registration lasts, because the
    ''' garbage collector does not track the copy Windows holds.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure DEVICE_NOTIFY_SUBSCRIBE_PARAMETERS
        Public Callback As DeviceNotifyCallbackRoutine
        Public Context As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure WINDOWPOS
        Public hwnd As IntPtr
        Public hwndInsertAfter As IntPtr
        Public x As Integer
        Public y As Integer
        Public cx As Integer
        Public cy As Integer
        Public flags As Integer
    End Structure

    ''' <summary>
    ''' cbSize must be set to the structure size before GetLastInputInfo; dwTime is the tick count
    ''' of the last input, comparable with Environment.TickCount.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure LASTINPUTINFO
        Public cbSize As Integer
        Public dwTime As Integer
    End Structure

    <DllImport("urlmon.dll", CharSet:=CharSet.Ansi)>
    Public Shared Function UrlMkGetSessionOption(dwOption As Integer, pBuffer As StringBuilder, dwBufferLength As Integer, ByRef pdwBufferLength As Integer, dwReserved As Integer) As Integer
    End Function

    <DllImport("urlmon.dll", CharSet:=CharSet.Ansi)>
    Public Shared Function UrlMkSetSessionOption(dwOption As Integer, pBuffer As StringBuilder, dwBufferLength As Integer, dwReserved As Integer) As Integer
    End Function

    ''' <summary>
    ''' pvParam is a single ByRef Integer, so only actions that read or write one integer fit this
    ''' declaration.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function SystemParametersInfo(uiAction As Integer, uiParam As Integer, ByRef pvParam As Integer, fWinIni As Integer) As Integer
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function SetWindowPos(hWnd As IntPtr, hWndInsertAfter As IntPtr, X As Integer, Y As Integer, cx As Integer, cy As Integer, uFlags As SetWindowPosFlags) As Boolean
    End Function

    ''' <summary>
    ''' With a zero-length buffer it fails and sets ReturnLength to the size needed, which can then
    ''' be allocated for a second call.
    ''' </summary>
    <DllImport("advapi32.dll", SetLastError:=True)>
    Public Shared Function GetTokenInformation(TokenHandle As IntPtr, TokenInformationClass As TOKEN_INFORMATION_CLASS, TokenInformation As IntPtr, TokenInformationLength As Integer, ByRef ReturnLength As Integer) As Boolean
    End Function

    <DllImport("msi.dll")>
    Public Shared Function MsiGetLanguage(hInstall As IntPtr) As UShort
    End Function

    <DllImport("msi.dll", CharSet:=CharSet.Unicode, EntryPoint:="MsiGetPropertyW")>
    Public Shared Function MsiGetProperty(hInstall As IntPtr, szName As String, szValueBuf As StringBuilder, ByRef pcchValueBuf As Integer) As Integer
    End Function

    <DllImport("msi.dll", CharSet:=CharSet.Unicode, EntryPoint:="MsiSetPropertyW")>
    Public Shared Function MsiSetProperty(hInstall As IntPtr, szName As String, szValue As String) As Integer
    End Function

    ''' <summary>
    ''' The record handle must be released with MsiCloseHandle; field 0 of a record is the format
    ''' template and fields from 1 hold values.
    ''' </summary>
    <DllImport("msi.dll")>
    Public Shared Function MsiCreateRecord(cParams As Integer) As IntPtr
    End Function

    <DllImport("msi.dll", CharSet:=CharSet.Unicode, EntryPoint:="MsiRecordSetStringW")>
    Public Shared Function MsiRecordSetString(hRecord As IntPtr, iField As Integer, szValue As String) As Integer
    End Function

    <DllImport("msi.dll")>
    Public Shared Function MsiProcessMessage(hInstall As IntPtr, eMessageType As UInteger, hRecord As IntPtr) As Integer
    End Function

    <DllImport("msi.dll")>
    Public Shared Function MsiCloseHandle(hAny As IntPtr) As Integer
    End Function

    <DllImport("kernel32.dll")>
    Public Shared Function GetConsoleWindow() As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function ShowWindow(hWnd As IntPtr, nCmdShow As Integer) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function ReleaseCapture() As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode, EntryPoint:="SendMessageW")>
    Public Shared Function SendMessage(hWnd As IntPtr, Msg As UInteger, wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' The same hWnd and id must be given to UnregisterHotKey to free the key combination.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function RegisterHotKey(hWnd As IntPtr, id As Integer, fsModifiers As Integer, vk As Integer) As Integer
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function UnregisterHotKey(hWnd As IntPtr, id As Integer) As Integer
    End Function

    <DllImport("user32.dll")>
    Public Shared Function FlashWindowEx(ByRef pwfi As FLASHWINFO) As Integer
    End Function

    <DllImport("kernel32.dll")>
    Public Shared Function GetSystemPowerStatus(ByRef lpSystemPowerStatus As SYSTEM_POWER_STATUS) As Boolean
    End Function

    ''' <summary>
    ''' Returns ERROR_SUCCESS on success; the handle it writes is the one to pass to
    ''' PowerUnregisterSuspendResumeNotification.
    ''' </summary>
    <DllImport("powrprof.dll")>
    Public Shared Function PowerRegisterSuspendResumeNotification(Flags As UInteger, ByRef Recipient As DEVICE_NOTIFY_SUBSCRIBE_PARAMETERS, ByRef RegistrationHandle As IntPtr) As UInteger
    End Function

    <DllImport("powrprof.dll")>
    Public Shared Function PowerUnregisterSuspendResumeNotification(RegistrationHandle As IntPtr) As UInteger
    End Function

    <DllImport("user32.dll")>
    Public Shared Function GetLastInputInfo(ByRef plii As LASTINPUTINFO) As Boolean
    End Function

End Class
