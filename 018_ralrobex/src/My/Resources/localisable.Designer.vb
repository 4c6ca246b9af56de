Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class localisable
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ralrobex.localisable", GetType(localisable).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property AboutForm_AlertTypeLabel_ReceiveOnly() As String
            Get
                Return ResourceManager.GetString("AboutForm_AlertTypeLabel_ReceiveOnly", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationControl_DontAskAgainConsole_Text() As String
            Get
                Return ResourceManager.GetString("ChooseLocationControl_DontAskAgainConsole_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationControl_DontAskAgainRDP_Text() As String
            Get
                Return ResourceManager.GetString("ChooseLocationControl_DontAskAgainRDP_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationControl_LatitudeField_Watermark() As String
            Get
                Return ResourceManager.GetString("ChooseLocationControl_LatitudeField_Watermark", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationControl_LongitudeField_Watermark() As String
            Get
                Return ResourceManager.GetString("ChooseLocationControl_LongitudeField_Watermark", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationControl_NewLocationWindow_Text() As String
            Get
                Return ResourceManager.GetString("ChooseLocationControl_NewLocationWindow_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationControl_Position_Unknown_Text() As String
            Get
                Return ResourceManager.GetString("ChooseLocationControl_Position_Unknown_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationControl_PositionField_FormatError() As String
            Get
                Return ResourceManager.GetString("ChooseLocationControl_PositionField_FormatError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationControl_RenameLocationWindow_Text() As String
            Get
                Return ResourceManager.GetString("ChooseLocationControl_RenameLocationWindow_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationControl_TelephoneField_TooLong() As String
            Get
                Return ResourceManager.GetString("ChooseLocationControl_TelephoneField_TooLong", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationControl_TelephoneField_ValidationError() As String
            Get
                Return ResourceManager.GetString("ChooseLocationControl_TelephoneField_ValidationError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationControl_TelephoneField_Watermark() As String
            Get
                Return ResourceManager.GetString("ChooseLocationControl_TelephoneField_Watermark", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationControl_TelephoneNumber_Unknown_Text() As String
            Get
                Return ResourceManager.GetString("ChooseLocationControl_TelephoneNumber_Unknown_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationForm_FormClosing_ShortDescriptionRequired_Message_Caption() As String
            Get
                Return ResourceManager.GetString("ChooseLocationForm_FormClosing_ShortDescriptionRequired_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationForm_FormClosing_ShortDescriptionRequired_Message_Text() As String
            Get
                Return ResourceManager.GetString("ChooseLocationForm_FormClosing_ShortDescriptionRequired_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationForm_InvalidCombinationOfSettings_Caption() As String
            Get
                Return ResourceManager.GetString("ChooseLocationForm_InvalidCombinationOfSettings_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationForm_InvalidCombinationOfSettings_Text() As String
            Get
                Return ResourceManager.GetString("ChooseLocationForm_InvalidCombinationOfSettings_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationForm_ShortDescriptionRequired() As String
            Get
                Return ResourceManager.GetString("ChooseLocationForm_ShortDescriptionRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ChooseLocationForm_UnknownLocation() As String
            Get
                Return ResourceManager.GetString("ChooseLocationForm_UnknownLocation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DefaultCustomAlertText() As String
            Get
                Return ResourceManager.GetString("DefaultCustomAlertText", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property HardwareSwitchSettingsForm_CustomAlertPicker_ValueRequired() As String
            Get
                Return ResourceManager.GetString("HardwareSwitchSettingsForm_CustomAlertPicker_ValueRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property HardwareSwitchSettingsForm_PortnameField_ValueRequired() As String
            Get
                Return ResourceManager.GetString("HardwareSwitchSettingsForm_PortnameField_ValueRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property HardwareSwitchSettingsForm_PortnameInUse_Message_Caption() As String
            Get
                Return ResourceManager.GetString("HardwareSwitchSettingsForm_PortnameInUse_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property HardwareSwitchSettingsForm_PortnameInUse_Message_Text() As String
            Get
                Return ResourceManager.GetString("HardwareSwitchSettingsForm_PortnameInUse_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property HardwareSwitchSettingsForm_PortnameInvalid_Message_Caption() As String
            Get
                Return ResourceManager.GetString("HardwareSwitchSettingsForm_PortnameInvalid_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property HardwareSwitchSettingsForm_PortnameInvalid_Message_Text() As String
            Get
                Return ResourceManager.GetString("HardwareSwitchSettingsForm_PortnameInvalid_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property HardwareSwitchSettingsForm_ShortDescriptionRequired() As String
            Get
                Return ResourceManager.GetString("HardwareSwitchSettingsForm_ShortDescriptionRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property HelpURL() As String
            Get
                Return ResourceManager.GetString("HelpURL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_AlertTypeNoLongerAvailable_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_AlertTypeNoLongerAvailable_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_AlertTypeNoLongerAvailable_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_AlertTypeNoLongerAvailable_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_AssumedLocationName_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_AssumedLocationName_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_AssumedLocationName_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_AssumedLocationName_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_AssumedLocationNameButYouCannotChange_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_AssumedLocationNameButYouCannotChange_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_AssumedLocationNameButYouCannotChange_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_AssumedLocationNameButYouCannotChange_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_AttemptToTriggerWhenInReceiveOnlyMode_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_AttemptToTriggerWhenInReceiveOnlyMode_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_AttemptToTriggerWhenInReceiveOnlyMode_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_AttemptToTriggerWhenInReceiveOnlyMode_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_Beta_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_Beta_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_Beta_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_Beta_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_CancelEmergency_AreYouSure_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_CancelEmergency_AreYouSure_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_CancelEmergency_AreYouSure_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_CancelEmergency_AreYouSure_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_CancelEmergency_AreYouSureWhenAlert_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_CancelEmergency_AreYouSureWhenAlert_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_ConnectionToServiceFailed_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_ConnectionToServiceFailed_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_ConnectionToServiceFailed_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_ConnectionToServiceFailed_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_DoRefresh_NetworkUnavailable_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_DoRefresh_NetworkUnavailable_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_DoRefresh_NetworkUnavailable_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_DoRefresh_NetworkUnavailable_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_DoSetLicence_NetworkUnavailable_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_DoSetLicence_NetworkUnavailable_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_DoSetLicence_NetworkUnavailable_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_DoSetLicence_NetworkUnavailable_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_ErrorInStartup_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_ErrorInStartup_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_ErrorInStartup_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_ErrorInStartup_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_FormClosing_AreYouSure_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_FormClosing_AreYouSure_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_FormClosing_AreYouSure_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_FormClosing_AreYouSure_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_FormClosing_EmergenciesUnactioned_AreYouSure_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_FormClosing_EmergenciesUnactioned_AreYouSure_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_FormClosing_EmergencyInProgress_AreYouSure_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_FormClosing_EmergencyInProgress_AreYouSure_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_FormClosing_EmergencyUnactioned_AreYouSure_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_FormClosing_EmergencyUnactioned_AreYouSure_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_HotkeyInUse_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_HotkeyInUse_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_HotkeyInUse_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_HotkeyInUse_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_LicenceExpiresSoon_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_LicenceExpiresSoon_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_LicenceExpiresSoon_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_LicenceExpiresSoon_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_LicenceExpiresSoonAskAdministrator_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_LicenceExpiresSoonAskAdministrator_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_LicenceExpiresSoonAskAdministrator_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_LicenceExpiresSoonAskAdministrator_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_LicenceHasExpired_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_LicenceHasExpired_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_LicenceHasExpired_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_LicenceHasExpired_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_LicenceHasExpiredAskAdministrator_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_LicenceHasExpiredAskAdministrator_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_LicenceHasExpiredAskAdministrator_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_LicenceHasExpiredAskAdministrator_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_LicenceUnchanged_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_LicenceUnchanged_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_LicenceUnchanged_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_LicenceUnchanged_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_LicenceUpdated_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_LicenceUpdated_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_LicenceUpdated_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_LicenceUpdated_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_Menu_Cancel() As String
            Get
                Return ResourceManager.GetString("MainForm_Menu_Cancel", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_Menu_CustomAlert() As String
            Get
                Return ResourceManager.GetString("MainForm_Menu_CustomAlert", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_Menu_CustomAlert_Cancel() As String
            Get
                Return ResourceManager.GetString("MainForm_Menu_CustomAlert_Cancel", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_Menu_CustomAlert_Default() As String
            Get
                Return ResourceManager.GetString("MainForm_Menu_CustomAlert_Default", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_Menu_CustomAlert_Raise() As String
            Get
                Return ResourceManager.GetString("MainForm_Menu_CustomAlert_Raise", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_Menu_NoCustomAlerts() As String
            Get
                Return ResourceManager.GetString("MainForm_Menu_NoCustomAlerts", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_Menu_Raise() As String
            Get
                Return ResourceManager.GetString("MainForm_Menu_Raise", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_Menu_ReceiveOnly() As String
            Get
                Return ResourceManager.GetString("MainForm_Menu_ReceiveOnly", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_MissingAlertTypeImage_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_MissingAlertTypeImage_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_MissingAlertTypeImage_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_MissingAlertTypeImage_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_NoLicence_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_NoLicence_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_NoLicence_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_NoLicence_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_NoLicenceAskAdministrator_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_NoLicenceAskAdministrator_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_NoLicenceAskAdministrator_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_NoLicenceAskAdministrator_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_OnlyAdminsCanUpgrade_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_OnlyAdminsCanUpgrade_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_OnlyAdminsCanUpgrade_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_OnlyAdminsCanUpgrade_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_PanicButton_AttendingState_Tooltip() As String
            Get
                Return ResourceManager.GetString("MainForm_PanicButton_AttendingState_Tooltip", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_PanicButton_DownState_Tooltip() As String
            Get
                Return ResourceManager.GetString("MainForm_PanicButton_DownState_Tooltip", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_PanicButton_LicenceExpired_Tooltip() As String
            Get
                Return ResourceManager.GetString("MainForm_PanicButton_LicenceExpired_Tooltip", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_PanicButton_NoColleagues_Tooltip() As String
            Get
                Return ResourceManager.GetString("MainForm_PanicButton_NoColleagues_Tooltip", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_PanicButton_NoLicenceState_Tooltip() As String
            Get
                Return ResourceManager.GetString("MainForm_PanicButton_NoLicenceState_Tooltip", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_PanicButton_ReceiveOnly_Tooltip() As String
            Get
                Return ResourceManager.GetString("MainForm_PanicButton_ReceiveOnly_Tooltip", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_PanicButton_UpState_Tooltip() As String
            Get
                Return ResourceManager.GetString("MainForm_PanicButton_UpState_Tooltip", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_RestartedBecauseSiteFileChanged_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_RestartedBecauseSiteFileChanged_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_RestartedBecauseSiteFileChanged_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_RestartedBecauseSiteFileChanged_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_SiteSettingsUnchanged_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_SiteSettingsUnchanged_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_SiteSettingsUnchanged_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_SiteSettingsUnchanged_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_SiteSettingsUpdated_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_SiteSettingsUpdated_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_SiteSettingsUpdated_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_SiteSettingsUpdated_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_SwitchedToReceiveOnlyMode_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_SwitchedToReceiveOnlyMode_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_SwitchedToReceiveOnlyMode_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_SwitchedToReceiveOnlyMode_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_TipWhenTriggered_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_TipWhenTriggered_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_TipWhenTriggered_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_TipWhenTriggered_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_TipWhenTriggeredIfColleaguesUnavailable_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_TipWhenTriggeredIfColleaguesUnavailable_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_TipWhenTriggeredIfColleaguesUnavailable_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_TipWhenTriggeredIfColleaguesUnavailable_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_UpgradeAvailable_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_UpgradeAvailable_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_UpgradeAvailable_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_UpgradeAvailable_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_UpgradeAvailableForAdministrator_Message_Caption() As String
            Get
                Return ResourceManager.GetString("MainForm_UpgradeAvailableForAdministrator_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MainForm_UpgradeAvailableForAdministrator_Message_Text() As String
            Get
                Return ResourceManager.GetString("MainForm_UpgradeAvailableForAdministrator_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RegisterForTrialURL() As String
            Get
                Return ResourceManager.GetString("RegisterForTrialURL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SelectLicenceForm_RequestLicence_NetworkUnavailable_Caption() As String
            Get
                Return ResourceManager.GetString("SelectLicenceForm_RequestLicence_NetworkUnavailable_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SelectLicenceForm_RequestLicence_NetworkUnavailable_Text() As String
            Get
                Return ResourceManager.GetString("SelectLicenceForm_RequestLicence_NetworkUnavailable_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_AlertTypeMightNotBePermittedLabel_Text() As String
            Get
                Return ResourceManager.GetString("SettingsForm_AlertTypeMightNotBePermittedLabel_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_DisplayNameField_ValidationError() As String
            Get
                Return ResourceManager.GetString("SettingsForm_DisplayNameField_ValidationError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_GetMoreSwitchesLabel_URL() As String
            Get
                Return ResourceManager.GetString("SettingsForm_GetMoreSwitchesLabel_URL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_HardwareSwitchIsDisabled_Text() As String
            Get
                Return ResourceManager.GetString("SettingsForm_HardwareSwitchIsDisabled_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_HardwareSwitchIsEnabled_Text() As String
            Get
                Return ResourceManager.GetString("SettingsForm_HardwareSwitchIsEnabled_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_HardwareSwitchLocationIsImplicit_Text() As String
            Get
                Return ResourceManager.GetString("SettingsForm_HardwareSwitchLocationIsImplicit_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_ImportSettingsFile_FileIsOlderWarningCaption() As String
            Get
                Return ResourceManager.GetString("SettingsForm_ImportSettingsFile_FileIsOlderWarningCaption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_ImportSettingsFile_FileIsOlderWarningText() As String
            Get
                Return ResourceManager.GetString("SettingsForm_ImportSettingsFile_FileIsOlderWarningText", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_ImportSettingsFile_FileNotImportedCaption() As String
            Get
                Return ResourceManager.GetString("SettingsForm_ImportSettingsFile_FileNotImportedCaption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_ImportSettingsFile_FileNotImportedText() As String
            Get
                Return ResourceManager.GetString("SettingsForm_ImportSettingsFile_FileNotImportedText", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_ImportSettingsFile_InvalidContentsCaption() As String
            Get
                Return ResourceManager.GetString("SettingsForm_ImportSettingsFile_InvalidContentsCaption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_ImportSettingsFile_InvalidContentsText() As String
            Get
                Return ResourceManager.GetString("SettingsForm_ImportSettingsFile_InvalidContentsText", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_ImportSettingsFile_SuccessCaption() As String
            Get
                Return ResourceManager.GetString("SettingsForm_ImportSettingsFile_SuccessCaption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_ImportSettingsFile_SuccessText() As String
            Get
                Return ResourceManager.GetString("SettingsForm_ImportSettingsFile_SuccessText", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_InvalidCombinationOfSettings_Caption() As String
            Get
                Return ResourceManager.GetString("SettingsForm_InvalidCombinationOfSettings_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_InvalidCombinationOfSettings_Text() As String
            Get
                Return ResourceManager.GetString("SettingsForm_InvalidCombinationOfSettings_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_SelectASwitchFirst_Message_Caption() As String
            Get
                Return ResourceManager.GetString("SettingsForm_SelectASwitchFirst_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_SelectASwitchFirst_Message_Text() As String
            Get
                Return ResourceManager.GetString("SettingsForm_SelectASwitchFirst_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_SwitchCannotBeDeleted_Message_Caption() As String
            Get
                Return ResourceManager.GetString("SettingsForm_SwitchCannotBeDeleted_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_SwitchCannotBeDeleted_Message_Text() As String
            Get
                Return ResourceManager.GetString("SettingsForm_SwitchCannotBeDeleted_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_TestAlarmSoundButton_Message_Cannot_Play_Caption() As String
            Get
                Return ResourceManager.GetString("SettingsForm_TestAlarmSoundButton_Message_Cannot_Play_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_TestAlarmSoundButton_Message_Cannot_Play_Text() As String
            Get
                Return ResourceManager.GetString("SettingsForm_TestAlarmSoundButton_Message_Cannot_Play_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_TestAlarmSoundButton_Message_Caption() As String
            Get
                Return ResourceManager.GetString("SettingsForm_TestAlarmSoundButton_Message_Caption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_TestAlarmSoundButton_Message_Text() As String
            Get
                Return ResourceManager.GetString("SettingsForm_TestAlarmSoundButton_Message_Text", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettingsForm_Validation_Failed_Hotkey_In_Use() As String
            Get
                Return ResourceManager.GetString("SettingsForm_Validation_Failed_Hotkey_In_Use", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
