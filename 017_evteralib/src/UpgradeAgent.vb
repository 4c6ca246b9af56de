Imports System.IO, System.ComponentModel, System.Net, System.Reflection, System.Text.RegularExpressions
Imports obrenix.lib

''' <summary>
''' Indexes every readable .msi in the upgrades folder by the ProductVersion read from inside the
''' package, so lookups go by version rather than by file name; the constructor fills it straight
''' away.
''' </summary>
Friend Class UpgradeStore
    Inherits Dictionary(Of Version, UpgradeStoreItem)
    Public traceSource As New TraceSource(Me.GetType.Namespace)
    Public Sub New()
        MyBase.new()
        Refresh()
    End Sub
    Public Sub Refresh()
        ' Clearing first makes Refresh a full rescan, so entries whose files were deleted
        ' disappear instead of lingering.
        Clear()
        For Each filename In Directory.GetFiles(MyFolders.Upgrades, "*.msi")
            Try
                Dim item As New UpgradeStoreItem(filename)
                ' Add throws on a duplicate key, so when two packages carry the same version, the
                ' later one enumerated lands in the catch below and is skipped.
                Add(item.Version, item)
            Catch ex As Exception
                ' Checking ShouldTrace first avoids building the exception text when warnings are
                ' switched off; a failure only drops this file and the scan continues.
                If traceSource.Switch.ShouldTrace(TraceEventType.Warning) Then
                    traceSource.TraceEvent(TraceEventType.Warning, 0, "File {0} in the local upgrade store caused an error so it has been ignored. Error was {1}", Path.GetFileName(filename), ex.ToString)
                End If
            End Try

        Next

    End Sub

End Class
''' <summary>
''' Holds one package's path, the MD5 of its bytes and its embedded version, all fixed at
''' construction; construction throws rather than producing a partial item.
''' </summary>
Friend Class UpgradeStoreItem
    Public ReadOnly Property Filename As String
    Public ReadOnly Property Hash As Byte()
    Public ReadOnly Property Version As Version
    Public Sub New(filename As String)
        If String.IsNullOrEmpty(filename) Then
            Throw New ArgumentNullException("filename")
        End If
        ' Check the file is not going to vapourise
        If Not File.Exists(filename) Then
            Throw New FileNotFoundException("File not found", filename)
        End If
        Me.Filename = filename
        ' The hash is taken over the file content, so it equals a release's manifest hash only for
        ' a byte-identical package.
        Me.Hash = MD5Helper.CalculateBytes(filename)
        Me.Version = ExtractVersionFromMSI(filename)
    End Sub


    ''' <summary>
    ''' Opens the MSI read-only through the Windows Installer automation object and reads the
    ''' ProductVersion row of its Property table.
    ''' </summary>
    Private Function ExtractVersionFromMSI(filename As String) As Version
        Dim downloadedVersion As String  ' should become version but its a hack
        Dim wInstaller As WindowsInstaller.Installer = CreateObject("WindowsInstaller.Installer")
        Dim wDatabase As WindowsInstaller.Database = wInstaller.OpenDatabase(filename, WindowsInstaller.MsiOpenDatabaseMode.msiOpenDatabaseModeReadOnly)
        Dim wView As WindowsInstaller.View = Nothing
        Try
            Dim selectionCriteria As String = "SELECT `Value` FROM `Property` WHERE `Property`='ProductVersion'"

            wView = wDatabase.OpenView(selectionCriteria)
            wView.Execute(Nothing)
            ' Fetch returns Nothing when the query matched no row; that case becomes an exception,
            ' so the store skips the package.
            Dim wRecord As WindowsInstaller.Record = wView.Fetch()
            If wRecord Is Nothing Then
                Throw New Exception("ShouldUpgrade: ProductVersion row not found in Property table")
            End If
            ' StringData is 1-based, so field 1 is the single selected Value column.
            downloadedVersion = wRecord.StringData(1)
        Finally
            ' This finally block runs even when the query throws, and the view is closed before
            ' the objects are released, so the MSI file is not left open.
            If wView IsNot Nothing Then wView.Close()
            ' Off Windows the objects are managed stand-ins, which hold nothing to release.
            For Each comObject As Object In {wView, wDatabase, wInstaller}
                If comObject IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(comObject) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(comObject)
            Next
            wDatabase = Nothing
            wInstaller = Nothing
        End Try
        ' Version parsing needs at least major.minor: "2.1.0" gives 2.1.0, while a value such as
        ' "2" throws, which the store treats as an unreadable package.
        Return New Version(downloadedVersion)

    End Function

End Class
''' <summary>
''' Tracks one configured release through the remote, local, installed and obsolete states; Download
''' adds a verified copy to the local store, and TriggerInstall launches msiexec on that stored
''' copy.
''' </summary>
Public Class UpgradeAgent
    Public Enum States
        unavailable 'package is not in the store and is not believe to be in the store
        remote ' The package is known to be available on the site
        local ' The package is in the local upgrade store
        installed ' The pacakge has been installed (presumed because it is the current version) This sets upgrade target exhaused
        obsolete ' The pacakge is older than the version installed on this machine, signals the instance to be removed eventually
    End Enum
    Public traceSource As New TraceSource(Me.GetType.Namespace)
    Private _release As Configuration.release
    Private _status As States
    ''' <summary>
    ''' Field initializers run before the constructor body, so the store has already scanned the
    ''' folder when the constructor calls RefreshStatus.
    ''' </summary>
    Private ReadOnly _store As UpgradeStore = New UpgradeStore

    Public ReadOnly Property Release As Configuration.release
        Get
            Return _release
        End Get
    End Property

    Public ReadOnly Property Status As States
        Get
            Return _status
        End Get
    End Property

    Public Sub New(ByVal toRelease As Configuration.release)
        If toRelease Is Nothing Then Throw New ArgumentNullException("toRelease")
        _release = toRelease
        ' Status is decided here from the running version and the store; after that only Download
        ' changes it.
        RefreshStatus()
        traceSource.TraceEvent(TraceEventType.Verbose, 0, "UpgradeAgent.New: {0} {1} {2}", _release.Filename, _release.Version, _status)
    End Sub
    Public Function Download() As Boolean
        ' Assumption: an upgrade can happen only once in from a freshly PUT image, so assume the manifest image is accurate
        ' over the last.

        Dim filename As String = Path.Combine(MyFolders.Upgrades, _release.Filename)
        Using wc As New WebClient
            ' With BaseAddress set, a relative Source is resolved against the configured download
            ' site.
            wc.BaseAddress = Configuration.global_settings.Fetch.DownloadSiteConfigurationFrom.AbsoluteUri
            Try
                traceSource.TraceEvent(TraceEventType.Information, 0, "UpgradeAgent.Download: {0}", _release.Source)
                ' Only WebException is caught here; other failures from DownloadFile propagate to
                ' the caller.
                wc.DownloadFile(_release.Source, filename)
            Catch wex As WebException
                If traceSource.Switch.ShouldTrace(TraceEventType.Error) Then
                    traceSource.TraceEvent(TraceEventType.Error, 0, "UpgradeAgent.Download: {0}", wex.ToString)
                End If
                _status = States.unavailable
                Return False
            End Try
        End Using
        Dim suspect As UpgradeStoreItem
        Try
            ' Re-reading the downloaded file yields its real hash and embedded version for the
            ' checks below.
            suspect = New UpgradeStoreItem(filename)
        Catch ex As Exception
            If traceSource.Switch.ShouldTrace(TraceEventType.Warning) Then
                traceSource.TraceEvent(TraceEventType.Warning, 0, "UpgradeAgent after download error opening file: {0}", ex.ToString)
            End If
            _status = States.unavailable
            Return False
        End Try
        ' Each failed check marks the release unavailable and returns False; the file stays on
        ' disk but is not added to the store here.
        If Not MD5Helper.AreEqual(_release.Hash, suspect.Hash) Then
            If traceSource.Switch.ShouldTrace(TraceEventType.Warning) Then
                Dim expected As New HexString(_release.Hash)
                Dim found = New HexString(suspect.Hash)
                traceSource.TraceEvent(TraceEventType.Warning, 0, "UpgradeAgent after download hashes do not match: found {0} expecting {1}", found.ToString, expected.ToString)
            End If
            _status = States.unavailable
            Return False
        End If
        ' The MSI's own ProductVersion must equal the manifest version, because the store is keyed
        ' by version and TriggerInstall looks the release up by it.
        If _release.Version <> suspect.Version Then
            If traceSource.Switch.ShouldTrace(TraceEventType.Warning) Then
                traceSource.TraceEvent(TraceEventType.Warning, 0, "UpgradeAgent after download versions do not match: found {0} expecting {1}", suspect.Version, _release.Version)
            End If
            _status = States.unavailable
            Return False
        End If
        If traceSource.Switch.ShouldTrace(TraceEventType.Information) Then
            Dim hash = New HexString(suspect.Hash)
            traceSource.TraceEvent(TraceEventType.Information, 0, "UpgradeAgent downloaded {0}, version={1}, hash={2}", suspect.Filename, suspect.Version, hash.ToString)
        End If
        ' The indexer replaces any existing entry for this version instead of throwing as Add
        ' would.
        _store(suspect.Version) = suspect
        _status = States.local
        Return True
    End Function
    ''' <summary>
    ''' Returns True as soon as msiexec has started; it does not wait for the installation or report
    ''' its outcome.
    ''' </summary>
    Public Function TriggerInstall() As Boolean
        If Not _store.ContainsKey(_release.Version) Then Return False ' Not in local repo
        Dim item = _store(_release.Version)
        Dim arguments As String = Configuration.site_settings.Fetch.UpgradeAgentMsiExecCommandLine
        arguments = Regex.Replace(arguments, "\{msifilename\}", item.Filename, RegexOptions.IgnoreCase)
        ' Environment variables are expanded after substitution, so %NAME% tokens in the
        ' configured line are resolved too.
        arguments = System.Environment.ExpandEnvironmentVariables(arguments)
        Try
            traceSource.TraceEvent(TraceEventType.Information, 0, "UpgradeAgent TriggerInstall {0} {1}", "msiexec.exe", arguments)
            Dim infoMsiexec As ProcessStartInfo = New ProcessStartInfo("msiexec.exe", arguments)
            If Environment.OSVersion.Version.Major >= 6 Then ' Windows Vista or higher
                ' The runas verb is honoured only through the shell, hence UseShellExecute; it
                ' raises the elevation prompt, and declining that prompt surfaces as a
                ' Win32Exception.
                infoMsiexec.Verb = "runas" ' need privs.
                infoMsiexec.UseShellExecute = True
            Else
                ' No need to be admin on earlier than Vista.
            End If
            ' Disposing the Process object only frees its handle; msiexec keeps running.
            Using proc As Process = Process.Start(infoMsiexec)
                traceSource.TraceEvent(TraceEventType.Information, 0, "UpgradeAgent TriggerInstall {0}", proc.Id)
            End Using
        Catch ex As Win32Exception
            If traceSource.Switch.ShouldTrace(TraceEventType.Error) Then
                traceSource.TraceEvent(TraceEventType.Error, 0, "UpgradeAgent TriggerInstall {0}", ex.ToString)
            End If
            Return False
        Catch ex As ObjectDisposedException
            If traceSource.Switch.ShouldTrace(TraceEventType.Error) Then
                traceSource.TraceEvent(TraceEventType.Error, 0, "UpgradeAgent TriggerInstall {0}", ex.ToString)
            End If
            Return False
        Catch ex As FileNotFoundException
            If traceSource.Switch.ShouldTrace(TraceEventType.Error) Then
                traceSource.TraceEvent(TraceEventType.Error, 0, "UpgradeAgent TriggerInstall {0}", ex.ToString)
            End If
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Compares the running 3-part file version with the release. For example, with 2.1.0 running,
    ''' release 2.0.5 is obsolete and 2.1.0 is installed. Release 2.2.0 is remote unless the store
    ''' holds 2.2.0 with the manifest hash, which makes it local.
    ''' </summary>
    Private Sub RefreshStatus()
        If VersionInfo.My3PartFileVersion > _release.Version Then
            _status = States.obsolete
            Return
        ElseIf _release.Version = VersionInfo.My3PartFileVersion Then
            _status = States.installed
            Return
        End If
        ' its not a negative or equal:  so at the moment its remote
        _status = States.remote
        If _store.ContainsKey(_release.Version) Then ' There is a possibly a local copy here...
            Dim suspect As UpgradeStoreItem = _store(_release.Version)
            If MD5Helper.AreEqual(_release.Hash, suspect.Hash) Then
                _status = States.local
            End If
        End If
    End Sub

End Class
