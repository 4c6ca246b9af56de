<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingsForm))
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"COM1", "Desk", "Yes"}, KEY_HARDWARE_SWITCH_IMAGE)
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.YouTabPage = New System.Windows.Forms.TabPage()
        Me.DisplayNameField = New System.Windows.Forms.TextBox()
        Me.DisplayNameLabel = New System.Windows.Forms.Label()
        Me.ClearLocationHistoryButton = New System.Windows.Forms.Button()
        Me.ChooseLocationControl1 = New ralrobex.ChooseLocationControl()
        Me.AppearanceTabPage = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TransparencyField = New System.Windows.Forms.TrackBar()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SystemTrayOnlyField = New System.Windows.Forms.RadioButton()
        Me.SystemTrayAndDesktopField = New System.Windows.Forms.RadioButton()
        Me.OptionsTabPage = New System.Windows.Forms.TabPage()
        Me.AlertTypeMightNotBePermittedLabel = New System.Windows.Forms.Label()
        Me.AlertTypeMightNotBePermittedPicture = New System.Windows.Forms.PictureBox()
        Me.TestAlarmSoundButton = New evtera.control.lib.SplitButton()
        Me.SoundsMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DefaultCustomAlertPicker = New System.Windows.Forms.ComboBox()
        Me.DefaultCustomAlertLabel = New System.Windows.Forms.Label()
        Me.TriggeredByHotKeyDescription = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TriggeredByHotkeyPlusShiftField = New System.Windows.Forms.CheckBox()
        Me.TriggeredByHotkeyPlusAltField = New System.Windows.Forms.CheckBox()
        Me.TriggeredByHotkeyPlusCtrlField = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TriggeredByHotKeyField = New System.Windows.Forms.ComboBox()
        Me.PlayAlarmSoundsField = New System.Windows.Forms.CheckBox()
        Me.HardwareTabPage = New System.Windows.Forms.TabPage()
        Me.HardwareSwitchesListView = New System.Windows.Forms.ListView()
        Me.DescriptionColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.LocationNameColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.EnabledColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.AdministratorOnlyInfoPanel1 = New System.Windows.Forms.Panel()
        Me.AdministratorOnlyInfoLabel1 = New System.Windows.Forms.Label()
        Me.AdministratorOnlyInfoPicture1 = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.EditHardwareSwitchButton = New System.Windows.Forms.Button()
        Me.GetMoreSwitchesLabel = New System.Windows.Forms.LinkLabel()
        Me.RemoveHardwareSwitchButton = New System.Windows.Forms.Button()
        Me.AddHardwareSwitchButton = New System.Windows.Forms.Button()
        Me.AdministratorTabPage = New System.Windows.Forms.TabPage()
        Me.AdministratorOnlyInfoLabel2 = New System.Windows.Forms.Label()
        Me.AdministratorOnlyInfoPicture2 = New System.Windows.Forms.PictureBox()
        Me.UsersMayGroupBox = New System.Windows.Forms.GroupBox()
        Me.UserPermissionsField = New System.Windows.Forms.ComboBox()
        Me.AllowContextMenuField = New System.Windows.Forms.CheckBox()
        Me.AllowCloseField = New System.Windows.Forms.CheckBox()
        Me.SiteSettingsTabPage = New System.Windows.Forms.TabPage()
        Me.SiteSettingsImportButtonDescription = New System.Windows.Forms.Label()
        Me.SiteSettingsImportButton = New System.Windows.Forms.Button()
        Me.SiteSettingsDownloadNowButtonDescription = New System.Windows.Forms.Label()
        Me.SiteSettingsDownloadNowButton = New System.Windows.Forms.Button()
        Me.SiteSettingsLastModifiedField = New System.Windows.Forms.TextBox()
        Me.SiteSettingsLastModifiedLabel = New System.Windows.Forms.Label()
        Me.SiteSettingsLinkToManagementWebsite = New System.Windows.Forms.LinkLabel()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.YouTabPage.SuspendLayout()
        Me.AppearanceTabPage.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.TransparencyField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.OptionsTabPage.SuspendLayout()
        CType(Me.AlertTypeMightNotBePermittedPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HardwareTabPage.SuspendLayout()
        Me.AdministratorOnlyInfoPanel1.SuspendLayout()
        CType(Me.AdministratorOnlyInfoPicture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.AdministratorTabPage.SuspendLayout()
        CType(Me.AdministratorOnlyInfoPicture2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UsersMayGroupBox.SuspendLayout()
        Me.SiteSettingsTabPage.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.YouTabPage)
        Me.TabControl1.Controls.Add(Me.AppearanceTabPage)
        Me.TabControl1.Controls.Add(Me.OptionsTabPage)
        Me.TabControl1.Controls.Add(Me.HardwareTabPage)
        Me.TabControl1.Controls.Add(Me.AdministratorTabPage)
        Me.TabControl1.Controls.Add(Me.SiteSettingsTabPage)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(502, 418)
        Me.TabControl1.TabIndex = 0
        '
        'YouTabPage
        '
        Me.YouTabPage.Controls.Add(Me.DisplayNameField)
        Me.YouTabPage.Controls.Add(Me.DisplayNameLabel)
        Me.YouTabPage.Controls.Add(Me.ClearLocationHistoryButton)
        Me.YouTabPage.Controls.Add(Me.ChooseLocationControl1)
        Me.YouTabPage.Location = New System.Drawing.Point(4, 24)
        Me.YouTabPage.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.YouTabPage.Name = "YouTabPage"
        Me.YouTabPage.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.YouTabPage.Size = New System.Drawing.Size(494, 390)
        Me.YouTabPage.TabIndex = 1
        Me.YouTabPage.Text = "You"
        Me.YouTabPage.UseVisualStyleBackColor = True
        '
        'DisplayNameField
        '
        Me.DisplayNameField.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DisplayNameField.Location = New System.Drawing.Point(9, 28)
        Me.DisplayNameField.Margin = New System.Windows.Forms.Padding(2)
        Me.DisplayNameField.Name = "DisplayNameField"
        Me.DisplayNameField.Size = New System.Drawing.Size(478, 23)
        Me.DisplayNameField.TabIndex = 1
        Me.DisplayNameField.Text = "`"
        '
        'DisplayNameLabel
        '
        Me.DisplayNameLabel.AutoSize = True
        Me.DisplayNameLabel.Location = New System.Drawing.Point(7, 8)
        Me.DisplayNameLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.DisplayNameLabel.Name = "DisplayNameLabel"
        Me.DisplayNameLabel.Size = New System.Drawing.Size(71, 15)
        Me.DisplayNameLabel.TabIndex = 2
        Me.DisplayNameLabel.Text = "My name is:"
        '
        'ClearLocationHistoryButton
        '
        Me.ClearLocationHistoryButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ClearLocationHistoryButton.Location = New System.Drawing.Point(7, 353)
        Me.ClearLocationHistoryButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ClearLocationHistoryButton.Name = "ClearLocationHistoryButton"
        Me.ClearLocationHistoryButton.Size = New System.Drawing.Size(139, 27)
        Me.ClearLocationHistoryButton.TabIndex = 3
        Me.ClearLocationHistoryButton.Text = "Clear location history"
        Me.ClearLocationHistoryButton.UseVisualStyleBackColor = True
        '
        'ChooseLocationControl1
        '
        Me.ChooseLocationControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChooseLocationControl1.Appearance = CType((ralrobex.ChooseLocationControl.Options.ShowShortDescriptionLabel Or ralrobex.ChooseLocationControl.Options.ShowDontAskAgainField), ralrobex.ChooseLocationControl.Options)
        Me.ChooseLocationControl1.DontAskAgain = False
        Me.ChooseLocationControl1.History = Nothing
        Me.ChooseLocationControl1.Location = New System.Drawing.Point(4, 62)
        Me.ChooseLocationControl1.LocationName = ""
        Me.ChooseLocationControl1.Margin = New System.Windows.Forms.Padding(5)
        Me.ChooseLocationControl1.Name = "ChooseLocationControl1"
        Me.ChooseLocationControl1.Permissions = CType(0, evtera.lib.Misc.LocationNamePermissions)
        Me.ChooseLocationControl1.ShortDescription = "&My location is:"
        Me.ChooseLocationControl1.Size = New System.Drawing.Size(480, 283)
        Me.ChooseLocationControl1.TabIndex = 2
        '
        'AppearanceTabPage
        '
        Me.AppearanceTabPage.Controls.Add(Me.GroupBox2)
        Me.AppearanceTabPage.Controls.Add(Me.GroupBox1)
        Me.AppearanceTabPage.Location = New System.Drawing.Point(4, 24)
        Me.AppearanceTabPage.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.AppearanceTabPage.Name = "AppearanceTabPage"
        Me.AppearanceTabPage.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.AppearanceTabPage.Size = New System.Drawing.Size(494, 390)
        Me.AppearanceTabPage.TabIndex = 0
        Me.AppearanceTabPage.Text = "Appearance"
        Me.AppearanceTabPage.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.TransparencyField)
        Me.GroupBox2.Location = New System.Drawing.Point(13, 106)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox2.Size = New System.Drawing.Size(463, 76)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Transparency"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(421, 33)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 15)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Solid"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 33)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 15)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Transparent"
        '
        'TransparencyField
        '
        Me.TransparencyField.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TransparencyField.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TransparencyField.Location = New System.Drawing.Point(84, 22)
        Me.TransparencyField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TransparencyField.Maximum = 100
        Me.TransparencyField.Name = "TransparencyField"
        Me.TransparencyField.Size = New System.Drawing.Size(337, 45)
        Me.TransparencyField.TabIndex = 6
        Me.TransparencyField.TickFrequency = 10
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.SystemTrayOnlyField)
        Me.GroupBox1.Controls.Add(Me.SystemTrayAndDesktopField)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 17)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox1.Size = New System.Drawing.Size(463, 82)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Appears ... "
        '
        'SystemTrayOnlyField
        '
        Me.SystemTrayOnlyField.AutoSize = True
        Me.SystemTrayOnlyField.Location = New System.Drawing.Point(18, 48)
        Me.SystemTrayOnlyField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.SystemTrayOnlyField.Name = "SystemTrayOnlyField"
        Me.SystemTrayOnlyField.Size = New System.Drawing.Size(150, 19)
        Me.SystemTrayOnlyField.TabIndex = 1
        Me.SystemTrayOnlyField.TabStop = True
        Me.SystemTrayOnlyField.Text = "in notification area only"
        Me.SystemTrayOnlyField.UseVisualStyleBackColor = True
        '
        'SystemTrayAndDesktopField
        '
        Me.SystemTrayAndDesktopField.AutoSize = True
        Me.SystemTrayAndDesktopField.Location = New System.Drawing.Point(18, 22)
        Me.SystemTrayAndDesktopField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.SystemTrayAndDesktopField.Name = "SystemTrayAndDesktopField"
        Me.SystemTrayAndDesktopField.Size = New System.Drawing.Size(246, 19)
        Me.SystemTrayAndDesktopField.TabIndex = 0
        Me.SystemTrayAndDesktopField.TabStop = True
        Me.SystemTrayAndDesktopField.Text = "in notification area and on the desktop, or"
        Me.SystemTrayAndDesktopField.UseVisualStyleBackColor = True
        '
        'OptionsTabPage
        '
        Me.OptionsTabPage.Controls.Add(Me.AlertTypeMightNotBePermittedLabel)
        Me.OptionsTabPage.Controls.Add(Me.AlertTypeMightNotBePermittedPicture)
        Me.OptionsTabPage.Controls.Add(Me.TestAlarmSoundButton)
        Me.OptionsTabPage.Controls.Add(Me.DefaultCustomAlertPicker)
        Me.OptionsTabPage.Controls.Add(Me.DefaultCustomAlertLabel)
        Me.OptionsTabPage.Controls.Add(Me.TriggeredByHotKeyDescription)
        Me.OptionsTabPage.Controls.Add(Me.PictureBox1)
        Me.OptionsTabPage.Controls.Add(Me.TriggeredByHotkeyPlusShiftField)
        Me.OptionsTabPage.Controls.Add(Me.TriggeredByHotkeyPlusAltField)
        Me.OptionsTabPage.Controls.Add(Me.TriggeredByHotkeyPlusCtrlField)
        Me.OptionsTabPage.Controls.Add(Me.Label1)
        Me.OptionsTabPage.Controls.Add(Me.TriggeredByHotKeyField)
        Me.OptionsTabPage.Controls.Add(Me.PlayAlarmSoundsField)
        Me.OptionsTabPage.Location = New System.Drawing.Point(4, 24)
        Me.OptionsTabPage.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.OptionsTabPage.Name = "OptionsTabPage"
        Me.OptionsTabPage.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.OptionsTabPage.Size = New System.Drawing.Size(494, 390)
        Me.OptionsTabPage.TabIndex = 2
        Me.OptionsTabPage.Text = "Options"
        Me.OptionsTabPage.UseVisualStyleBackColor = True
        '
        'AlertTypeMightNotBePermittedLabel
        '
        Me.AlertTypeMightNotBePermittedLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlertTypeMightNotBePermittedLabel.Location = New System.Drawing.Point(41, 281)
        Me.AlertTypeMightNotBePermittedLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.AlertTypeMightNotBePermittedLabel.Name = "AlertTypeMightNotBePermittedLabel"
        Me.AlertTypeMightNotBePermittedLabel.Size = New System.Drawing.Size(435, 77)
        Me.AlertTypeMightNotBePermittedLabel.TabIndex = 19
        Me.AlertTypeMightNotBePermittedLabel.Text = "Warning! {0} cannot be used at {1}."
        '
        'AlertTypeMightNotBePermittedPicture
        '
        Me.AlertTypeMightNotBePermittedPicture.Image = CType(resources.GetObject("AlertTypeMightNotBePermittedPicture.Image"), System.Drawing.Image)
        Me.AlertTypeMightNotBePermittedPicture.Location = New System.Drawing.Point(13, 281)
        Me.AlertTypeMightNotBePermittedPicture.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.AlertTypeMightNotBePermittedPicture.Name = "AlertTypeMightNotBePermittedPicture"
        Me.AlertTypeMightNotBePermittedPicture.Size = New System.Drawing.Size(21, 20)
        Me.AlertTypeMightNotBePermittedPicture.TabIndex = 18
        Me.AlertTypeMightNotBePermittedPicture.TabStop = False
        '
        'TestAlarmSoundButton
        '
        Me.TestAlarmSoundButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TestAlarmSoundButton.AutoSize = True
        Me.TestAlarmSoundButton.ContextMenuStrip = Me.SoundsMenu
        Me.TestAlarmSoundButton.Image = CType(resources.GetObject("TestAlarmSoundButton.Image"), System.Drawing.Image)
        Me.TestAlarmSoundButton.Location = New System.Drawing.Point(372, 20)
        Me.TestAlarmSoundButton.Name = "TestAlarmSoundButton"
        Me.TestAlarmSoundButton.ShowSplit = True
        Me.TestAlarmSoundButton.Size = New System.Drawing.Size(104, 25)
        Me.TestAlarmSoundButton.TabIndex = 2
        Me.TestAlarmSoundButton.Text = "Test"
        Me.TestAlarmSoundButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.TestAlarmSoundButton.UseVisualStyleBackColor = True
        '
        'SoundsMenu
        '
        Me.SoundsMenu.Name = "ContextMenuStrip1"
        Me.SoundsMenu.Size = New System.Drawing.Size(61, 4)
        '
        'DefaultCustomAlertPicker
        '
        Me.DefaultCustomAlertPicker.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DefaultCustomAlertPicker.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DefaultCustomAlertPicker.FormattingEnabled = True
        Me.DefaultCustomAlertPicker.Location = New System.Drawing.Point(13, 255)
        Me.DefaultCustomAlertPicker.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.DefaultCustomAlertPicker.Name = "DefaultCustomAlertPicker"
        Me.DefaultCustomAlertPicker.Size = New System.Drawing.Size(461, 23)
        Me.DefaultCustomAlertPicker.TabIndex = 17
        Me.DefaultCustomAlertPicker.Visible = False
        '
        'DefaultCustomAlertLabel
        '
        Me.DefaultCustomAlertLabel.AutoSize = True
        Me.DefaultCustomAlertLabel.Location = New System.Drawing.Point(9, 232)
        Me.DefaultCustomAlertLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.DefaultCustomAlertLabel.Name = "DefaultCustomAlertLabel"
        Me.DefaultCustomAlertLabel.Size = New System.Drawing.Size(160, 15)
        Me.DefaultCustomAlertLabel.TabIndex = 16
        Me.DefaultCustomAlertLabel.Text = "Alert type selected at startup:"
        Me.DefaultCustomAlertLabel.Visible = False
        '
        'TriggeredByHotKeyDescription
        '
        Me.TriggeredByHotKeyDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TriggeredByHotKeyDescription.Location = New System.Drawing.Point(37, 132)
        Me.TriggeredByHotKeyDescription.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TriggeredByHotKeyDescription.Name = "TriggeredByHotKeyDescription"
        Me.TriggeredByHotKeyDescription.Size = New System.Drawing.Size(439, 76)
        Me.TriggeredByHotKeyDescription.TabIndex = 15
        Me.TriggeredByHotKeyDescription.Text = "To summon assistance press the chosen key combination 3 times in quick successio" &
    "n." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Note: this will override any existing functionality that the key combination has on this computer."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(9, 132)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(21, 20)
        Me.PictureBox1.TabIndex = 14
        Me.PictureBox1.TabStop = False
        '
        'TriggeredByHotkeyPlusShiftField
        '
        Me.TriggeredByHotkeyPlusShiftField.AutoSize = True
        Me.TriggeredByHotkeyPlusShiftField.Location = New System.Drawing.Point(218, 103)
        Me.TriggeredByHotkeyPlusShiftField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TriggeredByHotkeyPlusShiftField.Name = "TriggeredByHotkeyPlusShiftField"
        Me.TriggeredByHotkeyPlusShiftField.Size = New System.Drawing.Size(50, 19)
        Me.TriggeredByHotkeyPlusShiftField.TabIndex = 13
        Me.TriggeredByHotkeyPlusShiftField.Text = "Shift"
        Me.TriggeredByHotkeyPlusShiftField.UseVisualStyleBackColor = True
        '
        'TriggeredByHotkeyPlusAltField
        '
        Me.TriggeredByHotkeyPlusAltField.AutoSize = True
        Me.TriggeredByHotkeyPlusAltField.Location = New System.Drawing.Point(167, 103)
        Me.TriggeredByHotkeyPlusAltField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TriggeredByHotkeyPlusAltField.Name = "TriggeredByHotkeyPlusAltField"
        Me.TriggeredByHotkeyPlusAltField.Size = New System.Drawing.Size(41, 19)
        Me.TriggeredByHotkeyPlusAltField.TabIndex = 12
        Me.TriggeredByHotkeyPlusAltField.Text = "Alt"
        Me.TriggeredByHotkeyPlusAltField.UseVisualStyleBackColor = True
        '
        'TriggeredByHotkeyPlusCtrlField
        '
        Me.TriggeredByHotkeyPlusCtrlField.AutoSize = True
        Me.TriggeredByHotkeyPlusCtrlField.Location = New System.Drawing.Point(112, 103)
        Me.TriggeredByHotkeyPlusCtrlField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TriggeredByHotkeyPlusCtrlField.Name = "TriggeredByHotkeyPlusCtrlField"
        Me.TriggeredByHotkeyPlusCtrlField.Size = New System.Drawing.Size(45, 19)
        Me.TriggeredByHotkeyPlusCtrlField.TabIndex = 11
        Me.TriggeredByHotkeyPlusCtrlField.Text = "Ctrl"
        Me.TriggeredByHotkeyPlusCtrlField.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 78)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(324, 15)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Press this key combination to summon assistance (optional)"
        '
        'TriggeredByHotKeyField
        '
        Me.TriggeredByHotKeyField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TriggeredByHotKeyField.FormattingEnabled = True
        Me.TriggeredByHotKeyField.Items.AddRange(New Object() {"None", "F1", "F2", "F3", "F4", "F5", "F6", "F7", "F8", "F9", "F10", "F11", "F12"})
        Me.TriggeredByHotKeyField.Location = New System.Drawing.Point(13, 100)
        Me.TriggeredByHotKeyField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TriggeredByHotKeyField.MaxDropDownItems = 13
        Me.TriggeredByHotKeyField.Name = "TriggeredByHotKeyField"
        Me.TriggeredByHotKeyField.Size = New System.Drawing.Size(73, 23)
        Me.TriggeredByHotKeyField.TabIndex = 9
        '
        'PlayAlarmSoundsField
        '
        Me.PlayAlarmSoundsField.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PlayAlarmSoundsField.Location = New System.Drawing.Point(7, 13)
        Me.PlayAlarmSoundsField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.PlayAlarmSoundsField.Name = "PlayAlarmSoundsField"
        Me.PlayAlarmSoundsField.Size = New System.Drawing.Size(352, 40)
        Me.PlayAlarmSoundsField.TabIndex = 0
        Me.PlayAlarmSoundsField.Text = "Audible alert on this computer when a colleague requests assistance?"
        Me.PlayAlarmSoundsField.UseVisualStyleBackColor = True
        '
        'HardwareTabPage
        '
        Me.HardwareTabPage.Controls.Add(Me.HardwareSwitchesListView)
        Me.HardwareTabPage.Controls.Add(Me.AdministratorOnlyInfoPanel1)
        Me.HardwareTabPage.Controls.Add(Me.Panel2)
        Me.HardwareTabPage.Location = New System.Drawing.Point(4, 24)
        Me.HardwareTabPage.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.HardwareTabPage.Name = "HardwareTabPage"
        Me.HardwareTabPage.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.HardwareTabPage.Size = New System.Drawing.Size(494, 390)
        Me.HardwareTabPage.TabIndex = 3
        Me.HardwareTabPage.Text = "Physical Switches"
        Me.HardwareTabPage.UseVisualStyleBackColor = True
        '
        'HardwareSwitchesListView
        '
        Me.HardwareSwitchesListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DescriptionColumnHeader, Me.LocationNameColumnHeader, Me.EnabledColumnHeader})
        Me.HardwareSwitchesListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HardwareSwitchesListView.FullRowSelect = True
        ListViewItem1.StateImageIndex = 0
        Me.HardwareSwitchesListView.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1})
        Me.HardwareSwitchesListView.Location = New System.Drawing.Point(4, 31)
        Me.HardwareSwitchesListView.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.HardwareSwitchesListView.MultiSelect = False
        Me.HardwareSwitchesListView.Name = "HardwareSwitchesListView"
        Me.HardwareSwitchesListView.Size = New System.Drawing.Size(486, 241)
        Me.HardwareSwitchesListView.SmallImageList = Me.ImageList1
        Me.HardwareSwitchesListView.TabIndex = 0
        Me.HardwareSwitchesListView.UseCompatibleStateImageBehavior = False
        Me.HardwareSwitchesListView.View = System.Windows.Forms.View.Details
        '
        'DescriptionColumnHeader
        '
        Me.DescriptionColumnHeader.Text = "Description"
        Me.DescriptionColumnHeader.Width = 160
        '
        'LocationNameColumnHeader
        '
        Me.LocationNameColumnHeader.Text = "Location"
        Me.LocationNameColumnHeader.Width = 170
        '
        'EnabledColumnHeader
        '
        Me.EnabledColumnHeader.Text = "Enabled?"
        Me.EnabledColumnHeader.Width = 100
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, KEY_HARDWARE_SWITCH_IMAGE)
        '
        'AdministratorOnlyInfoPanel1
        '
        Me.AdministratorOnlyInfoPanel1.Controls.Add(Me.AdministratorOnlyInfoLabel1)
        Me.AdministratorOnlyInfoPanel1.Controls.Add(Me.AdministratorOnlyInfoPicture1)
        Me.AdministratorOnlyInfoPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.AdministratorOnlyInfoPanel1.Location = New System.Drawing.Point(4, 3)
        Me.AdministratorOnlyInfoPanel1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.AdministratorOnlyInfoPanel1.Name = "AdministratorOnlyInfoPanel1"
        Me.AdministratorOnlyInfoPanel1.Size = New System.Drawing.Size(486, 28)
        Me.AdministratorOnlyInfoPanel1.TabIndex = 2
        '
        'AdministratorOnlyInfoLabel1
        '
        Me.AdministratorOnlyInfoLabel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AdministratorOnlyInfoLabel1.AutoSize = True
        Me.AdministratorOnlyInfoLabel1.Location = New System.Drawing.Point(35, 3)
        Me.AdministratorOnlyInfoLabel1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.AdministratorOnlyInfoLabel1.Name = "AdministratorOnlyInfoLabel1"
        Me.AdministratorOnlyInfoLabel1.Size = New System.Drawing.Size(252, 15)
        Me.AdministratorOnlyInfoLabel1.TabIndex = 19
        Me.AdministratorOnlyInfoLabel1.Text = "Only administrators can modify these settings."
        '
        'AdministratorOnlyInfoPicture1
        '
        Me.AdministratorOnlyInfoPicture1.Image = CType(resources.GetObject("AdministratorOnlyInfoPicture1.Image"), System.Drawing.Image)
        Me.AdministratorOnlyInfoPicture1.Location = New System.Drawing.Point(7, 3)
        Me.AdministratorOnlyInfoPicture1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.AdministratorOnlyInfoPicture1.Name = "AdministratorOnlyInfoPicture1"
        Me.AdministratorOnlyInfoPicture1.Size = New System.Drawing.Size(21, 20)
        Me.AdministratorOnlyInfoPicture1.TabIndex = 18
        Me.AdministratorOnlyInfoPicture1.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.EditHardwareSwitchButton)
        Me.Panel2.Controls.Add(Me.GetMoreSwitchesLabel)
        Me.Panel2.Controls.Add(Me.RemoveHardwareSwitchButton)
        Me.Panel2.Controls.Add(Me.AddHardwareSwitchButton)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(4, 272)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(486, 115)
        Me.Panel2.TabIndex = 0
        '
        'EditHardwareSwitchButton
        '
        Me.EditHardwareSwitchButton.Enabled = False
        Me.EditHardwareSwitchButton.Image = CType(resources.GetObject("EditHardwareSwitchButton.Image"), System.Drawing.Image)
        Me.EditHardwareSwitchButton.Location = New System.Drawing.Point(120, 7)
        Me.EditHardwareSwitchButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.EditHardwareSwitchButton.Name = "EditHardwareSwitchButton"
        Me.EditHardwareSwitchButton.Size = New System.Drawing.Size(107, 27)
        Me.EditHardwareSwitchButton.TabIndex = 2
        Me.EditHardwareSwitchButton.Text = "Properties"
        Me.EditHardwareSwitchButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.EditHardwareSwitchButton.UseVisualStyleBackColor = True
        '
        'GetMoreSwitchesLabel
        '
        Me.GetMoreSwitchesLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GetMoreSwitchesLabel.LinkArea = New System.Windows.Forms.LinkArea(51, 4)
        Me.GetMoreSwitchesLabel.Location = New System.Drawing.Point(0, 53)
        Me.GetMoreSwitchesLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.GetMoreSwitchesLabel.Name = "GetMoreSwitchesLabel"
        Me.GetMoreSwitchesLabel.Size = New System.Drawing.Size(486, 62)
        Me.GetMoreSwitchesLabel.TabIndex = 2
        Me.GetMoreSwitchesLabel.TabStop = True
        Me.GetMoreSwitchesLabel.Text = "Additional physical switches are available.  Click here for more information."
        Me.GetMoreSwitchesLabel.UseCompatibleTextRendering = True
        '
        'RemoveHardwareSwitchButton
        '
        Me.RemoveHardwareSwitchButton.Enabled = False
        Me.RemoveHardwareSwitchButton.Image = CType(resources.GetObject("RemoveHardwareSwitchButton.Image"), System.Drawing.Image)
        Me.RemoveHardwareSwitchButton.Location = New System.Drawing.Point(234, 7)
        Me.RemoveHardwareSwitchButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RemoveHardwareSwitchButton.Name = "RemoveHardwareSwitchButton"
        Me.RemoveHardwareSwitchButton.Size = New System.Drawing.Size(107, 27)
        Me.RemoveHardwareSwitchButton.TabIndex = 3
        Me.RemoveHardwareSwitchButton.Text = "Remove"
        Me.RemoveHardwareSwitchButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.RemoveHardwareSwitchButton.UseVisualStyleBackColor = True
        '
        'AddHardwareSwitchButton
        '
        Me.AddHardwareSwitchButton.Image = CType(resources.GetObject("AddHardwareSwitchButton.Image"), System.Drawing.Image)
        Me.AddHardwareSwitchButton.Location = New System.Drawing.Point(6, 7)
        Me.AddHardwareSwitchButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.AddHardwareSwitchButton.Name = "AddHardwareSwitchButton"
        Me.AddHardwareSwitchButton.Size = New System.Drawing.Size(107, 27)
        Me.AddHardwareSwitchButton.TabIndex = 1
        Me.AddHardwareSwitchButton.Text = "Add"
        Me.AddHardwareSwitchButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddHardwareSwitchButton.UseVisualStyleBackColor = True
        '
        'AdministratorTabPage
        '
        Me.AdministratorTabPage.Controls.Add(Me.AdministratorOnlyInfoLabel2)
        Me.AdministratorTabPage.Controls.Add(Me.AdministratorOnlyInfoPicture2)
        Me.AdministratorTabPage.Controls.Add(Me.UsersMayGroupBox)
        Me.AdministratorTabPage.Location = New System.Drawing.Point(4, 24)
        Me.AdministratorTabPage.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.AdministratorTabPage.Name = "AdministratorTabPage"
        Me.AdministratorTabPage.Size = New System.Drawing.Size(494, 390)
        Me.AdministratorTabPage.TabIndex = 4
        Me.AdministratorTabPage.Text = "Administrator"
        Me.AdministratorTabPage.UseVisualStyleBackColor = True
        '
        'AdministratorOnlyInfoLabel2
        '
        Me.AdministratorOnlyInfoLabel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AdministratorOnlyInfoLabel2.Location = New System.Drawing.Point(38, 7)
        Me.AdministratorOnlyInfoLabel2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.AdministratorOnlyInfoLabel2.Name = "AdministratorOnlyInfoLabel2"
        Me.AdministratorOnlyInfoLabel2.Size = New System.Drawing.Size(435, 32)
        Me.AdministratorOnlyInfoLabel2.TabIndex = 17
        Me.AdministratorOnlyInfoLabel2.Text = "Only administrators can modify these settings."
        '
        'AdministratorOnlyInfoPicture2
        '
        Me.AdministratorOnlyInfoPicture2.Image = CType(resources.GetObject("AdministratorOnlyInfoPicture2.Image"), System.Drawing.Image)
        Me.AdministratorOnlyInfoPicture2.Location = New System.Drawing.Point(10, 7)
        Me.AdministratorOnlyInfoPicture2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.AdministratorOnlyInfoPicture2.Name = "AdministratorOnlyInfoPicture2"
        Me.AdministratorOnlyInfoPicture2.Size = New System.Drawing.Size(21, 20)
        Me.AdministratorOnlyInfoPicture2.TabIndex = 16
        Me.AdministratorOnlyInfoPicture2.TabStop = False
        '
        'UsersMayGroupBox
        '
        Me.UsersMayGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UsersMayGroupBox.Controls.Add(Me.UserPermissionsField)
        Me.UsersMayGroupBox.Controls.Add(Me.AllowContextMenuField)
        Me.UsersMayGroupBox.Controls.Add(Me.AllowCloseField)
        Me.UsersMayGroupBox.Location = New System.Drawing.Point(10, 12)
        Me.UsersMayGroupBox.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.UsersMayGroupBox.Name = "UsersMayGroupBox"
        Me.UsersMayGroupBox.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.UsersMayGroupBox.Size = New System.Drawing.Size(463, 137)
        Me.UsersMayGroupBox.TabIndex = 9
        Me.UsersMayGroupBox.TabStop = False
        Me.UsersMayGroupBox.Text = "Users ..."
        '
        'UserPermissionsField
        '
        Me.UserPermissionsField.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UserPermissionsField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.UserPermissionsField.FormattingEnabled = True
        Me.UserPermissionsField.Items.AddRange(New Object() {"... cannot change the location", "... may choose a location from the list", "... may choose a location from the list or type a new one"})
        Me.UserPermissionsField.Location = New System.Drawing.Point(18, 87)
        Me.UserPermissionsField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.UserPermissionsField.Name = "UserPermissionsField"
        Me.UserPermissionsField.Size = New System.Drawing.Size(426, 23)
        Me.UserPermissionsField.TabIndex = 14
        '
        'AllowContextMenuField
        '
        Me.AllowContextMenuField.AutoSize = True
        Me.AllowContextMenuField.Location = New System.Drawing.Point(18, 50)
        Me.AllowContextMenuField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.AllowContextMenuField.Name = "AllowContextMenuField"
        Me.AllowContextMenuField.Size = New System.Drawing.Size(210, 19)
        Me.AllowContextMenuField.TabIndex = 9
        Me.AllowContextMenuField.Text = "... have full use of the popup menu"
        Me.AllowContextMenuField.UseVisualStyleBackColor = True
        '
        'AllowCloseField
        '
        Me.AllowCloseField.AutoSize = True
        Me.AllowCloseField.Location = New System.Drawing.Point(18, 23)
        Me.AllowCloseField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.AllowCloseField.Name = "AllowCloseField"
        Me.AllowCloseField.Size = New System.Drawing.Size(202, 19)
        Me.AllowCloseField.TabIndex = 8
        Me.AllowCloseField.Text = "... are allowed to exit the program"
        Me.AllowCloseField.UseVisualStyleBackColor = True
        '
        'SiteSettingsTabPage
        '
        Me.SiteSettingsTabPage.Controls.Add(Me.SiteSettingsImportButtonDescription)
        Me.SiteSettingsTabPage.Controls.Add(Me.SiteSettingsImportButton)
        Me.SiteSettingsTabPage.Controls.Add(Me.SiteSettingsDownloadNowButtonDescription)
        Me.SiteSettingsTabPage.Controls.Add(Me.SiteSettingsDownloadNowButton)
        Me.SiteSettingsTabPage.Controls.Add(Me.SiteSettingsLastModifiedField)
        Me.SiteSettingsTabPage.Controls.Add(Me.SiteSettingsLastModifiedLabel)
        Me.SiteSettingsTabPage.Controls.Add(Me.SiteSettingsLinkToManagementWebsite)
        Me.SiteSettingsTabPage.Controls.Add(Me.PictureBox2)
        Me.SiteSettingsTabPage.Location = New System.Drawing.Point(4, 24)
        Me.SiteSettingsTabPage.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.SiteSettingsTabPage.Name = "SiteSettingsTabPage"
        Me.SiteSettingsTabPage.Size = New System.Drawing.Size(494, 390)
        Me.SiteSettingsTabPage.TabIndex = 5
        Me.SiteSettingsTabPage.Text = "Configuration"
        Me.SiteSettingsTabPage.UseVisualStyleBackColor = True
        '
        'SiteSettingsImportButtonDescription
        '
        Me.SiteSettingsImportButtonDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SiteSettingsImportButtonDescription.Location = New System.Drawing.Point(9, 230)
        Me.SiteSettingsImportButtonDescription.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.SiteSettingsImportButtonDescription.Name = "SiteSettingsImportButtonDescription"
        Me.SiteSettingsImportButtonDescription.Size = New System.Drawing.Size(250, 142)
        Me.SiteSettingsImportButtonDescription.TabIndex = 25
        Me.SiteSettingsImportButtonDescription.Text = "On some networks, TelviVex may be prevented from fetching the settings" &
    " file. If this happens use the ""Import"" button to distribute the file to all devic" &
    "es."
        '
        'SiteSettingsImportButton
        '
        Me.SiteSettingsImportButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SiteSettingsImportButton.Image = CType(resources.GetObject("SiteSettingsImportButton.Image"), System.Drawing.Image)
        Me.SiteSettingsImportButton.Location = New System.Drawing.Point(271, 230)
        Me.SiteSettingsImportButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.SiteSettingsImportButton.Name = "SiteSettingsImportButton"
        Me.SiteSettingsImportButton.Size = New System.Drawing.Size(198, 30)
        Me.SiteSettingsImportButton.TabIndex = 24
        Me.SiteSettingsImportButton.Text = "&Import ..."
        Me.SiteSettingsImportButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.SiteSettingsImportButton.UseVisualStyleBackColor = True
        '
        'SiteSettingsDownloadNowButtonDescription
        '
        Me.SiteSettingsDownloadNowButtonDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SiteSettingsDownloadNowButtonDescription.Location = New System.Drawing.Point(9, 100)
        Me.SiteSettingsDownloadNowButtonDescription.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.SiteSettingsDownloadNowButtonDescription.Name = "SiteSettingsDownloadNowButtonDescription"
        Me.SiteSettingsDownloadNowButtonDescription.Size = New System.Drawing.Size(250, 62)
        Me.SiteSettingsDownloadNowButtonDescription.TabIndex = 23
        Me.SiteSettingsDownloadNowButtonDescription.Text = "Click ""Fetch now"" to download settings from my.telvivex.com immediately."
        '
        'SiteSettingsDownloadNowButton
        '
        Me.SiteSettingsDownloadNowButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SiteSettingsDownloadNowButton.Image = CType(resources.GetObject("SiteSettingsDownloadNowButton.Image"), System.Drawing.Image)
        Me.SiteSettingsDownloadNowButton.Location = New System.Drawing.Point(271, 100)
        Me.SiteSettingsDownloadNowButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.SiteSettingsDownloadNowButton.Name = "SiteSettingsDownloadNowButton"
        Me.SiteSettingsDownloadNowButton.Size = New System.Drawing.Size(198, 30)
        Me.SiteSettingsDownloadNowButton.TabIndex = 21
        Me.SiteSettingsDownloadNowButton.Text = "Fetch &now"
        Me.SiteSettingsDownloadNowButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.SiteSettingsDownloadNowButton.UseVisualStyleBackColor = True
        '
        'SiteSettingsLastModifiedField
        '
        Me.SiteSettingsLastModifiedField.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SiteSettingsLastModifiedField.Location = New System.Drawing.Point(271, 171)
        Me.SiteSettingsLastModifiedField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.SiteSettingsLastModifiedField.Name = "SiteSettingsLastModifiedField"
        Me.SiteSettingsLastModifiedField.ReadOnly = True
        Me.SiteSettingsLastModifiedField.Size = New System.Drawing.Size(198, 23)
        Me.SiteSettingsLastModifiedField.TabIndex = 22
        '
        'SiteSettingsLastModifiedLabel
        '
        Me.SiteSettingsLastModifiedLabel.AutoSize = True
        Me.SiteSettingsLastModifiedLabel.Location = New System.Drawing.Point(6, 174)
        Me.SiteSettingsLastModifiedLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.SiteSettingsLastModifiedLabel.Name = "SiteSettingsLastModifiedLabel"
        Me.SiteSettingsLastModifiedLabel.Size = New System.Drawing.Size(220, 15)
        Me.SiteSettingsLastModifiedLabel.TabIndex = 19
        Me.SiteSettingsLastModifiedLabel.Text = "Local copy of settings was last modified:"
        '
        'SiteSettingsLinkToManagementWebsite
        '
        Me.SiteSettingsLinkToManagementWebsite.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SiteSettingsLinkToManagementWebsite.LinkArea = New System.Windows.Forms.LinkArea(57, 24)
        Me.SiteSettingsLinkToManagementWebsite.Location = New System.Drawing.Point(38, 7)
        Me.SiteSettingsLinkToManagementWebsite.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.SiteSettingsLinkToManagementWebsite.Name = "SiteSettingsLinkToManagementWebsite"
        Me.SiteSettingsLinkToManagementWebsite.Size = New System.Drawing.Size(447, 80)
        Me.SiteSettingsLinkToManagementWebsite.TabIndex = 17
        Me.SiteSettingsLinkToManagementWebsite.TabStop = True
        Me.SiteSettingsLinkToManagementWebsite.Text = "Settings that apply to all devices are managed online at my.telvivex.com." &
    "  The latest settings are periodically fetched and distributed to all devices."
        Me.SiteSettingsLinkToManagementWebsite.UseCompatibleTextRendering = True
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(10, 7)
        Me.PictureBox2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(21, 20)
        Me.PictureBox2.TabIndex = 16
        Me.PictureBox2.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CancelButton)
        Me.Panel1.Controls.Add(Me.OKButton)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 418)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(502, 38)
        Me.Panel1.TabIndex = 1
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.CausesValidation = False
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(407, 7)
        Me.CancelButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(89, 27)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OKButton.Location = New System.Drawing.Point(313, 7)
        Me.OKButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(89, 27)
        Me.OKButton.TabIndex = 0
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.DefaultExt = "*.xml"
        Me.OpenFileDialog1.Filter = "Configuration Files (*.xml)|*.xml|All files (*.*)|*.*"
        Me.OpenFileDialog1.Title = "Import Settings"
        '
        'SettingsForm
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(502, 456)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(518, 480)
        Me.Name = "SettingsForm"
        Me.Text = "Settings"
        Me.TabControl1.ResumeLayout(False)
        Me.YouTabPage.ResumeLayout(False)
        Me.YouTabPage.PerformLayout()
        Me.AppearanceTabPage.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.TransparencyField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.OptionsTabPage.ResumeLayout(False)
        Me.OptionsTabPage.PerformLayout()
        CType(Me.AlertTypeMightNotBePermittedPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HardwareTabPage.ResumeLayout(False)
        Me.AdministratorOnlyInfoPanel1.ResumeLayout(False)
        Me.AdministratorOnlyInfoPanel1.PerformLayout()
        CType(Me.AdministratorOnlyInfoPicture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.AdministratorTabPage.ResumeLayout(False)
        CType(Me.AdministratorOnlyInfoPicture2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UsersMayGroupBox.ResumeLayout(False)
        Me.UsersMayGroupBox.PerformLayout()
        Me.SiteSettingsTabPage.ResumeLayout(False)
        Me.SiteSettingsTabPage.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents AppearanceTabPage As System.Windows.Forms.TabPage
    Friend WithEvents YouTabPage As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TransparencyField As System.Windows.Forms.TrackBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents SystemTrayOnlyField As System.Windows.Forms.RadioButton
    Friend WithEvents SystemTrayAndDesktopField As System.Windows.Forms.RadioButton
    Friend WithEvents ChooseLocationControl1 As ChooseLocationControl
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents OptionsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents PlayAlarmSoundsField As System.Windows.Forms.CheckBox
    Friend WithEvents TestAlarmSoundButton As evtera.control.lib.SplitButton
    Friend WithEvents TriggeredByHotkeyPlusShiftField As System.Windows.Forms.CheckBox
    Friend WithEvents TriggeredByHotkeyPlusAltField As System.Windows.Forms.CheckBox
    Friend WithEvents TriggeredByHotkeyPlusCtrlField As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TriggeredByHotKeyField As System.Windows.Forms.ComboBox
    Friend WithEvents TriggeredByHotKeyDescription As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents HardwareTabPage As System.Windows.Forms.TabPage
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents HardwareSwitchesListView As System.Windows.Forms.ListView
    Friend WithEvents RemoveHardwareSwitchButton As System.Windows.Forms.Button
    Friend WithEvents AddHardwareSwitchButton As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents DescriptionColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents LocationNameColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents GetMoreSwitchesLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents ClearLocationHistoryButton As System.Windows.Forms.Button
    Friend WithEvents AdministratorTabPage As System.Windows.Forms.TabPage
    Friend WithEvents AdministratorOnlyInfoLabel2 As System.Windows.Forms.Label
    Friend WithEvents AdministratorOnlyInfoPicture2 As System.Windows.Forms.PictureBox
    Friend WithEvents UsersMayGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents UserPermissionsField As System.Windows.Forms.ComboBox
    Friend WithEvents AllowContextMenuField As System.Windows.Forms.CheckBox
    Friend WithEvents AllowCloseField As System.Windows.Forms.CheckBox
    Friend WithEvents AdministratorOnlyInfoPanel1 As System.Windows.Forms.Panel
    Friend WithEvents AdministratorOnlyInfoLabel1 As System.Windows.Forms.Label
    Friend WithEvents AdministratorOnlyInfoPicture1 As System.Windows.Forms.PictureBox
    Friend WithEvents EditHardwareSwitchButton As System.Windows.Forms.Button
    Friend WithEvents SiteSettingsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents SiteSettingsLinkToManagementWebsite As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents SiteSettingsLastModifiedLabel As System.Windows.Forms.Label
    Friend WithEvents SiteSettingsLastModifiedField As System.Windows.Forms.TextBox
    Friend WithEvents SiteSettingsDownloadNowButtonDescription As System.Windows.Forms.Label
    Friend WithEvents SiteSettingsDownloadNowButton As System.Windows.Forms.Button
    Friend WithEvents SiteSettingsImportButtonDescription As System.Windows.Forms.Label
    Friend WithEvents SiteSettingsImportButton As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents EnabledColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents DefaultCustomAlertLabel As System.Windows.Forms.Label
    Friend WithEvents DefaultCustomAlertPicker As System.Windows.Forms.ComboBox
    Friend WithEvents DisplayNameField As System.Windows.Forms.TextBox
    Friend WithEvents DisplayNameLabel As System.Windows.Forms.Label
    Friend WithEvents SoundsMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AlertTypeMightNotBePermittedLabel As System.Windows.Forms.Label
    Friend WithEvents AlertTypeMightNotBePermittedPicture As System.Windows.Forms.PictureBox
End Class
