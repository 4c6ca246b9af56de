' Runs as an installer custom action. Install stops a legacy runtime process, prepares data
' folders, reads optional site file, site id and package path parameters, obtains a licence one of
' three ways, compares downloaded site data with a legacy settings file, and grants the Users
' group rights on generated files. Uninstall deletes a registry key tree through MyRegistry and
' then runs the base uninstall. CopyLicence and MigrateLicence log and swallow every error.
' SetupLicence does the same except for an invalid site id, which it throws. Any other exception
' in Install is logged and rethrown.
Imports System.Configuration.Install
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.IO

Imports evtera.lib.Configuration
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports obrenix.lib


''' <summary>
''' RunInstaller(True) lets the installation tooling find and run this class from the assembly.
''' </summary>
<RunInstaller(True)> Public Class MyInstaller
    Inherits System.Configuration.Install.Installer

    ''' <summary>
    ''' Each pair names one setting. The upper-case property name appears only in log messages,
    ''' while the lower-case parameter name is the key looked up in Context.Parameters.
    ''' </summary>
    Private Const SiteFilePropertyName As String = "SITEFILE"
    Private Const SiteFileParameterName As String = "sitefile"
    Private Const SiteIdPropertyName As String = "SITEID"
    Private Const SiteIdParameterName As String = "siteid"
    Private Const MSIFilePropertyName As String = "MSIFILE"
    Private Const MSIFileParameterName As String = "msifile"

    ''' <summary>
    ''' The log is opened when the instance is created and is shared by every method below, so each
    ''' step of a run lands in one file.
    ''' </summary>
    Private _log As InstallationLog = New InstallationLog(Constants.PathToInstallationLog)

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add initialization code after the call to InitializeComponent
    End Sub

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' Reads the file's current ACL, adds one rule and writes the whole ACL back. Existing rules
    ''' stay in place, and running it again for the same identity and rights merges into the
    ''' existing entry rather than replacing the list.
    ''' </summary>
    Private Sub AddFileSecurity(ByVal fileName As String, _
        ByVal identity As IdentityReference, _
        ByVal rights As FileSystemRights, _
        ByVal controlType As AccessControlType)

        ' Mono has no file ACLs; off Windows the data folder is the user's own.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return
        ' Get a FileSecurity object that represents the 
        ' current security settings.
        Dim fSecurity As FileSecurity = _
            File.GetAccessControl(fileName)

        ' Add the FileSystemAccessRule to the security settings. 
        fSecurity.AddAccessRule(New FileSystemAccessRule(identity, _
            rights, _
            controlType))

        ' apply the new security settings 
        File.SetAccessControl(fileName, fSecurity)
    End Sub

    ''' <summary>
    ''' Walks every process with the legacy runtime's name and kills only those launched from the
    ''' expected install path. Failures are handled per process, so one bad process never stops the
    ''' loop.
    ''' </summary>
    Private Sub KillLegacyProcess()
        Dim p As Process
        For Each p In Process.GetProcessesByName("evtera")
            ' Only processes whose main module path contains this folder are killed. ToLower makes
            ' the match case-insensitive, and other processes named evtera are logged and left
            ' running.
            Dim mainModuleFileName As String
            ' Reading MainModule raises Win32Exception when the process cannot be inspected, for
            ' example for lack of access or a 32/64-bit mismatch. Such processes are logged and
            ' skipped.
            Try
                mainModuleFileName = p.MainModule.FileName
            Catch ex As System.ComponentModel.Win32Exception
                _log.WriteLine(String.Format("{0}.KillLegacyProcess: Ignoring process {1} ({2})", Me.GetType.FullName, p.Id, ex.Message))
                Continue For
            End Try
            If Not mainModuleFileName.ToLower.Contains("obrenix-amps\evtera\evtera.exe") Then
                _log.WriteLine(String.Format("{0}.KillLegacyProcess: Ignoring process {1} ({2})", Me.GetType.FullName, p.Id, mainModuleFileName))
                Continue For
            End If
            ' Kill only requests termination and nothing waits for exit. Win32Exception and
            ' InvalidOperationException (for example, the process has already ended) are ignored
            ' without logging.
            Try
                p.Kill()
                _log.WriteLine(String.Format("{0}.KillLegacyProcess: Killed process {1} ({2})", Me.GetType.FullName, p.Id, mainModuleFileName))
            Catch ex As System.ComponentModel.Win32Exception
            Catch ex As InvalidOperationException
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Loads a licence from inputFileName and persists it as the local licence unless the existing
    ''' local one should win. All failures, including an unreadable file, are only logged.
    ''' </summary>
    Private Sub CopyLicence(ByVal inputFileName As String)
        _log.WriteLine(String.Format("{0}.CopyLicence, inputFileName={1}", Me.GetType.FullName, inputFileName))
        Try
            Using stream As IO.FileStream = New IO.FileStream(inputFileName, FileMode.Open, FileAccess.Read)
                Dim sourceLicence As New Licence
                sourceLicence.Load(stream, Licence.ProtectionMeasure.LocalStorage)

                _log.WriteLine(String.Format("{0}.CopyLicence: source: {1}", Me.GetType.FullName, sourceLicence))
                If Licence.Fetch.Exists Then
                    _log.WriteLine(String.Format("{0}.CopyLicence: local: {1}", Me.GetType.FullName, Licence.Fetch))
                    ' The local licence is kept only when both hold: same site id and newer.
                    ' Example: local and source both for site A, local newer, so the method exits
                    ' and nothing is written. Local for site A, source for site B, so the source
                    ' is persisted whatever its age.
                    If Licence.Fetch.SiteId.Equals(sourceLicence.SiteId) _
                    AndAlso Licence.Fetch.NewerThan(sourceLicence) Then
                        _log.WriteLine(String.Format("{0}.CopyLicence: Local licence file already exists and is newer than source", Me.GetType.FullName))
                        Exit Sub
                    End If
                Else
                    _log.WriteLine(String.Format("{0}.CopyLicence: No local licence", Me.GetType.FullName))
                End If
                sourceLicence.Persist()
            End Using
            _log.WriteLine(String.Format("{0}.CopyLicence: Success", Me.GetType.FullName))
        Catch ex As Exception
            _log.WriteLine(String.Format("{0}.CopyLicence: {1}", Me.GetType.FullName, ex))
        End Try
    End Sub

    ''' <summary>
    ''' Builds a licence for the given site id, asks the licence server to complete it, and persists
    ''' the result.
    ''' </summary>
    Private Sub SetupLicence(ByVal strId As String)
        _log.WriteLine(String.Format("{0}.SetupLicence", Me.GetType.FullName))
        ' The validity check sits outside the Try, so an invalid id throws out to Install, which
        ' logs and rethrows it and the install fails.
        If Not SiteId.Valid(strId) Then
            Dim msg As String = String.Format("{0} property invalid, no action taken", SiteIdPropertyName)
            _log.WriteLine(String.Format("{0}.SetupLicence: {1}", Me.GetType.FullName, msg))
            Throw New Exception(msg)
        End If
        Try
            Dim cSiteId As New SiteId(strId)
            Dim newLicence As New Licence
            newLicence.SiteId = cSiteId
            ' A server failure is only logged, and the licence carrying just the SiteId is still
            ' persisted below, so a later run can complete it.
            Try
                Dim server As New LicenceServer
                ' On success the server's licence replaces the local one entirely.
                newLicence = server.FetchLicence(newLicence)
            Catch ex As Exception
                _log.WriteLine(String.Format("{0}.SetupLicence: {1}", Me.GetType.FullName, ex))
            End Try
            newLicence.Persist()
            _log.WriteLine(String.Format("{0}.SetupLicence: Persisted licence: {1}", Me.GetType.FullName, newLicence))
            _log.WriteLine(String.Format("{0}.SetupLicence: Success", Me.GetType.FullName))
        Catch ex As Exception
            _log.WriteLine(String.Format("{0}.SetupLicence: {1}", Me.GetType.FullName, ex))
        End Try
    End Sub

    ''' <summary>
    ''' Fills a missing local licence from the legacy settings file. It never overwrites an existing
    ''' licence and does nothing when there is no legacy file.
    ''' </summary>
    Private Sub MigrateLicence()
        _log.WriteLine(String.Format("{0}.MigrateLicence", Me.GetType.FullName))
        Try
            If Licence.Fetch.Exists Then
                _log.WriteLine(String.Format("{0}.MigrateLicence: Licence file exists, no action required", Me.GetType.FullName))
                Exit Sub
            End If
            If Not LegacyFile.Exists Then
                _log.WriteLine(String.Format("{0}.MigrateLicence: Legacy settings file not found, no action possible", Me.GetType.FullName))
                Exit Sub
            End If
            Dim migratedLicence As New Licence
            Dim legacy_config As New LegacyFile
            legacy_config.MigrateTo(migratedLicence)
            migratedLicence.Persist()
            _log.WriteLine(String.Format("{0}.MigrateLicence: Migrated data: {1}", Me.GetType.FullName, migratedLicence))
        Catch ex As Exception
            _log.WriteLine(String.Format("{0}.MigrateLicence: {1}", Me.GetType.FullName, ex))
        End Try
    End Sub

    ''' <summary>
    ''' The order matters. The licence step must come before the site data check, because that check
    ''' reads the site id from the persisted local licence.
    ''' </summary>
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Install(stateSaver)
        Try
            _log.WriteLine(String.Format("{0}.Install: version={1}", Me.GetType.FullName, VersionInfo.MyFileVersion))

            _log.WriteLine(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location))
            ' Native SQL Server type libraries are loaded from the folder holding this assembly,
            ' which is logged on the line before.
            SqlServerTypes.Utilities.LoadNativeAssemblies(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location))

            'obrenix-support needs to be able to kill the legacy runtime during upgrades
            KillLegacyProcess()

            ' The folder paths are logged before Prepare, so if folder creation fails the intended
            ' locations are still in the log.
            _log.WriteLine(String.Format("{0}.Install: Creating folders ...", Me.GetType.FullName))
            _log.WriteLine(String.Format("{0}.Install: ApplicationData: {1}", Me.GetType.FullName, MyFolders.ApplicationData))
            _log.WriteLine(String.Format("{0}.Install: Upgrades: {1}", Me.GetType.FullName, MyFolders.Upgrades))
            _log.WriteLine(String.Format("{0}.Install: Dumps: {1}", Me.GetType.FullName, MyFolders.Dumps))
            MyFolders.Prepare()
            _log.WriteLine(String.Format("{0}.Install: Folders created", Me.GetType.FullName))

            Dim SiteFileFromCmdLine As String = Nothing

            If Context.Parameters.ContainsKey(SiteFileParameterName) Then
                SiteFileFromCmdLine = Context.Parameters(SiteFileParameterName)
                ' Spaces and pipe characters are stripped from both ends of the value.
                SiteFileFromCmdLine = SiteFileFromCmdLine.Trim(New Char() {" "c, "|"c})
                ' A lone leading backslash is doubled so the value reads as a UNC path. Example:
                ' "\srv\share\site.xml" becomes "\\srv\share\site.xml". A value already starting
                ' with "\\" is left as it is.
                If SiteFileFromCmdLine.StartsWith("\") AndAlso Not SiteFileFromCmdLine.StartsWith("\\") Then
                    SiteFileFromCmdLine = "\" & SiteFileFromCmdLine
                End If
            End If
            _log.WriteLine(String.Format("{0}.Install: {1} property={2}", Me.GetType.FullName, SiteFilePropertyName, SiteFileFromCmdLine))
            ' A value that trims to empty, such as "|", is treated the same as no parameter.
            If String.IsNullOrEmpty(SiteFileFromCmdLine) Then
                _log.WriteLine(String.Format("{0}.Install: {1} property not supplied, no action taken", Me.GetType.FullName, SiteFilePropertyName))
            Else
                Try
                    Dim firstTime_settings As Configuration.global_settings = global_settings.Fetch
                    ' New Uri throws on a string it cannot parse as an absolute URI. The Catch
                    ' below logs this, and the install carries on without the site file setting.
                    firstTime_settings.DownloadSiteConfigurationFrom = New Uri(SiteFileFromCmdLine)
                    firstTime_settings.Persist()
                    _log.WriteLine(String.Format("{0}.Install: updated {1}", Me.GetType.FullName, firstTime_settings.FullPath))
                    firstTime_settings = Nothing
                Catch ex As Exception
                    _log.WriteLine(String.Format("{0}.Install: {1}", Me.GetType.FullName, ex))
                End Try
            End If

            'read SITEID="10001"
            Dim SiteIdFromCmdLine As String = Nothing
            ' Unlike the site file and package path, the site id is used exactly as supplied, with
            ' no trimming.
            If Context.Parameters.ContainsKey(SiteIdParameterName) Then
                SiteIdFromCmdLine = Context.Parameters(SiteIdParameterName)
                _log.WriteLine(String.Format("{0}.Install: {1} property={2}", Me.GetType.FullName, SiteIdPropertyName, SiteIdFromCmdLine))
            Else
                _log.WriteLine(String.Format("{0}.Install: {1} property not supplied", Me.GetType.FullName, SiteIdPropertyName))
            End If

            'read MSIFILE, the path of the setup package
            Dim MsiFileFromCmdLine As String = Nothing
            ' Same trimming and UNC correction as the site file parameter.
            If Context.Parameters.ContainsKey(MSIFileParameterName) Then
                MsiFileFromCmdLine = Context.Parameters(MSIFileParameterName)
                MsiFileFromCmdLine = MsiFileFromCmdLine.Trim(New Char() {" "c, "|"c})
                If MsiFileFromCmdLine.StartsWith("\") AndAlso Not MsiFileFromCmdLine.StartsWith("\\") Then
                    MsiFileFromCmdLine = "\" & MsiFileFromCmdLine
                End If
                _log.WriteLine(String.Format("{0}.Install: {1} property={2}", Me.GetType.FullName, MSIFilePropertyName, MsiFileFromCmdLine))
            Else
                _log.WriteLine(String.Format("{0}.Install: {1} property not supplied", Me.GetType.FullName, MSIFilePropertyName))
            End If

            ' Licence source priority: a supplied site id wins. Otherwise a licence.dat beside the
            ' package is copied. Otherwise the legacy settings file is migrated.
            If String.IsNullOrEmpty(SiteIdFromCmdLine) Then
                Dim candidateLicenceFileName As String = Nothing
                If Not String.IsNullOrEmpty(MsiFileFromCmdLine) Then
                    ' Example: msifile "\\srv\share\setup.msi" gives "\\srv\share\licence.dat".
                    candidateLicenceFileName = IO.Path.Combine(IO.Path.GetDirectoryName(MsiFileFromCmdLine), "licence.dat")
                    _log.WriteLine(String.Format("{0}.Install: Searching for licence file {1}", Me.GetType.FullName, candidateLicenceFileName))
                End If
                If Not String.IsNullOrEmpty(candidateLicenceFileName) AndAlso IO.File.Exists(candidateLicenceFileName) Then
                    _log.WriteLine(String.Format("{0}.Install: Found licence.dat", Me.GetType.FullName))
                    CopyLicence(candidateLicenceFileName)
                Else
                    _log.WriteLine(String.Format("{0}.Install: licence.dat not found", Me.GetType.FullName))
                    MigrateLicence()
                End If
            Else
                SetupLicence(SiteIdFromCmdLine)
            End If

            ' Site data is compared only when a legacy settings file exists and no site settings
            ' file does yet, which is the first upgrade from a legacy install.
            If Not LegacyFile.Exists Then
                _log.WriteLine(String.Format("{0}.Install: Not necessary to check site data: {1} not found", Me.GetType.FullName, LegacyFile.FullPath))
            ElseIf site_settings.Fetch.Exists Then
                _log.WriteLine(String.Format("{0}.Install: Not necessary to check site data: {1} already exists", Me.GetType.FullName, site_settings.Fetch.FullPath))
            Else
                Dim localSiteId As SiteId = Licence.Fetch.SiteId
                ' An empty site id means none of the licence paths produced one, so there is
                ' nothing to download.
                If localSiteId.Equals(SiteId.Empty) Then
                    _log.WriteLine(String.Format("{0}.Install: Not possible to check site data: SiteId not known yet", Me.GetType.FullName))
                Else
                    Dim server As New SiteConfigurationServer(DateTime.MinValue)
                    _log.WriteLine(String.Format("{0}.Install: Downloading site data from {1}", Me.GetType.FullName, server.URI))
                    Dim serverSays As site_settings = Nothing
                    Try
                        ' A missing site file on the server is turned into empty settings so the
                        ' legacy comparison still runs. Any other error leaves serverSays as
                        ' Nothing, and the check is skipped.
                        serverSays = site_settings.FromXML(server.Data)
                    Catch ex As SiteConfigurationFileNotFoundException
                        serverSays = New site_settings
                    Catch ex As Exception
                        _log.WriteLine(String.Format("{0}.Install: Error downloading site data: {1}", Me.GetType.FullName, ex))
                    End Try
                    If serverSays IsNot Nothing Then
                        _log.WriteLine(String.Format("{0}.Install: Checking site data is compatible with {1} ...", Me.GetType.FullName, "config.ini"))
                        Dim benefit_of_legacy_config As New LegacyFile
                        ' Migrating into the downloaded settings serves only to collect warnings.
                        ' serverSays is not persisted here.
                        benefit_of_legacy_config.MigrateTo(serverSays)
                        If benefit_of_legacy_config.MigrationWarnings.Length > 0 Then
                            _log.WriteLine(String.Format("{0}.Install: Warnings logged during migration", Me.GetType.FullName))
                            Try
                                ' FileMode.Create replaces any migration log from an earlier run.
                                Using stream As FileStream = New FileStream(Constants.PathToMigrationLog, FileMode.Create, FileAccess.Write, FileShare.None)
                                    Using writer As StreamWriter = New StreamWriter(stream)
                                        writer.WriteLine("Upgrading site {0}, v{1} to v{2}", Licence.Fetch.SiteId.ToString, benefit_of_legacy_config.ClientVer, VersionInfo.MyFileVersion.ToString)
                                        writer.WriteLine("Date: {0}", Now())
                                        writer.WriteLine("Computer: {0} on {1}", My.Computer.Name, MyNetwork.GetInstance.IPAddress)
                                        writer.WriteLine()
                                        writer.Write(benefit_of_legacy_config.MigrationWarnings.ToString)
                                    End Using
                                End Using
                            Catch ex As Exception
                                _log.WriteLine(String.Format("{0}.Install: Error saving migration warnings: {1}", Me.GetType.FullName, ex))
                            End Try
                        Else
                            _log.WriteLine(String.Format("{0}.Install: No warnings logged during migration", Me.GetType.FullName))
                        End If
                    End If
                End If
            End If

            ' This check is separate from the block above, so a migration log left by an earlier
            ' install also gets the Users grant.
            If File.Exists(Constants.PathToMigrationLog) Then
                _log.WriteLine(String.Format("{0}.Install: Granting FileSystemRights.Modify on {1} ...", Me.GetType.FullName, Constants.PathToMigrationLog))
                AddFileSecurity(Constants.PathToMigrationLog, WellKnownSID.Users, FileSystemRights.Modify, AccessControlType.Allow)
                _log.WriteLine(String.Format("{0}.Install: Granted FileSystemRights.Modify on {1}", Me.GetType.FullName, Constants.PathToMigrationLog))
            End If

            ' Station settings are created only when absent, so upgrades keep the existing device
            ' id and only a first install allocates a new one.
            With station_settings.Fetch
                _log.WriteLine(String.Format("{0}.Install: Granting FileSystemRights.Write on {1} ...", Me.GetType.FullName, .FullPath))
                If Not .Exists Then
                    .RegenDeviceId()
                    .Persist()
                    _log.WriteLine(String.Format("{0}.Install: Created {1}", Me.GetType.FullName, .FullPath))
                    _log.WriteLine(String.Format("{0}.Install: Allocated deviceId={1}", Me.GetType.FullName, .DeviceId))
                End If

                ' The Write grant runs on every install, not just when the file is created.
                AddFileSecurity(.FullPath, WellKnownSID.Users, FileSystemRights.Write, AccessControlType.Allow)
                _log.WriteLine(String.Format("{0}.Install: Granted FileSystemRights.Write on {1}", Me.GetType.FullName, .FullPath))
            End With

            _log.WriteLine(String.Format("{0}.Install: Success", Me.GetType.FullName))
        Catch ex As Exception
            _log.WriteLine(String.Format("{0}.Install: Unhandled exception: {1}", Me.GetType.FullName, ex))
            ' Rethrowing lets the installer framework treat the install as failed after the error
            ' has been logged.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' There is no error handling here, so a failure while removing registry keys stops the base
    ''' uninstall from running.
    ''' </summary>
    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        _log.WriteLine(String.Format("{0}.Uninstall: version={1}", Me.GetType.FullName, VersionInfo.MyFileVersion))
        _log.WriteLine(String.Format("{0}.Uninstall: Removing registry keys...", Me.GetType.FullName))
        MyRegistry.Uninstall()
        _log.WriteLine(String.Format("{0}.Uninstall: Registry keys removed", Me.GetType.FullName))
        MyBase.Uninstall(savedState)
    End Sub

End Class

''' <summary>
''' Holds only the registry cleanup used by Uninstall.
''' </summary>
<Obsolete("A leftover from yesteryear.  Just the Uninstall method remains to support tidy up from evtera.lib's custom uninstaller", False)>
Public Class MyRegistry
    Private Const ProductKeyName As String = "SOFTWARE\Obrenix-Amps\EVTERA3"

    Public Shared Sub Uninstall()
        Dim regKey As RegistryKey = Nothing

        ' The product key lives under HKEY_LOCAL_MACHINE.
        regKey = Registry.LocalMachine
        Try
            ' DeleteSubKeyTree throws ArgumentException when the key does not exist. It is ignored
            ' so that uninstalling a machine without the key still succeeds.
            regKey.DeleteSubKeyTree(ProductKeyName)
        Catch ex As ArgumentException
        End Try
    End Sub
End Class
