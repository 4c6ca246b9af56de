' Main window of the program's floating button: it sets its opacity by focus, starts the
' background work that runs beside it, and handles the menu commands. The commands mostly open a
' dialog and then pass the result to the Hub through _IPMClient, which may be Nothing, so each
' send uses ?. and a missing reply counts as failure. After a change, each command rebuilds the
' custom-alert menu and the appearance from the current location and settings. A change to the
' site settings file starts a delayed restart, and an environment variable carries that fact into
' the restarted process. StartTimersAndWatchers needs the designer-created timers and watcher to
' exist first.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Net.NetworkInformation
Imports evtera.control.lib
Imports evtera.lib
Imports evtera.lib.IPM
Imports evtera.lib.Configuration.My
Imports evtera.lib.Network
Imports System.Security.Cryptography
Imports obrenix.lib
Imports evtera.lib.LocationSense

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base Form dispose run even if disposing the component container
        ' throws; the container is only disposed on the explicit path, where disposing is True.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to these objects' events; assigning a new
    ''' object to such a field moves the handlers to it.
    ''' </summary>
    Friend WithEvents CheckForUpgradesTimer As System.Windows.Forms.Timer
    Friend WithEvents InstallUpgradeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ActivateLicenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshLicenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisplayNotificationsAtStartupTimer As System.Windows.Forms.Timer
    Friend WithEvents FindInExplorerToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ApplicationDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UserDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InstalledPathToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReturnToTopTimer As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents PinMasterToolStripMenuItem As ToolStripMenuItem

    Friend WithEvents SiteSettingsFileWatcher As IO.FileSystemWatcher
    Friend WithEvents CustomAlertsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RefreshSiteConfigurationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VisitMyDotEVTERADotComToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Friend WithEvents ApplicationLogsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UserLogsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AppearanceToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NotificationAreaAndDesktopToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NotificationAreaOnlyToolStripMenuItem As ToolStripMenuItem

    ''' <summary>
    ''' A percentage: 100 / 100 gives an Opacity of 1.0, fully opaque while the form has the focus.
    ''' </summary>
    Private Const TransparencyWhenFocussed As Integer = 100
    Private _myTraceSource As System.Diagnostics.TraceSource
    Private _lock As obrenix.lib.ReaderWriterLockExt
    Private _haveFocus As Boolean
    Private _initialWindowPosition As Drawing.Rectangle
    Private _stationId As PhysicalAddress

    ''' <summary>
    ''' Because these are WithEvents, their handlers attach as soon as an object is assigned, for
    ''' example _locationSensor in StartLocationSensing.
    ''' </summary>
    Private WithEvents _escalator As Escalator
    Private _localEmergency As Emergency
    Private _remoteEmergencies As EmergencyList
    Private _screensaverHasBeenActivated As Boolean
    Private WithEvents _globalHotkey As evtera.control.lib.Hotkey
    Private WithEvents _hotkeyMonitor As evtera.control.lib.HotKeyMonitor

    Private WithEvents _UXPSynchronisation As UXPSynchronisation
    Private WithEvents _cadenceBoost As Boost
    ''' <summary>
    ''' A threading timer, so its callback runs on a pool thread rather than the UI thread; keeping
    ''' it in a field keeps it from being collected and stopped.
    ''' </summary>
    Private ReportUserActivityTimer As Threading.Timer


    Private WithEvents _CrossAppSettings As evtera.lib.Configuration.shared_user_settings
    Private siteSettings As evtera.lib.Configuration.site_settings
    Private _phoneHomeTimer As Threading.Timer


    Private WithEvents _locationSensor As SensorArray
    Private WithEvents _locationController As evtera.control.lib.LocationController

    Private _currentlySelectedCustomAlert As evtera.lib.Configuration.custom_alert
    ''' <summary>
    ''' Percentage from 0 to 100, divided by 100 for Opacity, so 60 gives 0.6.
    ''' </summary>
    Private _TransparencyWhenOutOfFocus As Integer
    Private _notificationQueue As Generic.Queue(Of NotificationMessage)
    Private _serviceStatus As ServiceStatus
    ''' <summary>
    ''' Nothing until the site file first changes; after that, its presence marks a restart as
    ''' pending, so later file events are ignored.
    ''' </summary>
    Private _quitAndRestartTimer As Threading.Timer

    Private _IPMClient As IPMClient
    Private _IPMServer As IPMServer
    Private _sessionLocked As Boolean
    Private _stayHidden As Boolean

