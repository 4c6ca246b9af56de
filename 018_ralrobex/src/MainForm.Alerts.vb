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
    Private Sub VisitMyDotEVTERADotComToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VisitMyDotEVTERADotComToolStripMenuItem.Click
        Dim sett = global_settings.Fetch
        Dim _psi = New ProcessStartInfo With {
                .UseShellExecute = True,
                .FileName = sett.MyEVTERADotCom.AbsoluteUri
            }
        OpenInBrowser(_psi.FileName)
    End Sub

    Private Sub RefreshLicenceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RefreshLicenceToolStripMenuItem.Click
        ' Change the mouse pointer to an hourglass so the user knows something is happening
        Cursor.Current = Cursors.WaitCursor
        Try
            ' Runs synchronously on the UI thread; the Finally restores the cursor even if the
            ' refresh throws.
            Me.DoRefresh(evtera.lib.Misc.RefreshOptions.Licence)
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

    Private Sub DisplayNotificationsAtStartupTimer_Tick(sender As Object, e As EventArgs) Handles DisplayNotificationsAtStartupTimer.Tick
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

    Private Sub ApplicationDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ApplicationDataToolStripMenuItem.Click
        FindInExplorer(MyFolders.ApplicationData)
    End Sub

    Private Sub UserDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UserDataToolStripMenuItem.Click
        FindInExplorer(MyFolders.UserApplicationData)
    End Sub

    Private Sub InstalledPathToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InstalledPathToolStripMenuItem.Click
        FindInExplorer(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location))
    End Sub

    Private Sub ApplicationLogsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ApplicationLogsToolStripMenuItem.Click
        FindInExplorer(MyFolders.ApplicationLogs)
    End Sub

    Private Sub UserLogsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UserLogsToolStripMenuItem.Click
        FindInExplorer(MyFolders.UserLogs)
    End Sub

    Private Sub PinMasterToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PinMasterToolStripMenuItem.Click
        ShowPinMasterDialog()
    End Sub

    Private Sub ReturnToTopTimer_Tick(sender As Object, e As EventArgs) Handles ReturnToTopTimer.Tick
        ' If we have a child dialog open, don't change our Topmost state lest we interfere with that dialog or
        ' cause it to display further behind something else ("under the fridge", as the lads call it)

        If Me.OwnedForms.Length > 0 Then Exit Sub ' do nothing because we have a descendent window

        ' Bring the main window to the front of any other windows but only if it is already visible
        ' (ie don't force the main window to be visible in this way)
        If Not Me.Visible Then Exit Sub

        obrenix.lib.Misc.SetTopMost(Me.Handle)
    End Sub

    Private Sub RefreshSiteConfigurationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RefreshSiteConfigurationToolStripMenuItem.Click
        ' Change the mouse pointer to an hourglass so the user knows something is happening
        Cursor.Current = Cursors.WaitCursor
        Try
            Me.DoRefresh(evtera.lib.Misc.RefreshOptions.SiteSettings)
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
        If String.IsNullOrEmpty(customAlertKey) Then Throw If(customAlertKey Is Nothing, New ArgumentNullException("customAlertKey"), New ArgumentException("The value cannot be an empty string.", "customAlertKey"))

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
        If String.IsNullOrEmpty(customAlertKey) Then Throw If(customAlertKey Is Nothing, New ArgumentNullException("customAlertKey"), New ArgumentException("The value cannot be an empty string.", "customAlertKey"))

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
        Dim alerts = _locationController.CustomAlertsICanRaise

        ' If there is only one item in the list (the default panic button) then our menu control isnt needed.
        CustomAlertsToolStripMenuItem.Visible = alerts.Count > 1

        ' Add each alert type into the menu, ensuring the default is marked up with '(default)' in the text
        Dim ImageAvailable = True
        ' Menu order follows ArraySequencedForDisplay. Default alert types are not checked for a
        ' resource image, and any number of missing images queues a single notification after the
        ' loop.
        For Each aType In alerts.ArraySequencedForDisplay
            AddCustomAlertMenuItem(aType)
            ' Check each image to ensure it is available
            If Not aType.IsDefault Then ImageAvailable = ImageAvailable AndAlso evtera.control.lib.PublicResource.resource_exists(aType.ImageResourceName)
        Next

        If Not ImageAvailable Then _
            QueueNotification(NotificationMessage.MissingAlertTypeImagery())

        ' Attempt to select the previously selected custom alert type 
        If previouslySelectedAlertKey IsNot Nothing AndAlso
           alerts.ContainsKey(previouslySelectedAlertKey) Then
            ' The key is tested against the authorised list here, but
            ' SetCurrentlySelectedCustomAlert validates it against all site alerts, so it must be
            ' present in both.
            SetCurrentlySelectedCustomAlert(previouslySelectedAlertKey)
            Return previouslySelectedAlertKey
        End If

        ' That didnt work because the alert type is no longer available, select RFA if there is one otherwise the last item in the list.
        ' Caller to show the user an error as to why their live panic mode was cancelled.
        Dim newDefault = alerts.GetItemOrAGoodDefault(previouslySelectedAlertKey)

        ' The replacement is announced only while the button is Good; otherwise the
        ' switch below happens without a notification.
        If Me.PanicButton.OperationalStatus = ResizablePanicButton.OperationalStates.Good Then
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

        Dim theMenuItem As ToolStripMenuItem
        Dim displayName = customAlert.DisplayNameShortcutCharEscaped

        ' The "(default)" label follows the shared settings' DefaultCustomAlertKey, not
        ' custom_alert.IsDefault.
        If customAlert.Key = _CrossAppSettings.DefaultCustomAlertKey Then
            displayName = String.Format(My.Resources.localisable.MainForm_Menu_CustomAlert_Default, customAlert.DisplayNameShortcutCharEscaped)
        End If

        ' CheckOnClick flips Checked before the Click handler runs, so CustomAlertsMenuItems_Click
        ' re-checks every item afterwards; without that, clicking the already checked item would
        ' leave no item checked.
        theMenuItem = New ToolStripMenuItem(displayName) With {
            .Tag = customAlert.Key,
            .CheckOnClick = True
        }

        ' add click-handler to toolstrip button
        AddHandler theMenuItem.Click, AddressOf CustomAlertsMenuItems_Click

        ' add custom alert menu item to toolstrip
        CustomAlertsToolStripMenuItem.DropDownItems.Add(theMenuItem)
    End Sub

    Private Sub AppearanceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NotificationAreaAndDesktopToolStripMenuItem.Click, NotificationAreaOnlyToolStripMenuItem.Click
        ' Need to reload action settings in case the user has changed their mind since launching the sub app
        Dim userSettings = ralrobex.Configuration.user_settings.Fetch
        ' Enum.Parse, reached through the UIModes type, needs the item's Tag to name a UIModes
        ' member or it throws ArgumentException; the setting is persisted before the menu checks
        ' change.
        userSettings.UIMode = ralrobex.Misc.UIModes.Parse(GetType(Misc.UIModes), CType(sender, ToolStripMenuItem).Tag)
        userSettings.Persist()
        For Each mnuItem As ToolStripMenuItem In AppearanceToolStripMenuItem.DropDownItems
            ' Compared by reference to the clicked item, so exactly one appearance item ends up
            ' checked.
            mnuItem.Checked = (mnuItem Is sender)
        Next

        RefreshAppearance()
    End Sub

    Private Sub _locationSensor_EvidenceReceived(sender As Object, args As EvidenceEvent) Handles _locationSensor.EvidenceReceived

        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Evidence received from location sensor")

    End Sub

    Private Sub _locationSensor_BurdenOfProofReached(sender As LocationSense.SensorArray, args As EvidenceEvent) Handles _locationSensor.BurdenOfProofReached

        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Burden of proof reached from location sensor ({0}>={1})", sender.EvidenceCount, sender.BurdenOfProofThreshold)

        ' Suggest the found location name
        QueueNotification(NotificationMessage.AssumedLocationName(_locationController.LocationName))

    End Sub

