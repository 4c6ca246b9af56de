' Writes per-process Internet Explorer feature-control values into the current user's registry,
' and reports a browser-emulation number derived from the installed IE version. Set builds a key
' under FeatureControl named by the feature, creating it if missing, and stores the value as a
' DWORD named after the running executable, held in _appName. BrowserEmulationMode is shared and
' only reads the local machine hive, so it needs no instance. The constants supply feature names
' to pass to Set.
Imports System.IO
Imports Microsoft.Win32

Public Class BrowserFeatures
    ''' <summary>
    ''' Applies a feature-control keyword within the windows registry for the current application.
    ''' See https://msdn.microsoft.com/en-us/library/ee330720(v=vs.85).aspx for a full list of
    ''' available features.
    ''' </summary>
    ''' <param name="value">Permitted values are usually 0 (false) and 1 (true), but other values are noted in the official Microsoft documentation.</param>
    ''' <see cref="https://msdn.microsoft.com/en-us/library/ee330720/"/>
    Public Sub [Set](featureName As String, value As Integer)
        ' An empty name is rejected as well as null, so the value always lands under a named
        ' feature subkey.
        If String.IsNullOrEmpty(featureName) Then Throw New ArgumentNullException("featureName")

        Dim regKeyPath As String = "Software\Microsoft\Internet Explorer\Main\FeatureControl\" + featureName
        Using hkcu As RegistryKey = Registry.CurrentUser
            ' CreateSubKey opens the key or creates it along with any missing parents, so Set also
            ' works on a first run; write access is needed for SetValue.
            Using featureKey As RegistryKey = hkcu.CreateSubKey(regKeyPath, RegistryKeyPermissionCheck.ReadWriteSubTree)
                ' The value name is only the executable's file name, such as "app.exe", so the
                ' setting applies to any copy of that executable whatever its folder.
                featureKey.SetValue(_appName, value, RegistryValueKind.DWord)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Taken from the hosting process's main module, not from this library's own file.
    ''' </summary>
    Private _appName As String = Path.GetFileName(Diagnostics.Process.GetCurrentProcess.MainModule.FileName)

    'https://msdn.microsoft.com/en-us/library/ee330720(v=vs.85).aspx

    Public Const FEATURE_BROWSER_EMULATION As String = "FEATURE_BROWSER_EMULATION"
    Public Const FEATURE_AJAX_CONNECTIONEVENTS As String = "FEATURE_AJAX_CONNECTIONEVENTS"
    Public Const FEATURE_ENABLE_CLIPCHILDREN_OPTIMIZATION As String = "FEATURE_ENABLE_CLIPCHILDREN_OPTIMIZATION"
    Public Const FEATURE_MANAGE_SCRIPT_CIRCULAR_REFS As String = "FEATURE_MANAGE_SCRIPT_CIRCULAR_REFS"
    Public Const FEATURE_DOMSTORAGE As String = "FEATURE_DOMSTORAGE"
    Public Const FEATURE_GPU_RENDERING As String = "FEATURE_GPU_RENDERING"
    Public Const FEATURE_IVIEWOBJECTDRAW_DMLT9_WITH_GDI As String = "FEATURE_IVIEWOBJECTDRAW_DMLT9_WITH_GDI"
    Public Const FEATURE_DISABLE_LEGACY_COMPRESSION As String = "FEATURE_DISABLE_LEGACY_COMPRESSION"
    Public Const FEATURE_LOCALMACHINE_LOCKDOWN As String = "FEATURE_LOCALMACHINE_LOCKDOWN"
    Public Const FEATURE_BLOCK_LMZ_OBJECT As String = "FEATURE_BLOCK_LMZ_OBJECT"
    Public Const FEATURE_BLOCK_LMZ_SCRIPT As String = "FEATURE_BLOCK_LMZ_SCRIPT"
    Public Const FEATURE_DISABLE_NAVIGATION_SOUNDS As String = "FEATURE_DISABLE_NAVIGATION_SOUNDS"
    Public Const FEATURE_SCRIPTURL_MITIGATION As String = "FEATURE_SCRIPTURL_MITIGATION"
    Public Const FEATURE_SPELLCHECKING As String = "FEATURE_SPELLCHECKING"
    Public Const FEATURE_STATUS_BAR_THROTTLING As String = "FEATURE_STATUS_BAR_THROTTLING"
    Public Const FEATURE_TABBED_BROWSING As String = "FEATURE_TABBED_BROWSING"
    Public Const FEATURE_VALIDATE_NAVIGATE_URL As String = "FEATURE_VALIDATE_NAVIGATE_URL"
    Public Const FEATURE_WEBOC_DOCUMENT_ZOOM As String = "FEATURE_WEBOC_DOCUMENT_ZOOM"
    Public Const FEATURE_WEBOC_POPUPMANAGEMENT As String = "FEATURE_WEBOC_POPUPMANAGEMENT"
    Public Const FEATURE_WEBOC_MOVESIZECHILD As String = "FEATURE_WEBOC_MOVESIZECHILD"
    Public Const FEATURE_ADDON_MANAGEMENT As String = "FEATURE_ADDON_MANAGEMENT"
    Public Const FEATURE_WEBSOCKET As String = "FEATURE_WEBSOCKET"
    Public Const FEATURE_WINDOW_RESTRICTIONS As String = "FEATURE_WINDOW_RESTRICTIONS"
    Public Const FEATURE_XMLHTTP As String = "FEATURE_XMLHTTP"

    Public Shared Function BrowserEmulationMode() As Integer
        Dim ret As Integer = 7

        Using hklmKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Internet Explorer", RegistryKeyPermissionCheck.ReadSubTree, System.Security.AccessControl.RegistryRights.QueryValues)
            ' svcVersion is tried first and Version second; if neither exists, an exception is
            ' thrown.
            Dim ver As String = CStr(hklmKey.GetValue("svcVersion"))
            If (ver Is Nothing) Then
                ver = CStr(hklmKey.GetValue("Version"))
                If (ver Is Nothing) Then Throw New Exception("Microsoft Internet Explorer is required!")
            End If

            ' Only the part before the first dot counts, so "11.0.9600" gives 11; if parsing
            ' fails, TryParse sets ret to 0.
            Integer.TryParse(ver.Split(".")(0), ret)
        End Using

        ' Majors 7 to 10 map to themselves times 1000, so 9 gives 9000; any other value, including
        ' 11, higher majors or 0, gives 11000.
        Select Case ret
            Case 7
                Return 7000
            Case 8
                Return 8000
            Case 9
                Return 9000
            Case 10
                Return 10000
            Case Else
                Return 11000
        End Select
    End Function
End Class
