' A Windows Forms settings dialog. It loads station, user, shared-user, all-users and site
' configuration into its controls, lets the user change them, and writes them back only when the
' dialog is closed with OK. Load sets control limits and the administrator-only layout, then calls
' PopulateControls. FormClosing runs validation and a cross-field check before calling
' PersistControls. One flag, computed from membership of the Windows Administrators role, decides
' which controls are enabled and which settings get saved. Hardware switch list items carry their
' switch object in Tag, so the add and edit dialogs change those objects and PersistControls
' rebuilds the station's switch collection from the list.
Imports System.ComponentModel
Imports evtera.lib

Public Class SettingsForm
    Private _myTraceSource As New TraceSource("ralrobex")
    ''' <summary>
    ''' Evaluated once when the form instance is created from the current Windows identity. A role
    ''' change during the form's lifetime is not seen. It gates enabling in PopulateControls, Load
    ''' and the switch handlers, and what PersistControls writes.
    ''' </summary>
    Private _mayAmendAnySetting As Boolean = New Security.Principal.WindowsPrincipal(Security.Principal.WindowsIdentity.GetCurrent()).IsInRole(Security.Principal.WindowsBuiltInRole.Administrator)
    ''' <summary>
    ''' Image key given to every switch row by SetupHardwareSwitchListItem.
    ''' </summary>
    Private Const KEY_HARDWARE_SWITCH_IMAGE As String = "switch.png"

    Private _locationName As String
    ''' <summary>
    ''' Set by the caller before the form loads; PopulateControls copies it into the location
    ''' chooser. After an OK close, PersistControls overwrites it with the chooser's trimmed text,
    ''' so the caller reads the result back from here.
    ''' </summary>
    Public Property LocationName As String
        Get
            Return _locationName
        End Get
        Set(value As String)
            _locationName = value
        End Set
    End Property

    Private _host As evtera.lib.Configuration.host
    ''' <summary>
    ''' Must be set before Load, because PopulateControls reads it without a null check.
    ''' PersistControls changes Portability and LocationNameUserPermissions on this same object but
    ''' never persists it; the form also hands it to the switch dialogs.
    ''' </summary>
    Public Property Host As evtera.lib.Configuration.host
        Get
            Return _host
        End Get
        Set(value As evtera.lib.Configuration.host)
            _host = value
        End Set
    End Property

    ''' <summary>
    ''' Backed entirely by the check marks in SoundsMenu, whose item Tags hold custom alert keys.
    ''' Get returns the Tag of the first checked item, or Nothing when no item is checked or the
    ''' menu is empty. Set ticks each item whose Tag equals the value and unticks the rest, so an
    ''' unknown key leaves nothing checked.
    ''' </summary>
    Public Property AlertSoundToTest As String
        Get
            For Each anItem As ToolStripMenuItem In SoundsMenu.Items
                If anItem.Checked Then
                    Return anItem.Tag
                End If
            Next
            Return Nothing
        End Get
        Set(value As String)
            For Each anItem As ToolStripMenuItem In SoundsMenu.Items
                anItem.Checked = (anItem.Tag = value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Returns True when no key is chosen, or when the chosen combination equals the one already
    ''' stored in shared user settings. Only otherwise does it ask Hotkey.Available with this form's
    ''' Handle. For example, F9 with Ctrl ticked, while F9+Ctrl is stored, returns True without
    ''' probing. The selected item must be a Keys member name for Enum.Parse to succeed.
    ''' </summary>
    Private Function HotkeyAvailable() As Boolean
        Dim pressedKey As Keys = [Enum].Parse(GetType(Keys), TriggeredByHotKeyField.SelectedItem)
        ' Comparing an enum with Nothing compares it with zero, which is Keys.None.
        If pressedKey = Nothing Then
            Return True
        End If
        Dim plusModifiers As New HotkeyAndModifiers(pressedKey,
                                                    TriggeredByHotkeyPlusAltField.Checked,
                                                    TriggeredByHotkeyPlusCtrlField.Checked,
                                                    TriggeredByHotkeyPlusShiftField.Checked)
        If plusModifiers.Equals(evtera.lib.Configuration.shared_user_settings.Fetch.TriggeredByHotkeyAndModifiers) Then
            ' Proposed hotkey is already reserved for our use (on this station).  
            Return True
        Else
            Return (evtera.control.lib.Hotkey.Available(Handle, plusModifiers))
        End If
    End Function

    ''' <summary>
    ''' Reads a site configuration file through SiteConfigurationServer and parses it as XML. Any
    ''' parse failure traces, shows a message and returns before local configuration changes. A file
    ''' is accepted only if no local copy exists or its LastModified is strictly later than the
    ''' local LastWriteTime. MainForm.DoSetSiteConfiguration stores it, and the last-modified label
    ''' is then refreshed.
    ''' </summary>
    Private Sub ImportSiteConfiguration(fromFileName As String)
        Dim theProposedContents As evtera.lib.Configuration.site_settings
        Dim theServer = New evtera.lib.SiteConfigurationServer(New Uri(fromFileName))
        Try
            theProposedContents = evtera.lib.Configuration.site_settings.FromXML(theServer.Data)
        Catch ex As evtera.lib.SiteConfigurationFileDecryptionException
            _myTraceSource.TraceEvent(TraceEventType.Warning, 0, "Site configuration file ({0}) could not be imported: {1}", fromFileName, ex)
            MessageBox.Show(Me,
                            My.Resources.localisable.SettingsForm_ImportSettingsFile_InvalidContentsText,
                            My.Resources.localisable.SettingsForm_ImportSettingsFile_InvalidContentsCaption,
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Catch ex As Exception
            _myTraceSource.TraceEvent(TraceEventType.Warning, 0, "Site configuration file ({0}) could not be imported: {1}", fromFileName, ex)
            MessageBox.Show(Me,
                            String.Format(My.Resources.localisable.SettingsForm_ImportSettingsFile_FileNotImportedText, ex.Message),
                            My.Resources.localisable.SettingsForm_ImportSettingsFile_FileNotImportedCaption,
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        Dim mostRecentContents = evtera.lib.Configuration.site_settings.Fetch
        Dim newerThanLocalCopy As Boolean
        If mostRecentContents.Exists Then
            ' Equal timestamps count as not newer. A file one hour older than the local copy is
            ' rejected, with both times shown and nothing changed.
            newerThanLocalCopy = (theServer.LastModified > mostRecentContents.LastWriteTime)
        Else
            newerThanLocalCopy = True
        End If
        If Not newerThanLocalCopy Then
            MessageBox.Show(Me,
                            String.Format(My.Resources.localisable.SettingsForm_ImportSettingsFile_FileIsOlderWarningText, vbCrLf, mostRecentContents.LastWriteTime, theServer.LastModified),
                            My.Resources.localisable.SettingsForm_ImportSettingsFile_FileIsOlderWarningCaption,
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Finally restores the cursor even if storing throws. The exception is not caught here, so
        ' it propagates to the button handler.
        Cursor.Current = Cursors.WaitCursor
        Try
            ' Persist the recently imported configuration on *this* host.
            MainForm.DoSetSiteConfiguration(theServer)
        Finally : Cursor.Current = Cursors.Default
        End Try
        PopulateSiteSettingsLastModifiedField()
        MessageBox.Show(My.Resources.localisable.SettingsForm_ImportSettingsFile_SuccessText,
                        My.Resources.localisable.SettingsForm_ImportSettingsFile_SuccessCaption,
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Fills a new item or refreshes an edited one. Clearing sub-items first stops an edit from
    ''' appending duplicate columns. After the text, the columns are added as location, then enabled
    ''' state. Tag holds the switch object itself, which EditItem, RemoveItem, PortsWithSwitches and
    ''' PersistControls all read back.
    ''' </summary>
    Private Sub SetupHardwareSwitchListItem(theItem As System.Windows.Forms.ListViewItem, forSwitch As evtera.lib.Configuration.hardware_switch)
        theItem.SubItems.Clear()
        theItem.Text = forSwitch.Description
        theItem.ImageKey = KEY_HARDWARE_SWITCH_IMAGE
        theItem.Tag = forSwitch
        ' A switch that shadows the console shows the localised implicit-location text instead of
        ' its own LocationName.
        If forSwitch.ShadowsConsole Then
            theItem.SubItems.Add(My.Resources.localisable.SettingsForm_HardwareSwitchLocationIsImplicit_Text)
        Else
            theItem.SubItems.Add(forSwitch.LocationName)
        End If
        If forSwitch.Enabled Then
            theItem.SubItems.Add(My.Resources.localisable.SettingsForm_HardwareSwitchIsEnabled_Text)
        Else
            theItem.SubItems.Add(My.Resources.localisable.SettingsForm_HardwareSwitchIsDisabled_Text)
        End If
    End Sub

    ''' <summary>
    ''' A LastWriteTime equal to Nothing means the default date, taken as no local site settings.
    ''' Otherwise the label shows the localised time in the full "F" pattern, and the tooltip shows
    ''' the raw LastWriteTime with " UTC" appended.
    ''' </summary>
    Private Sub PopulateSiteSettingsLastModifiedField()
        If evtera.lib.Configuration.site_settings.Fetch.LastWriteTime = Nothing Then
            SiteSettingsLastModifiedField.Text = "Not found"
            ToolTip1.SetToolTip(SiteSettingsLastModifiedField, String.Empty)
        Else
            SiteSettingsLastModifiedField.Text = evtera.lib.Configuration.site_settings.Fetch.LocalisedLastWriteTime.ToString("F")
            ToolTip1.SetToolTip(SiteSettingsLastModifiedField, evtera.lib.Configuration.site_settings.Fetch.LastWriteTime.ToString("F") & " UTC")
        End If
    End Sub

    ''' <summary>
    ''' Copies every stored setting into the controls; Load calls it after the Transparency range is
    ''' set. Some assignments raise change events while it runs. Setting TransparencyField pushes
    ''' the value live to MainForm, and binding the alert picker runs the location warning check.
    ''' </summary>
    Private Sub PopulateControls()
        Dim locationHistoryTable = New evtera.data.Schema.locationHistoryItemDataTable
        ' The history table is built from this host's name plus site and station settings.
        ' PersistControls later writes it back through ChooseLocationControl1.History.
        locationHistoryTable.Populate(MySession.HostName, evtera.lib.Configuration.site_settings.Fetch, evtera.lib.Configuration.station_settings.Fetch)
        ChooseLocationControl1.History = locationHistoryTable
        ChooseLocationControl1.LocationName = _locationName
        ' The checkbox is ticked only for Portability Fixed. PersistControls maps ticked back to
        ' Fixed and unticked to Movable, so any other mode is saved as Movable.
        ChooseLocationControl1.DontAskAgain = (_host.Portability = evtera.lib.Misc.PortabilityModes.Fixed)
        If _mayAmendAnySetting Then
            ' Administrators always get SelectFromList and ModifyList here, whatever the host grants users.
            ChooseLocationControl1.Permissions = evtera.lib.Misc.LocationNamePermissions.SelectFromList + evtera.lib.Misc.LocationNamePermissions.ModifyList
            ClearLocationHistoryButton.Enabled = True
        Else
            ChooseLocationControl1.Permissions = _host.LocationNameUserPermissions
            ' Non-administrators may clear history only if the host grants the ModifyList bit.
            ClearLocationHistoryButton.Enabled = (_host.LocationNameUserPermissions And evtera.lib.Misc.LocationNamePermissions.ModifyList) > 0
        End If

        ' Non-administrators still see the stored values in these three fields but cannot change
        ' them, and PersistControls skips them.
        AllowCloseField.Enabled = _mayAmendAnySetting
        AllowContextMenuField.Enabled = _mayAmendAnySetting
        UserPermissionsField.Enabled = _mayAmendAnySetting

        With Configuration.all_users_settings.Fetch
            AllowCloseField.Checked = .AllowUsersToClose
            AllowContextMenuField.Checked = .AllowContextMenu
        End With

        ' The first true case wins. None gives index 0, exactly SelectFromList gives 1, and any value
        ' with the ModifyList bit gives 2. A value matching none of these leaves the index at -1, and
        ' PersistControls then keeps the host's value unchanged. The index order must match the
        ' three items in UserPermissionsField.
        Select Case True
            Case _host.LocationNameUserPermissions = evtera.lib.Misc.LocationNamePermissions.None
                UserPermissionsField.SelectedIndex = 0
            Case _host.LocationNameUserPermissions = evtera.lib.Misc.LocationNamePermissions.SelectFromList
                UserPermissionsField.SelectedIndex = 1
            Case (_host.LocationNameUserPermissions And evtera.lib.Misc.LocationNamePermissions.ModifyList) > 0
                UserPermissionsField.SelectedIndex = 2
        End Select

        With Configuration.user_settings.Fetch
            ' When UIMode is neither value, both radio buttons stay unticked. PersistControls then
            ' saves SysTrayOnly, because it only tests the DesktopAndSysTray button.
            SystemTrayAndDesktopField.Checked = (.UIMode = Misc.UIModes.DesktopAndSysTray)
            SystemTrayOnlyField.Checked = (.UIMode = Misc.UIModes.SysTrayOnly)
            ' Load sets the 30 to 100 range before this call. The assignment also fires
            ' TransparencyField_ValueChanged when the value changes.
            TransparencyField.Value = .Transparency
        End With

        With evtera.lib.Configuration.shared_user_settings.Fetch
            DisplayNameField.Text = .MyDisplayName
            PlayAlarmSoundsField.Checked = .PlayAlarmSound
            TriggeredByHotkeyPlusAltField.Checked = .TriggeredByHotkeyAndModifiers.Alt
            TriggeredByHotkeyPlusCtrlField.Checked = .TriggeredByHotkeyAndModifiers.Ctrl
            TriggeredByHotkeyPlusShiftField.Checked = .TriggeredByHotkeyAndModifiers.Shift
            ' Items in this list must be Keys member names, because HotkeyAvailable,
            ' PersistControls and the Validating handler parse them back with Enum.Parse. Changing
            ' the selection fires SelectedIndexChanged, which enables or disables the modifier
            ' boxes.
            TriggeredByHotKeyField.SelectedItem = .TriggeredByHotkeyAndModifiers.KeyOnly.ToString
        End With

        ' Clearing first stops a repeated call from duplicating rows. The rows follow the
        ' enumeration order of the station's switch collection.
        HardwareSwitchesListView.Items.Clear()
        With evtera.lib.Configuration.station_settings.Fetch
            For Each aSwitch In .HardwareSwitches.Values
                Dim anItem = New ListViewItem
                SetupHardwareSwitchListItem(anItem, aSwitch)
                HardwareSwitchesListView.Items.Add(anItem)
            Next
        End With
        AddHardwareSwitchButton.Enabled = _mayAmendAnySetting
        EditHardwareSwitchButton.Enabled = _mayAmendAnySetting
        RemoveHardwareSwitchButton.Enabled = _mayAmendAnySetting

        PopulateSiteSettingsLastModifiedField()
        Dim theLicence = Licence.Fetch
        ' The management website link and the download button are enabled only when the licence is
        ' both complete and verified.
        If theLicence.IsComplete AndAlso theLicence.IsVerified Then
            SiteSettingsLinkToManagementWebsite.Enabled = True
            SiteSettingsDownloadNowButton.Enabled = True
        Else
            SiteSettingsLinkToManagementWebsite.Enabled = False
            SiteSettingsDownloadNowButton.Enabled = False
        End If

        Dim theSiteSettings = evtera.lib.Configuration.site_settings.Fetch
        Dim thoseCustomAlerts = theSiteSettings.customAlertsList
        ' With no custom alerts, this code leaves the picker alone. PersistControls then keeps the
        ' stored DefaultCustomAlertKey, because it only writes one when an item is selected.
        If thoseCustomAlerts.Count > 0 Then
            DefaultCustomAlertLabel.Visible = True
            DefaultCustomAlertPicker.Visible = True
            DefaultCustomAlertPicker.DisplayMember = NameOf(evtera.lib.Configuration.custom_alert.DisplayName)
            DefaultCustomAlertPicker.ValueMember = NameOf(evtera.lib.Configuration.custom_alert.Key)
            ' DisplayMember and ValueMember are set before DataSource, so binding resolves them
            ' against custom_alert. Binding can raise SelectedValueChanged, which refreshes the
            ' location warning.
            DefaultCustomAlertPicker.DataSource = New BindingSource(thoseCustomAlerts.ArraySequencedForDisplay, Nothing)

            Dim theDefaultCustomAlertKey As String = evtera.lib.Configuration.shared_user_settings.Fetch.DefaultCustomAlertKey
            If theDefaultCustomAlertKey IsNot Nothing Then
                ' A stored key that cannot be applied is only traced as a warning, and loading
                ' continues.
                Try
                    DefaultCustomAlertPicker.SelectedValue = theDefaultCustomAlertKey
                Catch ex As Exception
                    _myTraceSource.TraceEvent(TraceEventType.Warning, 0, "Default custom alert ({0}) not found in site settings", theDefaultCustomAlertKey)
                End Try
            End If
        End If

        ' Each item's Tag is the alert key that AlertSoundToTest reads. No item starts checked, so
        ' AlertSoundToTest returns Nothing until the user picks one from the menu.
        SoundsMenu.Items.Clear()
        For Each anAlertType In thoseCustomAlerts.ArraySequencedForDisplay
            Dim anItem = New ToolStripMenuItem(anAlertType.DisplayNameShortcutCharEscaped)
            anItem.Tag = anAlertType.Key
            SoundsMenu.Items.Add(anItem)
        Next
        ' The split arrow that opens the sounds menu is shown only when at least one sound item
        ' exists.
        TestAlarmSoundButton.ShowSplit = SoundsMenu.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Writes the controls back in this order: location history and station settings, location and
    ''' portability, the administrator-only all-users and permission settings, per-user settings,
    ''' shared user settings, then, for administrators only, the hardware switch list. Each group is
    ''' fetched and persisted on its own. Only FormClosing calls it, after validation has passed.
    ''' </summary>
    Private Sub PersistControls()
        Dim theStationSettings = evtera.lib.Configuration.station_settings.Fetch
        ChooseLocationControl1.History.Persist(theStationSettings, MySession.HostName)
        theStationSettings.Persist()
        ' Trimmed, so " Lab 2 " is returned to the caller as "Lab 2".
        _locationName = ChooseLocationControl1.LocationName.Trim()
        If ChooseLocationControl1.DontAskAgain Then
            _host.Portability = evtera.lib.Misc.PortabilityModes.Fixed
        Else
            _host.Portability = evtera.lib.Misc.PortabilityModes.Movable
        End If
        If _mayAmendAnySetting Then
            With Configuration.all_users_settings.Fetch
                .AllowUsersToClose = AllowCloseField.Checked
                .AllowContextMenu = AllowContextMenuField.Checked
                .Persist()
            End With
            Select Case UserPermissionsField.SelectedIndex
                Case 0
                    _host.LocationNameUserPermissions = evtera.lib.Misc.LocationNamePermissions.None
                Case 1
                    _host.LocationNameUserPermissions = evtera.lib.Misc.LocationNamePermissions.SelectFromList
                Case 2
                    _host.LocationNameUserPermissions =
                        evtera.lib.Misc.LocationNamePermissions.SelectFromList + evtera.lib.Misc.LocationNamePermissions.ModifyList
            End Select
        End If

        With Configuration.user_settings.Fetch
            If SystemTrayAndDesktopField.Checked Then
                .UIMode = Misc.UIModes.DesktopAndSysTray
            Else
                .UIMode = Misc.UIModes.SysTrayOnly
            End If
            .Transparency = TransparencyField.Value
            .Persist()
        End With
        With evtera.lib.Configuration.shared_user_settings.Fetch
            .MyDisplayName = DisplayNameField.Text.Trim
            .PlayAlarmSound = PlayAlarmSoundsField.Checked
            ' When the key is None, the modifier boxes are disabled but their Checked state is
            ' still stored with Keys.None.
            Dim thePlusModifiers As New HotkeyAndModifiers([Enum].Parse(GetType(Keys), TriggeredByHotKeyField.SelectedItem),
                                                       TriggeredByHotkeyPlusAltField.Checked,
                                                       TriggeredByHotkeyPlusCtrlField.Checked,
                                                       TriggeredByHotkeyPlusShiftField.Checked)
            .TriggeredByHotkeyAndModifiers = thePlusModifiers
            ' SelectedItem is late-bound to custom_alert here. With no selection, the previously
            ' stored default key is kept.
            If DefaultCustomAlertPicker.SelectedItem IsNot Nothing Then
                .DefaultCustomAlertKey = DefaultCustomAlertPicker.SelectedItem.Key
            End If
            .Persist()
        End With

        If _mayAmendAnySetting Then
            With evtera.lib.Configuration.station_settings.Fetch
                ' Rebuilt from the list view in list order. Rows removed in the dialog disappear
                ' from station settings, and switches edited in place are saved because each Tag
                ' is the same object the dialogs changed.
                .HardwareSwitches.Clear()
                For Each anItem As System.Windows.Forms.ListViewItem In HardwareSwitchesListView.Items
                    Dim aHardwareSwitch As evtera.lib.Configuration.hardware_switch = anItem.Tag
                    .HardwareSwitches.Add(aHardwareSwitch.Id, aHardwareSwitch)
                Next
                .Persist()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Only an OK close is checked and saved; any other result closes without writing anything.
    ''' ValidateChildren runs the location, display name and hotkey Validating handlers. A
    ''' permission index of 0 (users may not change location) also requires DontAskAgain to be
    ''' ticked; otherwise a warning is shown and the close is cancelled, even if validation already
    ''' failed.
    ''' </summary>
    Private Sub SettingsForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult = DialogResult.OK Then
            e.Cancel = Not Me.ValidateChildren
            If UserPermissionsField.SelectedIndex = 0 AndAlso Not ChooseLocationControl1.DontAskAgain Then
                MessageBox.Show(Me, My.Resources.localisable.SettingsForm_InvalidCombinationOfSettings_Text,
                                My.Resources.localisable.SettingsForm_InvalidCombinationOfSettings_Caption,
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                e.Cancel = True
            End If
            If Not e.Cancel Then
                PersistControls()
            End If
        End If
    End Sub

    Private Sub SettingsForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Icon = evtera.control.lib.PublicResource.ralrobex
        TransparencyField.Minimum = 30
        TransparencyField.Maximum = 100
        ' Invalid fields show their ErrorProvider message but focus may still leave them.
        ' FormClosing's ValidateChildren is what blocks saving invalid input.
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange

        Me.ActiveControl = DisplayNameField

        AdministratorOnlyInfoPanel1.Visible = Not _mayAmendAnySetting
        AdministratorOnlyInfoPicture2.Visible = Not _mayAmendAnySetting
        AdministratorOnlyInfoLabel2.Visible = Not _mayAmendAnySetting
        ' For non-administrators, the permissions group box is moved to sit 8 pixels below the
        ' now-visible administrator notice.
        If Not _mayAmendAnySetting Then
            UsersMayGroupBox.Top = AdministratorOnlyInfoLabel2.Bottom + 8
        End If

        PopulateControls()
    End Sub

    ''' <summary>
    ''' Acts as a live preview: MainForm's out-of-focus transparency changes as the control moves,
    ''' including while PopulateControls sets the stored value.
    ''' </summary>
    Private Sub TransparencyField_ValueChanged(sender As Object, e As EventArgs) Handles TransparencyField.ValueChanged
        MainForm.TransparencyWhenOutOfFocus = TransparencyField.Value
    End Sub

    Private Sub ChooseLocationControl1_Validated(sender As Object, e As EventArgs) Handles ChooseLocationControl1.Validated
        ErrorProvider1.SetError(ChooseLocationControl1.NameField, String.Empty)
    End Sub

    ''' <summary>
    ''' The error text lists the reserved characters separated by spaces. The matching Validated
    ''' handler clears it once the chooser becomes valid.
    ''' </summary>
    Private Sub ChooseLocationControl1_Validating(sender As Object, e As CancelEventArgs) Handles ChooseLocationControl1.Validating
        If Not ChooseLocationControl1.IsValid Then
            e.Cancel = True
            ChooseLocationControl1.NameField.SelectAll()
            ErrorProvider1.SetError(ChooseLocationControl1.NameField, String.Format(My.Resources.localisable.ChooseLocationForm_ShortDescriptionRequired, String.Join(" ", evtera.lib.Misc.ReservedChars())))
        End If
    End Sub

    ''' <summary>
    ''' Re-checks whether the default alert type may be raised at the newly typed location.
    ''' </summary>
    Private Sub ChooseLocationControl1_LocationNameChanged(sender As Object, e As EventArgs) Handles ChooseLocationControl1.LocationNameChanged
        RefreshAppearanceOfAlertTypeAtLocationWarning(DefaultCustomAlertPicker.SelectedItem, ChooseLocationControl1.LocationName)
    End Sub

    ''' <summary>
    ''' PlayerFor is called outside the Try, so only failures from Play and the message boxes reach
    ''' the warning dialog.
    ''' </summary>
    Private Sub TestAlarmSoundButton_Click(sender As Object, e As EventArgs) Handles TestAlarmSoundButton.Click
        Dim thePlayer = evtera.control.lib.Sound.PlayerFor(AlertSoundToTest)
        Try
            thePlayer.Play()
            Dim theText = String.Format(My.Resources.localisable.SettingsForm_TestAlarmSoundButton_Message_Text, vbCrLf)
            MessageBox.Show(Me, theText,
                            My.Resources.localisable.SettingsForm_TestAlarmSoundButton_Message_Caption,
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            Dim theText = String.Format(My.Resources.localisable.SettingsForm_TestAlarmSoundButton_Message_Cannot_Play_Text, vbCrLf, ex.Message)
            MessageBox.Show(Me, theText,
                            My.Resources.localisable.SettingsForm_TestAlarmSoundButton_Message_Cannot_Play_Caption,
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub TriggeredByHotKeyField_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TriggeredByHotKeyField.SelectedIndexChanged
        ' At index 0 the three modifier boxes are disabled, but their Checked state is left as it
        ' was.
        TriggeredByHotkeyPlusAltField.Enabled = TriggeredByHotKeyField.SelectedIndex <> 0
        TriggeredByHotkeyPlusCtrlField.Enabled = TriggeredByHotKeyField.SelectedIndex <> 0
        TriggeredByHotkeyPlusShiftField.Enabled = TriggeredByHotKeyField.SelectedIndex <> 0
    End Sub

    ''' <summary>
    ''' One handler serves all four hotkey controls. The error is always anchored to the Shift
    ''' checkbox, so setting it and clearing it act on the same control.
    ''' </summary>
    Private Sub TriggeredByHotKeyField_Validated(sender As Object, e As EventArgs) Handles TriggeredByHotkeyPlusAltField.Validated,
                                                                                           TriggeredByHotkeyPlusCtrlField.Validated,
                                                                                           TriggeredByHotkeyPlusShiftField.Validated,
                                                                                           TriggeredByHotKeyField.Validated
        ErrorProvider1.SetError(TriggeredByHotkeyPlusShiftField, String.Empty)
    End Sub

    ''' <summary>
    ''' Runs when any of the four hotkey controls validates, so changing a key or any modifier
    ''' re-checks the whole combination. The message shows the rejected combination through its
    ''' ToString.
    ''' </summary>
    Private Sub TriggeredByHotKeyField_Validating(sender As Object, e As CancelEventArgs) Handles TriggeredByHotkeyPlusAltField.Validating,
                                                                                                  TriggeredByHotkeyPlusCtrlField.Validating,
                                                                                                  TriggeredByHotkeyPlusShiftField.Validating,
                                                                                                  TriggeredByHotKeyField.Validating
        If Not HotkeyAvailable() Then
            e.Cancel = True
            Dim theProspectiveCombo = New HotkeyAndModifiers([Enum].Parse(GetType(Keys), TriggeredByHotKeyField.SelectedItem),
                                                             TriggeredByHotkeyPlusAltField.Checked,
                                                             TriggeredByHotkeyPlusCtrlField.Checked,
                                                             TriggeredByHotkeyPlusShiftField.Checked)
            ErrorProvider1.SetError(TriggeredByHotkeyPlusShiftField,
                                    String.Format(My.Resources.localisable.SettingsForm_Validation_Failed_Hotkey_In_Use, theProspectiveCombo.ToString))
        End If
    End Sub

    ''' <summary>
    ''' Collects the "port" connection parameter of every RS232 switch in the list view, including
    ''' rows added or edited but not yet saved. The add and edit dialogs receive it as
    ''' ReservedPorts.
    ''' </summary>
    Private Function PortsWithSwitches() As String()
        Dim Result As New List(Of String)
        For Each aHardwareSwitchItem As System.Windows.Forms.ListViewItem In HardwareSwitchesListView.Items
            Dim aHardwareSwitch = CType(aHardwareSwitchItem.Tag, evtera.lib.Configuration.hardware_switch)
            If aHardwareSwitch.SwitchType = evtera.lib.Misc.HardwareSwitchTypes.RS232 Then
                Result.Add(aHardwareSwitch.ConnectionParameters("port"))
            End If
        Next
        Return Result.ToArray
    End Function

#Region "Hardware Physical Switches"

    ''' <summary>
    ''' New switches start as RS232 and shadowing the console. The dialog edits this object
    ''' directly. Cancel returns before a row is added, and Using still disposes the dialog on that
    ''' early Return.
    ''' </summary>
    Private Sub AddItem()
        Dim aSwitch = New evtera.lib.Configuration.hardware_switch
        With aSwitch
            .SwitchType = evtera.lib.Misc.HardwareSwitchTypes.RS232
            .ShadowConsole()
        End With
        Using theSwitchSettingsForm As New HardwareSwitchSettingsForm
            theSwitchSettingsForm.Switch = aSwitch
            theSwitchSettingsForm.Host = _host
            theSwitchSettingsForm.ReservedPorts = PortsWithSwitches()
            If theSwitchSettingsForm.ShowDialog(Me) <> DialogResult.OK Then Return
        End Using
        Dim newItem = New ListViewItem
        SetupHardwareSwitchListItem(newItem, aSwitch)
        HardwareSwitchesListView.Items.Add(newItem)
    End Sub

    ''' <summary>
    ''' Only the first selected row is edited. The dialog changes the switch held in its Tag, and
    ''' after OK the row is redrawn from that same object.
    ''' </summary>
    Private Sub EditItem()
        If HardwareSwitchesListView.SelectedItems.Count = 0 Then
            MessageBox.Show(Me,
                            My.Resources.localisable.SettingsForm_SelectASwitchFirst_Message_Text,
                            My.Resources.localisable.SettingsForm_SelectASwitchFirst_Message_Caption,
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim anItem As ListViewItem = HardwareSwitchesListView.SelectedItems(0)
        Using theSwitchSettingsForm As New HardwareSwitchSettingsForm
            theSwitchSettingsForm.Switch = anItem.Tag
            theSwitchSettingsForm.Host = _host
            theSwitchSettingsForm.ReservedPorts = PortsWithSwitches()
            If theSwitchSettingsForm.ShowDialog(Me) <> DialogResult.OK Then Return
        End Using
        SetupHardwareSwitchListItem(anItem, anItem.Tag)
    End Sub

    ''' <summary>
    ''' Only switch types accepted by UserAdministeredSwitchType can be removed. Removal affects the
    ''' list view only until PersistControls rebuilds station settings on an OK close.
    ''' </summary>
    Private Sub RemoveItem()
        If HardwareSwitchesListView.SelectedItems.Count = 0 Then
            MessageBox.Show(Me,
                            My.Resources.localisable.SettingsForm_SelectASwitchFirst_Message_Text,
                            My.Resources.localisable.SettingsForm_SelectASwitchFirst_Message_Caption,
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim anItem As ListViewItem = HardwareSwitchesListView.SelectedItems(0)
        Dim aHardwareSwitch = CType(anItem.Tag, evtera.lib.Configuration.hardware_switch)
        If Not evtera.lib.Misc.UserAdministeredSwitchType(aHardwareSwitch.SwitchType) Then
            MessageBox.Show(Me,
                            My.Resources.localisable.SettingsForm_SwitchCannotBeDeleted_Message_Text,
                            My.Resources.localisable.SettingsForm_SwitchCannotBeDeleted_Message_Caption,
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            HardwareSwitchesListView.Items.Remove(anItem)
        End If
    End Sub

    Private Sub HardwareSwitchesListView_DoubleClick(sender As Object, e As EventArgs) Handles HardwareSwitchesListView.DoubleClick
        ' Double-click bypasses the disabled Edit button, so the administrator check is repeated
        ' here.
        If Not _mayAmendAnySetting Then Exit Sub
        EditItem()
    End Sub

    Private Sub AddHardwareSwitchButton_Click(sender As Object, e As EventArgs) Handles AddHardwareSwitchButton.Click
        AddItem()
    End Sub

    Private Sub EditHardwareSwitchButton_Click(sender As Object, e As EventArgs) Handles EditHardwareSwitchButton.Click
        EditItem()
    End Sub

    Private Sub RemoveHardwareSwitchButton_Click(sender As Object, e As EventArgs) Handles RemoveHardwareSwitchButton.Click
        RemoveItem()
    End Sub

    Private Sub GetMoreSwitchesLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles GetMoreSwitchesLabel.LinkClicked
        Dim sInfo = New ProcessStartInfo(My.Resources.localisable.SettingsForm_GetMoreSwitchesLabel_URL) With {
            .UseShellExecute = True
        }
        Process.Start(sInfo)
    End Sub

    Private Sub HardwareSwitchesListView_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles HardwareSwitchesListView.ItemSelectionChanged
        ' Both buttons follow only the administrator flag, whatever the selection. EditItem and
        ' RemoveItem handle an empty selection with their own message.
        EditHardwareSwitchButton.Enabled = _mayAmendAnySetting
        RemoveHardwareSwitchButton.Enabled = _mayAmendAnySetting
    End Sub

    Private Sub ClearLocationHistoryButton_Click(sender As Object, e As EventArgs) Handles ClearLocationHistoryButton.Click
        ' Clears the history held by the chooser; it reaches station settings only through
        ' PersistControls.
        ChooseLocationControl1.ClearLocationHistory()
    End Sub

#End Region

#Region "Central Configuration"

    Private Sub SiteSettingsLinkToManagementWebsite_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles SiteSettingsLinkToManagementWebsite.LinkClicked
        Dim gSettings = evtera.lib.Configuration.global_settings.Fetch
        ' Opens the URI from global settings through the shell, so the default browser handles it.
        Dim sInfo = New ProcessStartInfo(gSettings.MyEVTERADotCom.AbsoluteUri) With {
            .UseShellExecute = True
        }
        Process.Start(sInfo)
    End Sub

    Private Sub SiteSettingsDownloadNowButton_Click(sender As Object, e As EventArgs) Handles SiteSettingsDownloadNowButton.Click
        Cursor.Current = Cursors.WaitCursor
        Try
            ' The download goes through MainForm. The label is then refreshed and the cursor
            ' restored even if the refresh throws.
            MainForm.DoRefresh(evtera.lib.Misc.RefreshOptions.SiteSettings)
            PopulateSiteSettingsLastModifiedField()
        Finally : Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub SiteSettingsImportButton_Click(sender As Object, e As EventArgs) Handles SiteSettingsImportButton.Click
        If OpenFileDialog1.ShowDialog = DialogResult.OK Then
            ImportSiteConfiguration(OpenFileDialog1.FileName)
        End If
    End Sub

#End Region

#Region "Warn if alert type cannot be raised at specified location"

    ''' <summary>
    ''' Returns early when there is no alert type or no location name, leaving the warning's
    ''' visibility as it was. Otherwise a LocationController for this host and location decides
    ''' whether the alert key is among the alerts it can raise. The label text is updated even when
    ''' the warning is hidden.
    ''' </summary>
    Private Sub RefreshAppearanceOfAlertTypeAtLocationWarning(forAlertType As evtera.lib.Configuration.custom_alert, atLocationName As String)
        If forAlertType Is Nothing OrElse String.IsNullOrEmpty(atLocationName) Then Return
        Dim locationController = New evtera.control.lib.LocationController(False, MySession.HostName, atLocationName)
        Dim locationAllowsAlert = locationController.CustomAlertsICanRaise.ContainsKey(forAlertType.Key)
        AlertTypeMightNotBePermittedPicture.Visible = Not locationAllowsAlert
        AlertTypeMightNotBePermittedLabel.Visible = Not locationAllowsAlert
        AlertTypeMightNotBePermittedLabel.Text = String.Format(My.Resources.localisable.SettingsForm_AlertTypeMightNotBePermittedLabel_Text, forAlertType.DisplayName, atLocationName)
    End Sub

    ''' <summary>
    ''' SelectedItem is late-bound to custom_alert. It is re-checked against the chooser's current
    ''' location name.
    ''' </summary>
    Private Sub DefaultCustomAlertPicker_SelectedValueChanged(sender As Object, e As EventArgs) Handles DefaultCustomAlertPicker.SelectedValueChanged
        RefreshAppearanceOfAlertTypeAtLocationWarning(DefaultCustomAlertPicker.SelectedItem, ChooseLocationControl1.LocationName)
    End Sub

#End Region

    Private Sub DisplayNameField_Validated(sender As Object, e As EventArgs) Handles DisplayNameField.Validated
        ErrorProvider1.SetError(DisplayNameField, String.Empty)
    End Sub

    Private Sub DisplayNameField_Validating(sender As Object, e As CancelEventArgs) Handles DisplayNameField.Validating
        ' Shows the same reserved-character list as the location check. The Validated handler
        ' clears the error once the text is acceptable.
        If evtera.lib.Misc.ContainsReservedChars(DisplayNameField.Text) Then
            e.Cancel = True
            DisplayNameField.SelectAll()
            Dim reserved = String.Join(" ", evtera.lib.Misc.ReservedChars())
            ErrorProvider1.SetError(DisplayNameField, String.Format(My.Resources.localisable.SettingsForm_DisplayNameField_ValidationError, reserved))
        End If
    End Sub

    Private Sub SoundsMenu_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles SoundsMenu.ItemClicked
        ' Selecting a menu item makes it the only checked sound.
        AlertSoundToTest = e.ClickedItem.Tag
    End Sub

    Private Sub SoundsMenu_Closed(sender As Object, e As ToolStripDropDownClosedEventArgs) Handles SoundsMenu.Closed
        ' ItemClicked runs before the menu closes, so the chosen sound is already checked when the
        ' click is replayed. Closing the menu in any other way plays nothing.
        If e.CloseReason = ToolStripDropDownCloseReason.ItemClicked Then
            TestAlarmSoundButton.PerformClick()
        End If
    End Sub
End Class