#Region "Start-up, alerts and notifications"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _myTraceSource = New TraceSource("ralrobex")
        _notificationQueue = New Queue(Of NotificationMessage)
        _remoteEmergencies = New EmergencyList

        Try
            siteSettings = site_settings.Fetch
            _CrossAppSettings = shared_user_settings.Fetch
            PanicButton.PeriodToShowAttendingImage = siteSettings.PeriodToDisplayUserRespondingImage
            _locationController = New LocationController(True)

            DoInstanceStart()

            LoadCustomAlertMenuItemsAndSelectOne(_CrossAppSettings.CurrentCustomAlertKey)
            QueueLicenceNotification()

            _hotkeyMonitor = New HotKeyMonitor
            _globalHotkey = New Hotkey(Me)
            RegisterHotkey()

            StartTimersAndWatchers()
            Timer1.Enabled = True
        Catch ex As Exception
            _myTraceSource.TraceEvent(TraceEventType.Critical, 0, ex.ToString)
            MessageBox.Show(String.Format(My.Resources.localisable.MainForm_ErrorInStartup_Text, ex.Message), My.Resources.localisable.MainForm_ErrorInStartup_Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The button hides in tray-only mode once the form has first been shown: a form hidden
    ''' before then would never load.
    ''' </summary>
    Private Sub MainForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        RefreshAppearance()
    End Sub

    ''' <summary>
    ''' Registers this instance with the Hub and opens the pipe the Hub sends alerts back on.
    ''' Without the Hub the instance stays unregistered and Timer1 tries again.
    ''' </summary>
    Private Sub DoInstanceStart()
        Dim client As New IPM.IPMClient(IPM.IPMHelper.IPM_PIPENAME_INTO_SERVICE) With {.ConnectTimeout = siteSettings.IPMConnectionTimeoutMSecs}
        Dim reply = TryCast(client.Send(IPM.Message.InstanceStart.Prepare(True, _CrossAppSettings.MyDisplayName, evtera.lib.Misc.PresentationTypes.Software)), IPM.Message.AckInstanceStart)

        If reply Is Nothing Then
            ' Told once per loss of the service, not on every retry.
            If _serviceStatus <> ServiceStatus.Disconnected Then QueueNotification(NotificationMessage.ConnectionToServiceFailed())
            _serviceStatus = ServiceStatus.Disconnected
            Exit Sub
        End If

        _serviceStatus = ServiceStatus.Connected
        _stationId = reply.StationId
        If Not String.IsNullOrEmpty(reply.LocationName) Then _locationController.ChangeLocationAndGroup(reply.LocationName, reply.GroupId)
        _IPMClient = client

        _IPMServer = New IPM.IPMServer(CStr(IPM.IPMHelper.IPM_PIPENAME_INTO_INSTANCE), 255)
        AddHandler _IPMServer.OnErrorEvent, AddressOf InterProcessMessageError
        AddHandler _IPMServer.OnMessageReceivedEvent, AddressOf InterProcessMessageReceived
    End Sub

    Private Sub RegisterHotkey()
        _globalHotkey.UnRegister()
        Dim key = _CrossAppSettings.TriggeredByHotkeyAndModifiers
        If key.KeyOnly = Keys.None Then Exit Sub

        If _globalHotkey.Register(key) <> 0 Then
            MessageBox.Show(Me, My.Resources.localisable.MainForm_HotkeyInUse_Message_Text, My.Resources.localisable.MainForm_HotkeyInUse_Message_Caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub QueueLicenceNotification()
        Dim theLicence = Licence.Fetch
        Dim admin = IsAdministrator()

        If Not theLicence.IsValid Then
            QueueNotification(If(admin, NotificationMessage.NoLicence(), NotificationMessage.NoLicenceAskAdministrator()))
        ElseIf theLicence.HasExpired Then
            QueueNotification(If(admin, NotificationMessage.LicenceExpired(theLicence.ExpiryDate), NotificationMessage.LicenceExpiredAskAdministrator(theLicence.ExpiryDate)))
        ElseIf theLicence.ExpiryDate <= Date.Today.AddDays(siteSettings.DaysBeforeLicenceExpiryToShowNotification) Then
            QueueNotification(If(admin, NotificationMessage.LicenceExpiresSoon(theLicence.ExpiryDate), NotificationMessage.LicenceExpiresSoonAskAdministrator(theLicence.ExpiryDate)))
        End If
    End Sub

    Private Sub InterProcessMessageError(sender As Object, e As IPM.InterProcessMessageErrorEventArgs)
        _myTraceSource.TraceEvent(TraceEventType.Error, 0, e.Exception.ToString)
    End Sub

    ''' <summary>
    ''' Runs on a pool thread: the alert messages are acknowledged at once and handled on the UI
    ''' thread.
    ''' </summary>
    Private Sub InterProcessMessageReceived(sender As Object, e As IPM.InterProcessMessageReceivedEventArgs)
        If TypeOf e.MsgIn Is IPM.Message.RaiseEmergency OrElse TypeOf e.MsgIn Is IPM.Message.AttendingEmergency OrElse TypeOf e.MsgIn Is IPM.Message.EmergencyOver Then
            BeginInvoke(New Action(Of IPM.IInterProcessMessage)(AddressOf HandleIPMMessage), e.MsgIn)
            e.MsgOut = IPM.Message.Ack.PrepareSuccess
        End If
    End Sub

    Private Sub HandleIPMMessage(msgIn As IPM.IInterProcessMessage)
        Try
            Select Case True
                Case TypeOf msgIn Is IPM.Message.RaiseEmergency : HandleIPMRaiseEmergency(msgIn)
                Case TypeOf msgIn Is IPM.Message.AttendingEmergency : HandleIPMAttendingEmergency(msgIn)
                Case TypeOf msgIn Is IPM.Message.EmergencyOver : HandleIPMEmergencyOver(msgIn)
            End Select
        Catch ex As Exception
            _myTraceSource.TraceEvent(TraceEventType.Error, 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A colleague's alert opens its window once, unless it was raised at this location or is
    ''' not (yet) aimed at this location's group; escalation resends widen the target groups.
    ''' </summary>
    Private Sub HandleIPMRaiseEmergency(msgIn As IPM.Message.RaiseEmergency)
        Dim theEmergency = _remoteEmergencies.Find(msgIn.ID)
        If theEmergency Is Nothing Then
            theEmergency = Emergency.FromIPM(msgIn)
            _remoteEmergencies.Add(theEmergency)
        Else
            theEmergency.TargetGroups = msgIn.TargetGroups
        End If

        If Not theEmergency.Active Then Exit Sub
        If theEmergency.SameLocation(_locationController.LocationName) Then Exit Sub
        If Not theEmergency.AimedAtGroup(_locationController.GroupId) Then Exit Sub
        If ReportEmergencyV2Form.AlreadySeen(theEmergency.ID) Then Exit Sub

        Dim theForm As New ReportEmergencyV2Form(theEmergency, _stationId, _locationController) With {.DoNotObscure = Me}
        AddHandler theForm.OnMessageToSend, AddressOf ReportEmergencyForm_OnMessageToSend
        theForm.Raise()
    End Sub

    Private Sub HandleIPMAttendingEmergency(msgIn As IPM.Message.AttendingEmergency)
        If _localEmergency IsNot Nothing AndAlso msgIn.ID = _localEmergency.ID Then
            _escalator.ResponseReceived(msgIn)
            If _localEmergency.Active AndAlso _localEmergency.AddAttendee(msgIn) Then
                PanicButton.Phase = Emergency.Phases.Responding
                RefreshAppearance()
            End If
            Exit Sub
        End If

        Dim matchedEmergencies As EmergencyList
        If msgIn.FromLegacyButton Then
            matchedEmergencies = _remoteEmergencies.SameLocation(msgIn.RaisedByLocationName)
        Else
            matchedEmergencies = New EmergencyList
            If _remoteEmergencies.Contains(msgIn.ID) Then matchedEmergencies.Add(_remoteEmergencies.Find(msgIn.ID))
        End If

        For Each theEmergency As Emergency In matchedEmergencies
            If theEmergency.AddAttendee(msgIn) Then
                Dim theForm = ReportEmergencyFormFor(theEmergency.ID)
                If theForm IsNot Nothing Then theForm.Attend(msgIn.ResponseFromStationId, msgIn.ResponseFromSessionSID, msgIn.ResponseFromLocationName, msgIn.ResponseFromUserName, msgIn.RespondersSRID, msgIn.RespondersPosition, msgIn.ResponseFromPlatform)
            End If
        Next
    End Sub

    Private Sub HandleIPMEmergencyOver(msgIn As IPM.Message.EmergencyOver)
        If _localEmergency IsNot Nothing AndAlso msgIn.ID = _localEmergency.ID Then
            _escalator.ResponseReceived(msgIn)
            If _localEmergency.Active Then EndLocalEmergency()
            Exit Sub
        End If

        Dim theEmergency = _remoteEmergencies.Find(msgIn.ID)
        If theEmergency Is Nothing OrElse Not theEmergency.Active Then Exit Sub

        theEmergency.AllClear()
        Dim theForm = ReportEmergencyFormFor(theEmergency.ID)
        If theForm IsNot Nothing Then theForm.AllClear()
    End Sub

    Private Function ReportEmergencyFormFor(id As Guid) As ReportEmergencyV2Form
        Return Application.OpenForms.OfType(Of ReportEmergencyV2Form).FirstOrDefault(Function(f) f.emergency.ID = id)
    End Function

    ''' <summary>
    ''' The alert window's "I will attend" and its colleague count go to the Hub and back.
    ''' </summary>
    Private Sub ReportEmergencyForm_OnMessageToSend(sender As Object, e As IPM.MessageToSendEventArgs)
        If _IPMClient IsNot Nothing Then e.Response = _IPMClient.Send(e.ToSend)
    End Sub

    Private Sub PanicButton_DoubleClick(sender As Object, e As EventArgs) Handles PanicButton.DoubleClick
        If _localEmergency IsNot Nothing AndAlso _localEmergency.Active Then
            CancelLocalEmergency()
        Else
            RaiseLocalEmergency()
        End If
    End Sub

    Private Sub TriggerEmergencyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TriggerEmergencyToolStripMenuItem.Click
        RaiseLocalEmergency()
    End Sub

    Private Sub AssistanceNoLongerRequiredToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AssistanceNoLongerRequiredToolStripMenuItem.Click
        CancelLocalEmergency()
    End Sub

    Private Sub _globalHotkey_HotkeyPressed(sender As Object, e As EventArgs) Handles _globalHotkey.HotkeyPressed
        _hotkeyMonitor.KeyPressed()
    End Sub

    Private Sub _hotkeyMonitor_Trigger(sender As Object, e As EventArgs) Handles _hotkeyMonitor.Trigger
        RaiseLocalEmergency()
    End Sub

    ''' <summary>
    ''' Raises this user's alert with the alert type on the button; the escalator sends it to the
    ''' Hub now and at every level and repeat until it is attended or over.
    ''' </summary>
    Private Sub RaiseLocalEmergency()
        If _localEmergency IsNot Nothing AndAlso _localEmergency.Active Then Exit Sub

        If _locationController.IsReceiveOnly Then
            QueueNotification(NotificationMessage.AttemptToTriggerWhenInReceiveOnlyMode(_locationController.LocationName))
            Exit Sub
        End If

        RefreshAppearance()
        If PanicButton.OperationalStatus <> ResizablePanicButton.OperationalStates.Good Then
            QueueLicenceNotification()
            Exit Sub
        End If

        If _IPMClient Is Nothing Then
            QueueNotification(NotificationMessage.ConnectionToServiceFailed())
            Exit Sub
        End If

        Dim alert As custom_alert = PanicButton.CustomAlert
        _localEmergency = Emergency.PrepareNew(Guid.NewGuid, _locationController.LocationName, _locationController.GroupId, alert.Key,
                                               _stationId, MySession.SID, Nothing, _CrossAppSettings.MyDisplayName,
                                               _locationController.SRID, _locationController.Position, _locationController.TelephoneNumber)

        _escalator = New Escalator
        _escalator.Trigger(_localEmergency, _locationController.EscalationLevelsFor(alert), alert.SecsBeforeRepeating)

        PanicButton.Phase = Emergency.Phases.Raised
        QueueNotification(If(PanicButton.HeartCount <= 0, NotificationMessage.ButtonTriggeredButAssistanceUnavailable(alert), NotificationMessage.ButtonTriggered(alert)))
        RefreshAppearance()
    End Sub

    ''' <summary>
    ''' Ends this user's alert after confirmation: escalation stops and the Hub tells the others
    ''' it is over.
    ''' </summary>
    Private Sub CancelLocalEmergency()
        If _localEmergency Is Nothing OrElse Not _localEmergency.Active Then Exit Sub

        Dim question = If(_localEmergency.Attendees.Count = 0,
                          My.Resources.localisable.MainForm_CancelEmergency_AreYouSureWhenAlert_Message_Text,
                          My.Resources.localisable.MainForm_CancelEmergency_AreYouSure_Message_Text)
        If MessageBox.Show(Me, question, My.Resources.localisable.MainForm_CancelEmergency_AreYouSure_Message_Caption,
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub

        _escalator.Cancel()
        If _IPMClient IsNot Nothing Then _IPMClient.Send(IPM.Message.EmergencyOver.Prepare(_localEmergency.ID, _localEmergency.AtLocationName, False))
        EndLocalEmergency()
    End Sub

    Private Sub EndLocalEmergency()
        _localEmergency.AllClear()
        PanicButton.Phase = Emergency.Phases.AllClear
        RefreshAppearance()
    End Sub

    ''' <summary>
    ''' Runs on a pool thread, at once and at every escalation level and repeat.
    ''' </summary>
    Private Sub _escalator_OnSend(sender As Object, e As EscalatorSendEventArgs) Handles _escalator.OnSend
        Dim client = _IPMClient
        If client IsNot Nothing Then client.Send(IPM.Message.RaiseEmergency.Prepare(e.Emergency))
    End Sub

    Private Sub _escalator_OnEscalated(sender As Object, e As EscalatedEventArgs) Handles _escalator.OnEscalated
        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Escalated to level {0}, group(s) {1}", e.Sequence + 1, e.Level.TargetGroups)
    End Sub

    Private Sub _escalator_OnFinished(sender As Object, e As EscalatorFinishedEventArgs) Handles _escalator.OnFinished
        CType(sender, Escalator).Dispose()
    End Sub

    ''' <summary>
    ''' Balloon tips are shown one at a time, from the UI thread: the next one when the current
    ''' closes (see SysTrayIcon_BalloonTipClosed).
    ''' </summary>
    Private Sub QueueNotification(msg As NotificationMessage)
        If InvokeRequired Then
            BeginInvoke(New Action(Of NotificationMessage)(AddressOf QueueNotification), msg)
            Exit Sub
        End If

        _notificationQueue.Enqueue(msg)
        If DisplayNotificationsAtStartupTimer.Tag Is Nothing AndAlso Not DisplayNotificationsAtStartupTimer.Enabled Then
            DisplayNotificationsAtStartupTimer.Interval = 1000
            DisplayNotificationsAtStartupTimer.Enabled = True
        End If
    End Sub

    Private Sub ShowNextNotification()
        Do While _notificationQueue.Count > 0
            Dim msg = _notificationQueue.Dequeue()
            If msg.Key = NotificationMessage.Keys.Silent Then Continue Do

            _myTraceSource.TraceEvent(TraceEventType.Information, 0, "Notification {0}: {1}", msg.Key, msg.Body)
            DisplayNotificationsAtStartupTimer.Tag = msg
            SysTrayIcon.ShowBalloonTip(siteSettings.PeriodToDisplayBalloonTips, msg.Caption, msg.Body, msg.Icon)
            ' Mono raises no BalloonTipClosed when a tip times out: there it counts as closed then.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then
                DisplayNotificationsAtStartupTimer.Tag = Nothing
                DisplayNotificationsAtStartupTimer.Interval = siteSettings.PeriodToDisplayBalloonTips + 10000
                DisplayNotificationsAtStartupTimer.Enabled = True
            End If
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Brings the button, its menu, the tray icon and its tooltip into line with the licence,
    ''' the location, this user's alert and the appearance settings.
    ''' </summary>
    Private Sub RefreshAppearance()
        Dim theLicence = Licence.Fetch
        Select Case True
            Case Not theLicence.IsValid : PanicButton.OperationalStatus = ResizablePanicButton.OperationalStates.LicenceInvalid
            Case theLicence.HasExpired : PanicButton.OperationalStatus = ResizablePanicButton.OperationalStates.LicenceExpired
            Case _locationController.IsReceiveOnly : PanicButton.OperationalStatus = ResizablePanicButton.OperationalStates.ReceiveOnly
            Case Else : PanicButton.OperationalStatus = ResizablePanicButton.OperationalStates.Good
        End Select

        Dim trayIcon As Icon, tip As String
        Select Case True
            Case PanicButton.OperationalStatus = ResizablePanicButton.OperationalStates.LicenceInvalid
                trayIcon = My.Resources.nonlocalisable.licence_problem_systray : tip = My.Resources.localisable.MainForm_PanicButton_NoLicenceState_Tooltip
            Case PanicButton.OperationalStatus = ResizablePanicButton.OperationalStates.LicenceExpired
                trayIcon = My.Resources.nonlocalisable.licence_expired_systray : tip = My.Resources.localisable.MainForm_PanicButton_LicenceExpired_Tooltip
            Case PanicButton.OperationalStatus = ResizablePanicButton.OperationalStates.ReceiveOnly
                trayIcon = My.Resources.nonlocalisable.grey_systray : tip = My.Resources.localisable.MainForm_PanicButton_ReceiveOnly_Tooltip
            Case PanicButton.Phase = Emergency.Phases.Raised
                trayIcon = My.Resources.nonlocalisable.red_systray : tip = My.Resources.localisable.MainForm_PanicButton_DownState_Tooltip
            Case PanicButton.Phase = Emergency.Phases.Responding
                trayIcon = My.Resources.nonlocalisable.smiley_systray : tip = My.Resources.localisable.MainForm_PanicButton_AttendingState_Tooltip
            Case PanicButton.HeartCount <= 0
                trayIcon = My.Resources.nonlocalisable.grey_systray : tip = My.Resources.localisable.MainForm_PanicButton_NoColleagues_Tooltip
            Case Else
                trayIcon = My.Resources.nonlocalisable.green_systray : tip = My.Resources.localisable.MainForm_PanicButton_UpState_Tooltip
        End Select
        SysTrayIcon.Icon = trayIcon
        ' A tray icon's text holds at most 63 characters.
        SysTrayIcon.Text = Strings.Left(tip, 63)

        Dim active = _localEmergency IsNot Nothing AndAlso _localEmergency.Active
        Dim severalAlertTypes = CustomAlertsToolStripMenuItem.Visible
        Dim receiveOnly = PanicButton.OperationalStatus = ResizablePanicButton.OperationalStates.ReceiveOnly
        TriggerEmergencyToolStripMenuItem.Text = If(receiveOnly, My.Resources.localisable.MainForm_Menu_ReceiveOnly,
                                                    If(severalAlertTypes, My.Resources.localisable.MainForm_Menu_CustomAlert_Raise, My.Resources.localisable.MainForm_Menu_Raise))
        TriggerEmergencyToolStripMenuItem.Enabled = PanicButton.OperationalStatus = ResizablePanicButton.OperationalStates.Good AndAlso Not active
        AssistanceNoLongerRequiredToolStripMenuItem.Text = If(severalAlertTypes, My.Resources.localisable.MainForm_Menu_CustomAlert_Cancel, My.Resources.localisable.MainForm_Menu_Cancel)
        AssistanceNoLongerRequiredToolStripMenuItem.Enabled = active
        CustomAlertsToolStripMenuItem.Text = My.Resources.localisable.MainForm_Menu_CustomAlert
        CustomAlertsToolStripMenuItem.Enabled = Not active

        Dim uiMode = ralrobex.Configuration.user_settings.Fetch.UIMode
        NotificationAreaAndDesktopToolStripMenuItem.Checked = (uiMode = ralrobex.Misc.UIModes.DesktopAndSysTray)
        NotificationAreaOnlyToolStripMenuItem.Checked = (uiMode = ralrobex.Misc.UIModes.SysTrayOnly)
        _stayHidden = (uiMode = ralrobex.Misc.UIModes.SysTrayOnly)
        Me.Visible = Not (_stayHidden OrElse _sessionLocked)
    End Sub

    ''' <summary>
    ''' Every 5 seconds: register again if the Hub was not there, count the colleagues who could
    ''' respond (the button turns grey without them), and step the alert windows aside for the
    ''' screensaver.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If _IPMClient Is Nothing Then
            DoInstanceStart()
            If _IPMClient IsNot Nothing Then
                LoadCustomAlertMenuItemsAndSelectOne(_CrossAppSettings.CurrentCustomAlertKey)
                RefreshAppearance()
            End If
        End If

        If _IPMClient IsNot Nothing Then
            Dim reply = TryCast(_IPMClient.Send(IPM.Message.GetColleagueList.Prepare), IPM.Message.AckGetColleagueList)
            If reply Is Nothing Then
                ' The Hub is gone or has forgotten this instance: register again when it answers.
                If _serviceStatus <> ServiceStatus.Disconnected Then QueueNotification(NotificationMessage.ConnectionToServiceFailed())
                _serviceStatus = ServiceStatus.Disconnected
                _IPMServer.Dispose()
                _IPMServer = Nothing
                _IPMClient = Nothing
            Else
                _serviceStatus = ServiceStatus.Connected
                Dim available = reply.Colleagues.Cast(Of ColleagueListEntry).Count(
                    Function(c) Not String.IsNullOrEmpty(c.LocationName) AndAlso
                                Not LocationName.AreSame(c.LocationName, _locationController.LocationName) AndAlso
                                c.IsAvailableResponder(siteSettings.SecsBeforeSessionIsConsideredInactive))
                Dim heartCount = available + _CrossAppSettings.SyntheticColleagueAdjustment
                If heartCount <> PanicButton.HeartCount Then
                    PanicButton.HeartCount = heartCount
                    RefreshAppearance()
                End If
            End If
        End If

        Dim screensaverRunning = obrenix.lib.Misc.IsScreenSaverRunning
        If screensaverRunning <> _screensaverHasBeenActivated Then
            _screensaverHasBeenActivated = screensaverRunning
            For Each theForm In Application.OpenForms.OfType(Of ReportEmergencyV2Form).ToList
                If screensaverRunning Then theForm.YieldToScreensaver() Else theForm.RegainFromScreensaver()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Brings the open alert windows and the button to the front.
    ''' </summary>
    Private Sub SysTrayIcon_DoubleClick(sender As Object, e As EventArgs) Handles SysTrayIcon.DoubleClick
        For Each theForm In Application.OpenForms.OfType(Of ReportEmergencyV2Form).ToList
            theForm.Activate()
        Next
        If Me.Visible Then Me.Activate()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' A user's close is asked about (the question says what would be missed) and may be
    ''' barred for all users; then the Hub is told this instance has gone.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            If Not ralrobex.Configuration.all_users_settings.Fetch.AllowUsersToClose AndAlso Not IsAdministrator() Then
                e.Cancel = True
                Exit Sub
            End If

            Dim unactioned = Application.OpenForms.OfType(Of ReportEmergencyV2Form).Count(Function(f) f.ShouldAskForConfirmation)
            Dim question As String
            Select Case True
                Case _localEmergency IsNot Nothing AndAlso _localEmergency.Active : question = My.Resources.localisable.MainForm_FormClosing_EmergencyInProgress_AreYouSure_Message_Text
                Case unactioned > 1 : question = My.Resources.localisable.MainForm_FormClosing_EmergenciesUnactioned_AreYouSure_Message_Text
                Case unactioned = 1 : question = My.Resources.localisable.MainForm_FormClosing_EmergencyUnactioned_AreYouSure_Message_Text
                Case Else : question = My.Resources.localisable.MainForm_FormClosing_AreYouSure_Message_Text
            End Select
            If MessageBox.Show(Me, question, My.Resources.localisable.MainForm_FormClosing_AreYouSure_Message_Caption,
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        Timer1.Enabled = False
        If _globalHotkey IsNot Nothing Then _globalHotkey.UnRegister()
        If _IPMClient IsNot Nothing Then _IPMClient.Send(IPM.Message.InstanceEnd.Prepare)
        If _IPMServer IsNot Nothing Then _IPMServer.Dispose()
        _IPMClient = Nothing
        _IPMServer = Nothing
        SysTrayIcon.Visible = False
    End Sub

#End Region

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
