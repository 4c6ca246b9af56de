Partial Class MainForm
    Inherits Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(MainForm))
        Timer1 = New Timer(components)
        ToolsMenu = New ContextMenuStrip(components)
        TriggerEmergencyToolStripMenuItem = New ToolStripMenuItem()
        AssistanceNoLongerRequiredToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator1 = New ToolStripSeparator()
        CustomAlertsToolStripMenuItem = New ToolStripMenuItem()
        SwitchLocationToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator2 = New ToolStripSeparator()
        ActivityLogToolStripMenuItem = New ToolStripMenuItem()
        RefreshSiteConfigurationToolStripMenuItem = New ToolStripMenuItem()
        FindInExplorerToolStripMenuItem = New ToolStripMenuItem()
        ApplicationDataToolStripMenuItem = New ToolStripMenuItem()
        UserDataToolStripMenuItem = New ToolStripMenuItem()
        InstalledPathToolStripMenuItem = New ToolStripMenuItem()
        ToolStripMenuItem2 = New ToolStripSeparator()
        ApplicationLogsToolStripMenuItem = New ToolStripMenuItem()
        UserLogsToolStripMenuItem = New ToolStripMenuItem()
        PinMasterToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator3 = New ToolStripSeparator()
        AppearanceToolStripMenuItem = New ToolStripMenuItem()
        NotificationAreaAndDesktopToolStripMenuItem = New ToolStripMenuItem()
        NotificationAreaOnlyToolStripMenuItem = New ToolStripMenuItem()
        SettingsToolStripMenuItem = New ToolStripMenuItem()
        InstallUpgradeToolStripMenuItem = New ToolStripMenuItem()
        VisitMyDotEVTERADotComToolStripMenuItem = New ToolStripMenuItem()
        LicencingToolStripMenuItem = New ToolStripMenuItem()
        ActivateLicenceToolStripMenuItem = New ToolStripMenuItem()
        RefreshLicenceToolStripMenuItem = New ToolStripMenuItem()
        ToolStripMenuItem1 = New ToolStripSeparator()
        SwitchSitesToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator5 = New ToolStripSeparator()
        HelpToolStripMenuItem = New ToolStripMenuItem()
        AboutToolStripMenuItem3 = New ToolStripMenuItem()
        ToolStripSeparator4 = New ToolStripSeparator()
        ExitToolStripMenuItem = New ToolStripMenuItem()
        PanicButton = New evtera.control.lib.ResizablePanicButton()
        SysTrayIcon = New NotifyIcon(components)
        CheckForUpgradesTimer = New Timer(components)
        DisplayNotificationsAtStartupTimer = New Timer(components)
        ReturnToTopTimer = New Timer(components)
        SiteSettingsFileWatcher = New IO.FileSystemWatcher()
        ToolsMenu.SuspendLayout()
        CType(Me.SiteSettingsFileWatcher, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' Timer1
        ' 
        Timer1.Interval = 5000
        ' 
        ' ToolsMenu
        ' 
        ToolsMenu.ImageScalingSize = New Size(20, 20)
        ToolsMenu.Items.AddRange(New ToolStripItem() {TriggerEmergencyToolStripMenuItem, AssistanceNoLongerRequiredToolStripMenuItem, ToolStripSeparator1, CustomAlertsToolStripMenuItem, SwitchLocationToolStripMenuItem, ToolStripSeparator2, ActivityLogToolStripMenuItem, RefreshSiteConfigurationToolStripMenuItem, FindInExplorerToolStripMenuItem, PinMasterToolStripMenuItem, ToolStripSeparator3, AppearanceToolStripMenuItem, SettingsToolStripMenuItem, InstallUpgradeToolStripMenuItem, VisitMyDotEVTERADotComToolStripMenuItem, LicencingToolStripMenuItem, ToolStripSeparator5, HelpToolStripMenuItem, AboutToolStripMenuItem3, ToolStripSeparator4, ExitToolStripMenuItem})
        ToolsMenu.Name = "ContextMenuStrip1"
        resources.ApplyResources(ToolsMenu, "ToolsMenu")
        ' 
        ' TriggerEmergencyToolStripMenuItem
        ' 
        resources.ApplyResources(TriggerEmergencyToolStripMenuItem, "TriggerEmergencyToolStripMenuItem")
        TriggerEmergencyToolStripMenuItem.Name = "TriggerEmergencyToolStripMenuItem"
        ' 
        ' AssistanceNoLongerRequiredToolStripMenuItem
        ' 
        resources.ApplyResources(AssistanceNoLongerRequiredToolStripMenuItem, "AssistanceNoLongerRequiredToolStripMenuItem")
        AssistanceNoLongerRequiredToolStripMenuItem.Name = "AssistanceNoLongerRequiredToolStripMenuItem"
        ' 
        ' ToolStripSeparator1
        ' 
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(ToolStripSeparator1, "ToolStripSeparator1")
        ' 
        ' CustomAlertsToolStripMenuItem
        ' 
        CustomAlertsToolStripMenuItem.Name = "CustomAlertsToolStripMenuItem"
        resources.ApplyResources(CustomAlertsToolStripMenuItem, "CustomAlertsToolStripMenuItem")
        ' 
        ' SwitchLocationToolStripMenuItem
        ' 
        SwitchLocationToolStripMenuItem.Name = "SwitchLocationToolStripMenuItem"
        resources.ApplyResources(SwitchLocationToolStripMenuItem, "SwitchLocationToolStripMenuItem")
        ' 
        ' ToolStripSeparator2
        ' 
        ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(ToolStripSeparator2, "ToolStripSeparator2")
        ' 
        ' ActivityLogToolStripMenuItem
        ' 
        resources.ApplyResources(ActivityLogToolStripMenuItem, "ActivityLogToolStripMenuItem")
        ActivityLogToolStripMenuItem.Name = "ActivityLogToolStripMenuItem"
        ' 
        ' RefreshSiteConfigurationToolStripMenuItem
        ' 
        resources.ApplyResources(RefreshSiteConfigurationToolStripMenuItem, "RefreshSiteConfigurationToolStripMenuItem")
        RefreshSiteConfigurationToolStripMenuItem.Name = "RefreshSiteConfigurationToolStripMenuItem"
        ' 
        ' FindInExplorerToolStripMenuItem
        ' 
        FindInExplorerToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {ApplicationDataToolStripMenuItem, UserDataToolStripMenuItem, InstalledPathToolStripMenuItem, ToolStripMenuItem2, ApplicationLogsToolStripMenuItem, UserLogsToolStripMenuItem})
        FindInExplorerToolStripMenuItem.Name = "FindInExplorerToolStripMenuItem"
        resources.ApplyResources(FindInExplorerToolStripMenuItem, "FindInExplorerToolStripMenuItem")
        ' 
        ' ApplicationDataToolStripMenuItem
        ' 
        ApplicationDataToolStripMenuItem.Name = "ApplicationDataToolStripMenuItem"
        resources.ApplyResources(ApplicationDataToolStripMenuItem, "ApplicationDataToolStripMenuItem")
        ' 
        ' UserDataToolStripMenuItem
        ' 
        UserDataToolStripMenuItem.Name = "UserDataToolStripMenuItem"
        resources.ApplyResources(UserDataToolStripMenuItem, "UserDataToolStripMenuItem")
        ' 
        ' InstalledPathToolStripMenuItem
        ' 
        InstalledPathToolStripMenuItem.Name = "InstalledPathToolStripMenuItem"
        resources.ApplyResources(InstalledPathToolStripMenuItem, "InstalledPathToolStripMenuItem")
        ' 
        ' ToolStripMenuItem2
        ' 
        ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(ToolStripMenuItem2, "ToolStripMenuItem2")
        ' 
        ' ApplicationLogsToolStripMenuItem
        ' 
        ApplicationLogsToolStripMenuItem.Name = "ApplicationLogsToolStripMenuItem"
        resources.ApplyResources(ApplicationLogsToolStripMenuItem, "ApplicationLogsToolStripMenuItem")
        ' 
        ' UserLogsToolStripMenuItem
        ' 
        UserLogsToolStripMenuItem.Name = "UserLogsToolStripMenuItem"
        resources.ApplyResources(UserLogsToolStripMenuItem, "UserLogsToolStripMenuItem")
        ' 
        ' PinMasterToolStripMenuItem
        ' 
        PinMasterToolStripMenuItem.Name = "PinMasterToolStripMenuItem"
        resources.ApplyResources(PinMasterToolStripMenuItem, "PinMasterToolStripMenuItem")
        ' 
        ' ToolStripSeparator3
        ' 
        ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(ToolStripSeparator3, "ToolStripSeparator3")
        ' 
        ' AppearanceToolStripMenuItem
        ' 
        AppearanceToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {NotificationAreaAndDesktopToolStripMenuItem, NotificationAreaOnlyToolStripMenuItem})
        AppearanceToolStripMenuItem.Name = "AppearanceToolStripMenuItem"
        resources.ApplyResources(AppearanceToolStripMenuItem, "AppearanceToolStripMenuItem")
        ' 
        ' NotificationAreaAndDesktopToolStripMenuItem
        ' 
        NotificationAreaAndDesktopToolStripMenuItem.CheckOnClick = True
        NotificationAreaAndDesktopToolStripMenuItem.Name = "NotificationAreaAndDesktopToolStripMenuItem"
        resources.ApplyResources(NotificationAreaAndDesktopToolStripMenuItem, "NotificationAreaAndDesktopToolStripMenuItem")
        NotificationAreaAndDesktopToolStripMenuItem.Tag = "DesktopAndSysTray"
        ' 
        ' NotificationAreaOnlyToolStripMenuItem
        ' 
        NotificationAreaOnlyToolStripMenuItem.CheckOnClick = True
        NotificationAreaOnlyToolStripMenuItem.Name = "NotificationAreaOnlyToolStripMenuItem"
        resources.ApplyResources(NotificationAreaOnlyToolStripMenuItem, "NotificationAreaOnlyToolStripMenuItem")
        NotificationAreaOnlyToolStripMenuItem.Tag = "SysTrayOnly"
        ' 
        ' SettingsToolStripMenuItem
        ' 
        SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem"
        resources.ApplyResources(SettingsToolStripMenuItem, "SettingsToolStripMenuItem")
        ' 
        ' InstallUpgradeToolStripMenuItem
        ' 
        InstallUpgradeToolStripMenuItem.Name = "InstallUpgradeToolStripMenuItem"
        resources.ApplyResources(InstallUpgradeToolStripMenuItem, "InstallUpgradeToolStripMenuItem")
        ' 
        ' VisitMyDotEVTERADotComToolStripMenuItem
        ' 
        VisitMyDotEVTERADotComToolStripMenuItem.Name = "VisitMyDotEVTERADotComToolStripMenuItem"
        resources.ApplyResources(VisitMyDotEVTERADotComToolStripMenuItem, "VisitMyDotEVTERADotComToolStripMenuItem")
        ' 
        ' LicencingToolStripMenuItem
        ' 
        LicencingToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {ActivateLicenceToolStripMenuItem, RefreshLicenceToolStripMenuItem, ToolStripMenuItem1, SwitchSitesToolStripMenuItem})
        resources.ApplyResources(LicencingToolStripMenuItem, "LicencingToolStripMenuItem")
        LicencingToolStripMenuItem.Name = "LicencingToolStripMenuItem"
        ' 
        ' ActivateLicenceToolStripMenuItem
        ' 
        ActivateLicenceToolStripMenuItem.Name = "ActivateLicenceToolStripMenuItem"
        resources.ApplyResources(ActivateLicenceToolStripMenuItem, "ActivateLicenceToolStripMenuItem")
        ' 
        ' RefreshLicenceToolStripMenuItem
        ' 
        resources.ApplyResources(RefreshLicenceToolStripMenuItem, "RefreshLicenceToolStripMenuItem")
        RefreshLicenceToolStripMenuItem.Name = "RefreshLicenceToolStripMenuItem"
        ' 
        ' ToolStripMenuItem1
        ' 
        ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(ToolStripMenuItem1, "ToolStripMenuItem1")
        ' 
        ' SwitchSitesToolStripMenuItem
        ' 
        SwitchSitesToolStripMenuItem.Name = "SwitchSitesToolStripMenuItem"
        resources.ApplyResources(SwitchSitesToolStripMenuItem, "SwitchSitesToolStripMenuItem")
        ' 
        ' ToolStripSeparator5
        ' 
        ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(ToolStripSeparator5, "ToolStripSeparator5")
        ' 
        ' HelpToolStripMenuItem
        ' 
        resources.ApplyResources(HelpToolStripMenuItem, "HelpToolStripMenuItem")
        HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        ' 
        ' AboutToolStripMenuItem3
        ' 
        AboutToolStripMenuItem3.Name = "AboutToolStripMenuItem3"
        resources.ApplyResources(AboutToolStripMenuItem3, "AboutToolStripMenuItem3")
        ' 
        ' ToolStripSeparator4
        ' 
        ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(ToolStripSeparator4, "ToolStripSeparator4")
        ' 
        ' ExitToolStripMenuItem
        ' 
        ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        resources.ApplyResources(ExitToolStripMenuItem, "ExitToolStripMenuItem")
        ' 
        ' PanicButton
        ' 
        PanicButton.CustomAlert = Nothing
        resources.ApplyResources(PanicButton, "PanicButton")
        PanicButton.HeartCount = Integer.MaxValue
        PanicButton.Name = "PanicButton"
        PanicButton.OperationalStatus = evtera.control.lib.ResizablePanicButton.OperationalStates.LicenceInvalid
        PanicButton.PeriodToShowAttendingImage = 0
        PanicButton.Phase = evtera.lib.Emergency.Phases.AllClear
        ' 
        ' SysTrayIcon
        ' 
        SysTrayIcon.ContextMenuStrip = ToolsMenu
        resources.ApplyResources(SysTrayIcon, "SysTrayIcon")
        ' 
        ' DisplayNotificationsAtStartupTimer
        ' 
        DisplayNotificationsAtStartupTimer.Enabled = True
        DisplayNotificationsAtStartupTimer.Interval = 30000
        ' 
        ' SiteSettingsFileWatcher
        ' 
        SiteSettingsFileWatcher.EnableRaisingEvents = True
        SiteSettingsFileWatcher.SynchronizingObject = Me
        ' 
        ' MainForm
        ' 
        resources.ApplyResources(Me, "$this")
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.Fuchsia
        ContextMenuStrip = ToolsMenu
        ControlBox = False
        Controls.Add(PanicButton)
        FormBorderStyle = FormBorderStyle.None
        KeyPreview = True
        MaximizeBox = False
        MinimizeBox = False
        Name = "MainForm"
        ShowInTaskbar = False
        TransparencyKey = Color.Fuchsia
        ToolsMenu.ResumeLayout(False)
        CType(Me.SiteSettingsFileWatcher, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub
#Region "Declarations and Initialisation"
    Friend WithEvents Timer1 As Timer
    Friend WithEvents ToolsMenu As ContextMenuStrip
    Friend WithEvents SettingsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SysTrayIcon As NotifyIcon
    Friend WithEvents TriggerEmergencyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AssistanceNoLongerRequiredToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SwitchLocationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ActivityLogToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PanicButton As evtera.control.lib.ResizablePanicButton
    Friend WithEvents LicencingToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents SwitchSitesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem3 As ToolStripMenuItem
#End Region

End Class
