Imports System.Configuration
Imports System.Diagnostics
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices
Imports System.Threading
Imports evtera.control.lib
Imports evtera.lib
Imports evtera.lib.Configuration

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' UseShellExecute must be True for a URL to open in the default browser; .NET 8 defaults it to
    ''' False and would try to run the address as a program.
    ''' </summary>
    Private Sub VisitMyDotEVTERADotComToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Dim sett = global_settings.Fetch
        Dim _psi = New ProcessStartInfo With {
                .UseShellExecute = True,
                .FileName = sett.MyEVTERADotCom.AbsoluteUri
            }
        Process.Start(_psi)
    End Sub

    Private Sub RefreshLicenceToolStripMenuItem_Click(sender As Object, e As EventArgs)
        ' Change the mouse pointer to an hourglass so the user knows something is happening
        Cursor.Current = Cursors.WaitCursor
        Try
            ' Runs synchronously on the UI thread; the Finally restores the cursor even if the
            ' refresh throws.
            Me.DoRefresh(evtera.lib.Misc.RefreshOptions.LicenceOnly)
        Finally
            ' Restore mouse pointer to default
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Start the timer that will open further notifications
    ''' </summary>
    Private Sub SysTrayIcon_BalloonTipClosed(ByVal sender As Object, ByVal e As EventArgs) Handles SysTrayIcon.BalloonTipClosed, SysTrayIcon.BalloonTipClicked
        ' Both closing and clicking a balloon re-arm the same timer, so the next notification
        ' waits 10 seconds after the user is done with the current one.
        DisplayNotificationsAtStartupTimer.Tag = Nothing
        DisplayNotificationsAtStartupTimer.Interval = 10000 ' 10 seconds
        DisplayNotificationsAtStartupTimer.Enabled = True
    End Sub

    Private Sub DisplayNotificationsAtStartupTimer_Tick(sender As Object, e As EventArgs)
        ' Disabled first so the timer fires once per arming; errors from ShowNextNotification are
        ' traced and swallowed, and nothing here re-arms the timer.
        DisplayNotificationsAtStartupTimer.Enabled = False

        Try
            ShowNextNotification()
        Catch ex As Exception
            If _myTraceSource.Switch.ShouldTrace(TraceEventType.Error) Then _
                _myTraceSource.TraceEvent(TraceEventType.Error, 0, ex.ToString)
        End Try
    End Sub

    Private Sub ApplicationDataToolStripMenuItem_Click(sender As Object, e As EventArgs)
        FindInExplorer(MyFolders.ApplicationData)
    End Sub

    Private Sub UserDataToolStripMenuItem_Click(sender As Object, e As EventArgs)
        FindInExplorer(MyFolders.UserApplicationData)
    End Sub

    Private Sub InstalledPathToolStripMenuItem_Click(sender As Object, e As EventArgs)
        FindInExplorer(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location))
    End Sub

    Private Sub ApplicationLogsToolStripMenuItem_Click(sender As Object, e As EventArgs)
        FindInExplorer(MyFolders.ApplicationLogs)
    End Sub

    Private Sub UserLogsToolStripMenuItem_Click(sender As Object, e As EventArgs)
        FindInExplorer(MyFolders.UserLogs)
    End Sub

    Private Sub PinMasterToolStripMenuItem_Click(sender As Object, e As EventArgs)
        ShowPinMasterDialog()
    End Sub

    Private Sub ReturnToTopTimer_Tick(sender As Object, e As EventArgs)
        ' If we have a child dialog open, don't change our Topmost state lest we interfere with that dialog or
        ' cause it to display further behind something else ("under the fridge", as the lads call it)

        If Me.OwnedForms.Length > 0 Then Exit Sub ' do nothing because we have a descendent window

        ' Bring the main window to the front of any other windows but only if it is already visible
        ' (ie don't force the main window to be visible in this way)
        If Not Me.Visible Then Exit Sub

        obrenix.lib.Misc.SetTopMost(Me.Handle)
    End Sub

    Private Sub RefreshSiteConfigurationToolStripMenuItem_Click(sender As Object, e As EventArgs)
        ' Change the mouse pointer to an hourglass so the user knows something is happening
        Cursor.Current = Cursors.WaitCursor
        Try
            Me.DoRefresh(evtera.lib.Misc.RefreshOptions.SiteConfiguration)
        Finally
            ' Restore mouse pointer to default
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Switch to a different alert mode
    ''' </summary>
    ''' <param name="sender">A ToolStripMenuItem carrying the key of the alert mode to be switched on in its Tag property.</param>
    Private Sub CustomAlertsMenuItems_Click(sender As Object, e As EventArgs)
        Dim mnuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        SetCurrentlySelectedCustomAlert(mnuItem.Tag)
        RefreshAppearance()
    End Sub

    ' SetCurrentlySelectedCustomAlert is what happens when a selection is made on the menu
    Private Sub SetCurrentlySelectedCustomAlert(customAlertKey As String)
        ' The lookup writes straight into _currentlySelectedCustomAlert, so the key must exist in
        ' site settings; ClearTemporaryCustomAlert later restores whatever this field holds.
        ArgumentException.ThrowIfNullOrEmpty(customAlertKey, "customAlertKey")

        ' Validate the requested alert type
        If Not site_settings.Fetch.customAlertsList.TryGetValue(customAlertKey, _currentlySelectedCustomAlert) Then Throw New ArgumentException(String.Format("Unrecognised alert type: {0}", customAlertKey), "customAlertKey")

        ' Switch to the relevant image
        PanicButton.CustomAlert = _currentlySelectedCustomAlert

        ' It's possible that the current selected alert type has vanished in favour of a site, group or custom setting.
        ' If that is the case then repoint the local emergency at the default alert type so that we can still display
        ' *something* if the user presses the button.
        If _localEmergency IsNot Nothing Then _localEmergency.CategoryName = _currentlySelectedCustomAlert.Key

        ' Every drop-down item is cast to ToolStripMenuItem, so this menu must hold only the items
        ' added by AddCustomAlertMenuItem; the Tag comparison leaves just the matching key
        ' checked.
        For Each mnuItem As ToolStripMenuItem In CustomAlertsToolStripMenuItem.DropDownItems
            mnuItem.Checked = (mnuItem.Tag = customAlertKey)
        Next

        ' Save to the configuration object and ask it to persist
        _CrossAppSettings.CurrentCustomAlertKey = customAlertKey
        _CrossAppSettings.Persist()

    End Sub

    ''' <summary>
    ''' Unlike SetCurrentlySelectedCustomAlert, an unknown key does not throw but falls back to the
    ''' default with a warning, and neither the menu, _currentlySelectedCustomAlert nor the shared
    ''' settings change.
    ''' </summary>
    Private Sub SetTemporaryCustomAlert(customAlertKey As String)
        ArgumentException.ThrowIfNullOrEmpty(customAlertKey, "customAlertKey")

        ' Validate the requested alert type
        Dim resultAlertType As custom_alert
        ' If the key given is universe we just get a problem child then default the alert type
        If Not site_settings.Fetch.customAlertsList.TryGetValue(customAlertKey, resultAlertType) Then
            resultAlertType = custom_alert.Default()
            _myTraceSource.TraceEvent(TraceEventType.Warning, 0, String.Format("SetTemporaryCustomAlert saw an unrecognised alert type ({0}) and reverted to a default", customAlertKey))
        End If

        ' Change the current alert definition object to match the key
        PanicButton.CustomAlert = resultAlertType

        ' *do not change the currently selected alert in the configuration file*

    End Sub

    ''' <summary>
    ''' If no alert has been selected since start-up, this puts Nothing on the button.
    ''' </summary>
    Private Sub ClearTemporaryCustomAlert()

        ' Set the alert type back to whatever was loaded from user settings.
        PanicButton.CustomAlert = _currentlySelectedCustomAlert

    End Sub

    ''' <returns>The key of the alert that is now selected. Nothing if this instance is in receive-only mode.</returns>
    Private Function LoadCustomAlertMenuItemsAndSelectOne(previouslySelectedAlertKey As String) As String

        ' Empty the 'custom alerts' menu ready for refreshing
        CustomAlertsToolStripMenuItem.DropDownItems.Clear()

        ' Early Exit If the user/app/policy has put this instance into receive-only mode then there is no need to add the various custom alert button selector menu items.
        If _locationController.IsReceiveOnly Then
            ' However the button is redundant and can be hidden in this case
            CustomAlertsToolStripMenuItem.Visible = False

            ' Send a notification if this is not the first time switching to receive only mode
            If previouslySelectedAlertKey IsNot Nothing Then
                ' Only a non-Nothing previous key raises this notice, so the first load in
                ' receive-only mode stays quiet.
                QueueNotification(NotificationMessage.SwitchedToReceiveOnlyMode())
            End If
            Return Nothing ' early exit

        End If

        ' Obtain the list custom alerts this device's location is *authorised* to raise.
        Dim _alerts = _locationController.CustomAlertsICanRaise

        ' If there is only one item in the list (the default panic button) then our menu control isnt needed.
        CustomAlertsToolStripMenuItem.Visible = _alerts.Count > 1

        ' Add each alert type into the menu, ensuring the default is marked up with '(default)' in the text
        Dim ImageAvailable = True
        ' Menu order follows ArraySequencedForDisplay. Default alert types are not checked for a
        ' resource image, and any number of missing images queues a single notification after the
        ' loop.
        For Each aType In _alerts.ArraySequencedForDisplay
            AddCustomAlertMenuItem(aType)
            ' Check each image to ensure it is available
            If Not aType.IsDefault Then ImageAvailable = ImageAvailable AndAlso evtera.control.lib.PublicResource.resource_exists(aType.ImageResourceName)
        Next

        If Not ImageAvailable Then _
            QueueNotification(NotificationMessage.MissingAlertTypeImagery())

        ' Attempt to select the previously selected custom alert type 
        If previouslySelectedAlertKey IsNot Nothing AndAlso
           _alerts.ContainsKey(previouslySelectedAlertKey) Then
            ' The key is tested against the authorised list here, but
            ' SetCurrentlySelectedCustomAlert validates it against all site alerts, so it must be
            ' present in both.
            SetCurrentlySelectedCustomAlert(previouslySelectedAlertKey)
            Return previouslySelectedAlertKey
        End If

        ' That didnt work because the alert type is no longer available, select RFA if there is one otherwise the last item in the list.
        ' Caller to show the user an error as to why their live panic mode was cancelled.
        Dim newDefault = _alerts.GetItemOrAGoodDefault(previouslySelectedAlertKey)

        ' The replacement is announced only while the button is in panic mode; otherwise the
        ' switch below happens without a notification.
        If Me.PanicButton.OperationalStatus = ResizablePanicButton.OperationalStates.PanicMode Then
            ' Need to tell the user why we just changed their alert type on the fly
            ' Use a notification to do that but don't shut them up - once they touch the sys tray popup it'll launch with the less-authoritative notification pick list queue.
            QueueNotification(NotificationMessage.AlertTypeNoLongerAvailable(previouslySelectedAlertKey, newDefault.Key))
        End If

        ' This also persists the replacement key to the shared settings.
        SetCurrentlySelectedCustomAlert(newDefault.Key)

        Return newDefault.Key
    End Function

    Private Sub AddCustomAlertMenuItem(customAlert As custom_alert)
        If customAlert Is Nothing Then Throw New ArgumentNullException("customAlert")

        Dim _thisControl As ToolStripMenuItem
        Dim displayName = customAlert.DisplayNameShortcutCharEscaped

        ' The "(default)" label follows the shared settings' DefaultCustomAlertKey, not
        ' custom_alert.IsDefault.
        If customAlert.Key = _CrossAppSettings.DefaultCustomAlertKey Then
            displayName = String.Format(My.Resources.localisable.MainForm_Menu_CustomAlert_Default, customAlert.DisplayNameShortcutCharEscaped)
        End If

        ' CheckOnClick flips Checked before the Click handler runs, so CustomAlertsMenuItems_Click
        ' re-checks every item afterwards; without that, clicking the already checked item would
        ' leave no item checked.
        _thisControl = New ToolStripMenuItem(displayName) With {
            .Tag = customAlert.Key,
            .CheckOnClick = True
        }

        ' add click-handler to toolstrip button
        AddHandler _thisControl.Click, AddressOf CustomAlertsMenuItems_Click

        ' add custom alert menu item to toolstrip
        CustomAlertsToolStripMenuItem.DropDownItems.Add(_thisControl)
    End Sub

    Private Sub AppearanceToolStripMenuItem_Click(sender As Object, e As EventArgs)
        ' Need to reload action settings in case the user has changed their mind since launching the sub app
        Dim bgs = ralrobex.Configuration.user_settings.Fetch
        ' Enum.Parse, reached through the UIModes type, needs the item's Tag to name a UIModes
        ' member or it throws ArgumentException; the setting is persisted before the menu checks
        ' change.
        bgs.UIMode = ralrobex.Misc.UIModes.Parse(GetType(Misc.UIModes), CType(sender, ToolStripMenuItem).Tag)
        bgs.Persist()
        For Each mnuItem As ToolStripMenuItem In AppearanceToolStripMenuItem.DropDownItems
            ' Compared by reference to the clicked item, so exactly one appearance item ends up
            ' checked.
            mnuItem.Checked = (mnuItem Is sender)
        Next

        RefreshAppearance()
    End Sub

    Private Sub _locationSensor_EvidenceReceived(sender As Object, args As EvidenceEvent)

        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Evidence received from location sensor")

    End Sub

    Private Sub _locationSensor_BurdenOfProofReached(sender As LocationSense.SensorArray, args As EvidenceEvent)

        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Burden of proof reached from location sensor ({0}>={1})", sender.EvidenceCount, sender.BurdenOfProofThreshold)

        ' Suggest the found location name
        QueueNotification(NotificationMessage.AssumedLocationName(_locationController.LocationName))

    End Sub

#Region "Helper classes (just grouping related properties bundles together)"

    Private Class PlotAttendingParams
        Public Property Sender As evtera.lib.StationIdSessionIdPair
        Public Property WhichEmergency As Emergency
    End Class

    Private Delegate Sub ReportAttendingToEmergencyDelegate(theEmergency As Emergency, msgIn As IPM.Message.AttendingEmergency)

    ''' <summary>
    ''' Unknown is 0, so an uninitialised ServiceStatus reads as Unknown.
    ''' </summary>
    Private Enum ServiceStatus As Integer
        Unknown = 0
        Disconnected = 1
        Connected = 2
    End Enum

#End Region

End Class
