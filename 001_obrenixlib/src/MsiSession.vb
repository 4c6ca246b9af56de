' Wraps a Windows Installer session handle passed as a decimal string. The constructor reads the
' CustomActionData property, logs it and splits it on "|". The first part becomes CustomActionData
' and the source of Arguments, and the last part becomes MethodName. GetProperty, SetProperty and
' Log all work through the stored handle, and Log prefixes each message with MethodName.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports Microsoft.Win32.SafeHandles
Imports obrenix.lib.WinAPI

Public Class MsiSession

    ''' <summary>
    ''' Message types for MsiProcessMessage; each occupies the high byte of the message value.
    ''' </summary>
    Enum InstallMessageType As Integer
        FATALEXIT = &H0
        [ERROR] = &H1000000
        WARNING = &H2000000
        USER = &H3000000
        [INFO] = &H4000000
        FILESINUSE = &H5000000
        RESOLVESOURCE = &H6000000
        OUTOFDISKSPACE = &H7000000
        ACTIONSTART = &H8000000
        ACTIONDATA = &H9000000
        PROGRESS = &HA000000
        COMMONDATA = &HB000000
        [INITIALIZE] = &HC000000
        [TERMINATE] = &HD000000
        SHOWDIALOG = &HE000000
    End Enum 'enum _INSTALLMESSAGE


    ''' <summary>
    ''' Set once in the constructor and read-only afterwards.
    ''' </summary>
    Private _handle As IntPtr
    Private _methodName As String
    Private _customActionData As String
    Private _arguments As String()

    Public ReadOnly Property Handle As IntPtr
        Get
            Return _handle
        End Get
    End Property

    Public ReadOnly Property MethodName As String
        Get
            Return _methodName
        End Get
    End Property

    Public ReadOnly Property CustomActionData As String
        Get
            Return _customActionData
        End Get
    End Property

    Public ReadOnly Property Arguments As String()
        Get
            Return _arguments
        End Get
    End Property

    Public ReadOnly Property LanguageId As UInt16
        Get
            ' Queried from the installer on every read, not cached.
            Return MsiGetLanguage(_handle)
        End Get
    End Property

    Public Sub New(ByVal aMsiHandle As String)

        If String.IsNullOrEmpty(aMsiHandle) Then
            Throw New ArgumentNullException("aMsiHandle")
        End If

        Dim value As Int32 = 0
        If Not Int32.TryParse(aMsiHandle, value) Then
            Throw New ArgumentException("Invalid Msi handle")
        End If

        _handle = New IntPtr(value)

        'log the value of CustomActionData to the log file
        Dim rawActionData As String = GetProperty("CustomActionData")

        ' Runs before _methodName is assigned, so the [1] field of this log line is Nothing.
        Log(String.Format("MsiSession handle={0}, Property CustomActionData={1}", aMsiHandle, rawActionData))

        ' With no "|", First and Last both give the whole string; "a b|Foo" gives CustomActionData
        ' "a b" and MethodName "Foo".
        _customActionData = rawActionData.Split({"|"}, StringSplitOptions.None).First

        _arguments = StringHelper.ParseLikeACommandLine(_customActionData)

        _methodName = rawActionData.Split({"|"}, StringSplitOptions.None).Last
    End Sub

    Public Function GetProperty(ByVal propertyName As String) As String
        Dim value As New StringBuilder()
        Dim length As Int32 = 0

        ' The first call, with a zero-length buffer, expects ERROR_MORE_DATA and relies on length
        ' coming back as the needed size without the terminator.
        Dim ret As Int32 = MsiGetProperty(_handle, propertyName, value, length)

        If ret = ERROR_MORE_DATA Then
            'grow buffer
            If length > value.Capacity Then
                ' The second call then passes length + 1 to leave room for the terminating null,
                ' e.g. 7 for the 6-character "C:\App".
                value.Capacity = length
            End If

            'get property
            ret = MsiGetProperty(_handle, propertyName, value, length + 1)

            If ret = ERROR_SUCCESS Then
                'success!
                Return value.ToString()
            End If
        End If

        ' Any other first result, or a failed second call, ends here with that error code.
        Throw New Win32Exception(ret)
    End Function

    Public Sub SetProperty(ByVal propertyName As String, ByVal value As String)
        Dim ret As Int32 = MsiSetProperty(_handle, propertyName, value)
        If ret <> ERROR_SUCCESS Then
            Throw New Win32Exception(ret)
        End If
    End Sub

    Public Sub Log(ByVal message As String)
        Dim ret As Int32
        ' Field 0 holds the template "[1]: [2]", so the logged text reads as method name, colon,
        ' message.
        Dim hRecord As IntPtr = MsiCreateRecord(2)
        Try
            ret = MsiRecordSetString(hRecord, 0, "[1]: [2]")
            ret = MsiRecordSetString(hRecord, 1, _methodName)
            ret = MsiRecordSetString(hRecord, 2, message)
            ret = MsiProcessMessage(_handle, CUInt(InstallMessageType.INFO), hRecord)
        Finally
            ' The record handle is closed in Finally even if posting the message throws.
            ret = MsiCloseHandle(hRecord)

        End Try
    End Sub

End Class