#Region "Menus, forms and timers"

    ''' <summary>
    ''' Set by SettingsForm as its slider moves; the button takes it whenever it loses the focus.
    ''' </summary>
    Public Property TransparencyWhenOutOfFocus As Integer
        Get
            Return _TransparencyWhenOutOfFocus
        End Get
        Set(value As Integer)
            _TransparencyWhenOutOfFocus = value
            ' Applied at once only while unfocused; while focused the new value waits for the next
            ' Deactivate. For example, 40 set while unfocused gives Opacity 0.4.
            If Not _haveFocus Then Opacity = value / 100
        End Set
    End Property

    Private Sub MainForm_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        _haveFocus = True
        Opacity = TransparencyWhenFocussed / 100
    End Sub

    Private Sub MainForm_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        _haveFocus = False
        ' Uses the field directly, which holds whatever value the property last received.
        Opacity = _TransparencyWhenOutOfFocus / 100
    End Sub

    Private Shared Function IsAdministrator() As Boolean
        ' Asks whether the current Windows identity is in the built-in Administrators role; the
        ' upgrade commands and the context menu use this check.
        Return New Security.Principal.WindowsPrincipal(Security.Principal.WindowsIdentity.GetCurrent()).IsInRole(Security.Principal.WindowsBuiltInRole.Administrator)
    End Function

    ''' <summary>
    ''' Starts what runs beside the button: transparency, return-to-top, the user-activity report,
    ''' the upgrade check, the site-settings file watch and location sensing.
    ''' </summary>
    Private Sub StartTimersAndWatchers()
        ' Fetched once so that the intervals and the watched path all come from the same snapshot.
        Dim theSiteSettings = evtera.lib.Configuration.site_settings.Fetch
        ' Goes through the property rather than the field so the opacity changes at once if the
        ' form is unfocused.
        TransparencyWhenOutOfFocus = ralrobex.Configuration.user_settings.Fetch.Transparency
        ReturnToTopTimer.Interval = 1000
        ReturnToTopTimer.Enabled = True
        ' Due time 0 sends the first report immediately; the timer takes the configured period as
        ' milliseconds.
        ReportUserActivityTimer = New Threading.Timer(AddressOf ReportUserActivity, Nothing, 0, theSiteSettings.PeriodBetweenChecksForUserActivity)
        ' Seconds are clamped to Integer.MaxValue \ 1000 = 2147483 before multiplying, so the
        ' product fits an Integer: 86400 s gives 86,400,000 ms, while 3,000,000 s is cut to
        ' 2,147,483,000 ms.
        CheckForUpgradesTimer.Interval = Math.Min(theSiteSettings.SecsBetweenCheckForUpgrade, Integer.MaxValue \ 1000) * 1000
        CheckForUpgradesTimer.Enabled = True
        ' Off while its folder and file change: Mono keeps watching the first filter otherwise.
        SiteSettingsFileWatcher.EnableRaisingEvents = False
        ' The watcher watches the folder and filters on the exact file name, so only that file
        ' raises events.
        SiteSettingsFileWatcher.Path = Path.GetDirectoryName(theSiteSettings.FullPath)
        SiteSettingsFileWatcher.Filter = Path.GetFileName(theSiteSettings.FullPath)
        SiteSettingsFileWatcher.EnableRaisingEvents = True
        ' QuitAndRestart sets this variable before Application.Restart, and the new process
        ' inherits it; clearing it means a later restart for another reason is not reported as a
        ' site-file restart.
        If Environment.GetEnvironmentVariable(RESTARTED_VARIABLE) IsNot Nothing Then
            Environment.SetEnvironmentVariable(RESTARTED_VARIABLE, Nothing)
            QueueNotification(NotificationMessage.RestartedBecauseSiteFileChanged())
        End If
        ' Runs last, after the timers and the watcher are running.
        StartLocationSensing()
    End Sub

    ''' <summary>
    ''' The site's location_sense sensors gather evidence that the computer has moved; at the
    ''' burden of proof the location is suggested (_locationSensor_BurdenOfProofReached).
    ''' </summary>
    Private Sub StartLocationSensing()
        Dim theSense = evtera.lib.Configuration.site_settings.Fetch.LocationSense
        ' With no sensors, _locationSensor stays Nothing and no location suggestions ever arise.
        If theSense.Sensors.Count = 0 Then Return
        _locationSensor = New SensorArray With {.BurdenOfProofThreshold = CInt(theSense.BurdenOfProof)}
        ' The sensor array is in the WithEvents field before Start, so its handlers are attached
        ' before any sensor can report.
        _locationSensor.Start(SensorFactory.FromConfiguration(theSense.Sensors))
    End Sub

    ''' <summary>
    ''' Runs on a pool thread: tells the Hub how long this session has been idle.
    ''' </summary>
    Private Sub ReportUserActivity(state As Object)
        ' GetLastInputInfo requires cbSize to hold the structure's size before the call.
        Dim lastInput As New WinAPI.LASTINPUTINFO With {.cbSize = Runtime.InteropServices.Marshal.SizeOf(GetType(WinAPI.LASTINPUTINFO))}
        ' dwTime is the tick count at the last input, so idle = (now - then) \ 1000 whole seconds;
        ' TickCount 125400 and dwTime 60000 give 65. A failed call reports 0, and a negative
        ' difference is clamped to 0.
        Dim idleSecs = If(WinAPI.GetLastInputInfo(lastInput), Math.Max(0, (Environment.TickCount - lastInput.dwTime) \ 1000), 0)
        ' Sends nothing when there is no client; since this runs on a pool thread, it touches no
        ' controls.
        _IPMClient?.Send(IPM.Message.LastUserActivity.Prepare(idleSecs))
    End Sub

    Private Sub CheckForUpgradesTimer_Tick(sender As Object, e As EventArgs) Handles CheckForUpgradesTimer.Tick
        Dim theRelease = evtera.lib.Configuration.site_settings.Fetch.LatestRelease
        ' Without a published release, nothing happens and the timer stays on for the next tick.
        If theRelease Is Nothing Then Return
        Dim theAgent As New UpgradeAgent(theRelease)
        ' A release still remote is downloaded in this tick; the code goes on only if the status
        ' then reads local, and otherwise the next tick tries again.
        If theAgent.Status = UpgradeAgent.States.remote Then theAgent.Download()
        If theAgent.Status <> UpgradeAgent.States.local Then Return
        ' Stopping the timer queues the ready notification only once per run; from then on the
        ' now-visible menu item is the way to install.
        CheckForUpgradesTimer.Enabled = False
        InstallUpgradeToolStripMenuItem.Visible = True
        ' A non-administrator is told that an administrator must do the install.
        QueueNotification(If(IsAdministrator(), NotificationMessage.UpgradeReadyToInstall(), NotificationMessage.UpgradeReadyForAdministratorToInstall()))
    End Sub

    Private Sub InstallUpgradeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InstallUpgradeToolStripMenuItem.Click
        ' Checked again on click because the menu item is visible to every user once an upgrade is
        ' ready.
        If Not IsAdministrator() Then
            MessageBox.Show(Me, My.Resources.localisable.MainForm_OnlyAdminsCanUpgrade_Message_Text,
                            My.Resources.localisable.MainForm_OnlyAdminsCanUpgrade_Message_Caption,
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim theRelease = evtera.lib.Configuration.site_settings.Fetch.LatestRelease
        ' The release is fetched again at click time; Call New … invokes TriggerInstall on a new
        ' agent without keeping it.
        If theRelease IsNot Nothing Then Call New UpgradeAgent(theRelease).TriggerInstall()
    End Sub

    Private Const RESTARTED_VARIABLE As String = "RALROBEX_RESTARTED_BECAUSE_SITE_FILE_CHANGED"

    ''' <summary>
    ''' The site settings file changed: restart once the writes have settled, so that every part
    ''' of the program reads the new settings.
    ''' </summary>
    Private Sub SiteSettingsFileWatcher_Changed(sender As Object, e As FileSystemEventArgs) Handles SiteSettingsFileWatcher.Changed, SiteSettingsFileWatcher.Created, SiteSettingsFileWatcher.Renamed
        ' Changed, Created and Renamed all arrive here, and one save can raise several of them;
        ' only the first creates the timer.
        If _quitAndRestartTimer IsNot Nothing Then Return
        ' One-shot timer: due in 2000 ms, period Infinite. Its pool-thread callback uses
        ' BeginInvoke so that QuitAndRestart runs on the UI thread.
        _quitAndRestartTimer = New Threading.Timer(Sub(state) BeginInvoke(New MethodInvoker(AddressOf QuitAndRestart)), Nothing, 2000, Threading.Timeout.Infinite)
    End Sub

    Private Sub QuitAndRestart()
        ' Not while a dialog is open (Mono's Exit leaves a modal loop running): again once it closes.
        If Application.OpenForms.Cast(Of Form).Any(Function(f) f.Modal) Then
            ' Re-arms the same one-shot timer for another 2 s, repeating until no modal form
            ' remains.
            _quitAndRestartTimer.Change(2000, Threading.Timeout.Infinite)
            Return
        End If
        ' Set before Restart so the new process inherits it and announces why it restarted.
        Environment.SetEnvironmentVariable(RESTARTED_VARIABLE, "1")
        Application.Restart()
    End Sub

    Private Sub ToolsMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ToolsMenu.Opening
        ' The menu is cancelled only when the all-users setting forbids it and the user is not an
        ' administrator; administrators always get it.
        e.Cancel = Not ralrobex.Configuration.all_users_settings.Fetch.AllowContextMenu AndAlso Not IsAdministrator()
    End Sub

    Private Sub SettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem.Click
        ' The host is captured before the dialog so that the same object is handed to HostUpdated
        ' afterwards.
        Dim theHost = _locationController.Host
        ' The station file's contents before any edit go to the Hub with SettingsChanged, so it
        ' receives the old version too.
        Dim originalStationSettings = evtera.lib.Configuration.station_settings.Fetch.FileContents
        Using theForm As New SettingsForm With {.Host = theHost, .LocationName = _locationController.LocationName}
            Dim result = theForm.ShowDialog(Me)
            ' Re-read whatever the result, because the dialog's slider sets the live value as it
            ' moves; on Cancel this puts the saved transparency back.
            TransparencyWhenOutOfFocus = ralrobex.Configuration.user_settings.Fetch.Transparency
            ' On Cancel the Return disposes the dialog and also skips the hotkey, alert and
            ' appearance refresh below.
            If result <> DialogResult.OK Then Return
            With evtera.lib.Configuration.station_settings.Fetch
                .HostUpdated(theHost)
                .Persist()
            End With
            _IPMClient?.Send(IPM.Message.SettingsChanged.Prepare(evtera.lib.Misc.Files.Station, originalStationSettings))
            ' The name is compared with AreSame rather than =, so the Hub is called only on a real
            ' change of location.
            If Not evtera.lib.LocationName.AreSame(theForm.LocationName, _locationController.LocationName) Then ChangeLocation(theForm.LocationName)
        End Using
        ' Runs after the dialog is disposed: the hotkey and alert list are rebuilt from the
        ' settings just saved.
        RegisterHotkey()
        LoadCustomAlertMenuItemsAndSelectOne(CStr(_CrossAppSettings.CurrentCustomAlertKey))
        RefreshAppearance()
    End Sub

    Private Sub SwitchLocationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SwitchLocationToolStripMenuItem.Click
        Using theForm As New ChooseLocationForm With {.Host = _locationController.Host, .LocationName = _locationController.LocationName}
            If theForm.ShowDialog(Me) = DialogResult.OK Then ChangeLocation(theForm.LocationName)
        End Using
    End Sub

    ''' <summary>
    ''' The Hub records the new location and answers with its name and group; the alert types
    ''' follow the location.
    ''' </summary>
    Private Sub ChangeLocation(newLocationName As String)
        ' TryCast gives Nothing when there is no client or when the reply is of another type; both
        ' count as failure below.
        Dim response = TryCast(_IPMClient?.Send(IPM.Message.SetLocationName.Prepare(newLocationName)), IPM.Message.AckSetLocationName)
        If response Is Nothing OrElse Not response.Success Then
            ' The Hub's own message is shown when present; otherwise the generic
            ' connection-failure text is shown.
            MessageBox.Show(Me, If(response?.Message, My.Resources.localisable.MainForm_ConnectionToServiceFailed_Message_Text),
                            My.Resources.localisable.MainForm_ConnectionToServiceFailed_Message_Caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' The location name and group come from the Hub's reply, not from the requested name.
        _locationController.ChangeLocationAndGroup(response.LocationName, response.GroupId)
        ' The alert menu is rebuilt because alert types follow the location.
        LoadCustomAlertMenuItemsAndSelectOne(CStr(_CrossAppSettings.CurrentCustomAlertKey))
        RefreshAppearance()
    End Sub

    ''' <summary>
    ''' Both the activate-licence and the switch-sites commands open the same licence picker.
    ''' </summary>
    Private Sub ActivateLicenceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ActivateLicenceToolStripMenuItem.Click, SwitchSitesToolStripMenuItem.Click
        Using theForm As New SelectLicenceForm
            If theForm.ShowDialog(Me) = DialogResult.OK AndAlso theForm.SelectedLicence IsNot Nothing Then DoSetLicence(theForm.SelectedLicence)
        End Using
    End Sub

    Private Sub DoSetLicence(aLicence As Licence)
        Dim response = TryCast(_IPMClient?.Send(IPM.Message.SetLicence.Prepare(aLicence)), IPM.Message.Ack)
        If response Is Nothing OrElse Not response.IsOk Then
            MessageBox.Show(Me, My.Resources.localisable.MainForm_DoSetLicence_NetworkUnavailable_Text,
                            My.Resources.localisable.MainForm_DoSetLicence_NetworkUnavailable_Caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' Runs only after the Hub accepts the licence, so a refusal leaves the appearance as it
        ' was.
        RefreshAppearance()
    End Sub

    ''' <summary>
    ''' Asks the Hub to fetch the site configuration and/or licence again and says whether they
    ''' changed. Synchronous: callers show the wait cursor.
    ''' </summary>
    Public Sub DoRefresh(options As evtera.lib.Misc.RefreshOptions)
        ' Snapshots taken before the request are compared after the refresh to tell the user
        ' whether anything changed.
        Dim siteBefore = evtera.lib.Configuration.site_settings.Fetch.LastWriteTime
        Dim licenceBefore = Licence.Fetch.ToString
        ' With no network available, no request is sent; a Nothing response leads to the
        ' network-unavailable message.
        Dim response = If(MyNetwork.AnyNetworkAvailable, TryCast(_IPMClient?.Send(IPM.Message.Refresh.Prepare(options)), IPM.Message.Ack), Nothing)
        If response Is Nothing OrElse Not response.IsOk Then
            MessageBox.Show(Me, My.Resources.localisable.MainForm_DoRefresh_NetworkUnavailable_Text,
                            My.Resources.localisable.MainForm_DoRefresh_NetworkUnavailable_Caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' The cached site settings are re-read whatever options were asked for, so the
        ' after-values below are current.
        evtera.lib.Configuration.site_settings.ForceRefresh()
        ' Options is a set of flags, and each requested part gets its own message box, so asking
        ' for both shows two.
        If (options And evtera.lib.Misc.RefreshOptions.SiteSettings) <> 0 Then
            If evtera.lib.Configuration.site_settings.Fetch.LastWriteTime <> siteBefore Then
                MessageBox.Show(Me, My.Resources.localisable.MainForm_SiteSettingsUpdated_Message_Text, My.Resources.localisable.MainForm_SiteSettingsUpdated_Message_Caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(Me, My.Resources.localisable.MainForm_SiteSettingsUnchanged_Message_Text, My.Resources.localisable.MainForm_SiteSettingsUnchanged_Message_Caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
        If (options And evtera.lib.Misc.RefreshOptions.Licence) <> 0 Then
            ' The licence is compared by its string form against the snapshot taken earlier.
            If Licence.Fetch.ToString <> licenceBefore Then
                MessageBox.Show(Me, My.Resources.localisable.MainForm_LicenceUpdated_Message_Text, My.Resources.localisable.MainForm_LicenceUpdated_Message_Caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(Me, My.Resources.localisable.MainForm_LicenceUnchanged_Message_Text, My.Resources.localisable.MainForm_LicenceUnchanged_Message_Caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
        LoadCustomAlertMenuItemsAndSelectOne(CStr(_CrossAppSettings.CurrentCustomAlertKey))
        RefreshAppearance()
    End Sub

    ''' <summary>
    ''' The Hub writes the imported site configuration (it may write where users may not); a
    ''' refusal is thrown to the caller.
    ''' </summary>
    Public Sub DoSetSiteConfiguration(server As SiteConfigurationServer)
        Dim response = TryCast(_IPMClient?.Send(IPM.Message.SetSiteConfiguration.Prepare(server.Data, server.LastModified)), IPM.Message.Ack)
        ' The refusal is thrown rather than shown, so the caller decides how to report it; no
        ' cache refresh happens then.
        If response Is Nothing OrElse Not response.IsOk Then Throw New IPMException(If(response?.Message, My.Resources.localisable.MainForm_ConnectionToServiceFailed_Message_Text))
        ' Re-reads the cached site settings now that the Hub has written the file.
        evtera.lib.Configuration.site_settings.ForceRefresh()
    End Sub

    Private Sub ShowPinMasterDialog()
        Using theForm As New PinMasterForm
            ' A PinMaster message is sent only when the dialog closes with OK and a duration has
            ' been chosen.
            If theForm.ShowDialog(Me) = DialogResult.OK AndAlso theForm.ForDuration.HasValue Then
                _IPMClient?.Send(IPM.Message.PinMaster.Prepare(theForm.ForDuration.Value))
            End If
        End Using
    End Sub

    Private Sub FindInExplorer(folderName As String)
        obrenix.lib.Explorer.RevealFolder(folderName)
    End Sub

    Private Sub ActivityLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ActivityLogToolStripMenuItem.Click
        ' The Event Viewer's /c: switch opens it on the named log.
        Process.Start("eventvwr.exe", "/c:" & MyEventLog.LOGNAME)
    End Sub

    Private Sub HelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HelpToolStripMenuItem.Click
        OpenInBrowser(My.Resources.localisable.HelpURL)
    End Sub

    ''' <summary>
    ''' Mono cannot shell-execute an address; there the desktop's opener (xdg-open) takes it.
    ''' </summary>
    Friend Shared Sub OpenInBrowser(address As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", address)
        Else
            ' UseShellExecute lets Windows open the address with its default handler instead of
            ' starting it as a program.
            Process.Start(New ProcessStartInfo With {.UseShellExecute = True, .FileName = address})
        End If
    End Sub

    Private Sub AboutToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem3.Click
        ' A receive-only location passes Nothing as the alert type to the About box.
        Dim theAlertType = If(_locationController.IsReceiveOnly, Nothing, _currentlySelectedCustomAlert)
        Using theForm As New AboutForm(_locationController.LocationName, theAlertType)
            theForm.ShowDialog(Me)
        End Using
    End Sub

#End Region

End Class
