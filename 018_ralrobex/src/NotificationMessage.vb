' Builds the balloon-tip messages that the main form queues and shows from the notification area.
' Each message is a fixed bundle of a key, a caption, a body and a tool-tip icon. There is one
' shared factory function per preset key; it reads the caption and body from the localisable
' resources and fills in any date, location name or alert-type name with String.Format. When a
' custom alert asks for no tip, the trigger factories return the Silent preset, so the caller can
' queue the result without checking it first. Tip text taken from configuration goes through
' FormatTip, which falls back to the raw text when formatting fails.
Imports evtera.lib.Configuration

Public Class NotificationMessage

    ' A bunch of presets
    Public Enum Keys
        ''' <summary>
        ''' ShowNextNotification drops a Silent message without tracing it and keeps looping, so the
        ''' next queued message is still shown in the same tick.
        ''' </summary>
        Silent ' Do not display this message
        ''' <summary>
        ''' Each AskAdministrator licence key pairs with the key just before it.
        ''' QueueLicenceNotification picks the plain one when IsAdministrator is true and the
        ''' AskAdministrator one otherwise.
        ''' </summary>
        NoLicence
        NoLicenceAskAdministrator
        LicenceExpired
        LicenceExpiredAskAdministrator
        LicenceExpiresSoon
        LicenceExpiresSoonAskAdministrator
        UpgradeReadyToInstall
        UpgradeReadyForAdministratorToInstall
        AssumedLocationName
        AssumedLocationNameButYouCannotChange
        ButtonTriggered
        ButtonTriggeredButAssistanceUnavailable
        ''' <summary>
        ''' The main form queues this each time its service status moves to Disconnected. It also
        ''' queues it on every attempt to raise an alert while it has no IPM client.
        ''' </summary>
        ConnectionToServiceFailed
        Beta
        RestartedBecauseSiteFileChanged
        MissingAlertTypeImagery
        AlertTypeNoLongerAvailable
        SwitchedToReceiveOnlyMode
        AttemptToTriggerWhenInReceiveOnlyMode
    End Enum

    ''' <summary>
    ''' A key suitable for logging or identifying a particular message.
    ''' </summary>
    Public ReadOnly Property Key As Keys

    ''' <summary>
    ''' The string to be displayed to the user
    ''' </summary>
    Public ReadOnly Property Caption As String

    ''' <summary>
    ''' The string to be displayed to the user
    ''' </summary>
    Public ReadOnly Property Body As String

    ''' <summary>
    ''' The <see cref="System.Windows.Forms.ToolTipIcon"/> that describes the general level of alert of the message.
    ''' </summary>
    Public ReadOnly Property Icon As ToolTipIcon

    ''' <summary>
    ''' Nothing is validated here. The factories that take arguments check those arguments
    ''' themselves before calling this constructor.
    ''' </summary>
    Public Sub New(key As Keys, caption As String, body As String, icon As ToolTipIcon)
        Me.Key = key
        Me.Caption = caption
        Me.Body = body
        Me.Icon = icon
    End Sub

    ''' <summary>
    ''' Its empty caption and body are never displayed. It exists so that a factory can return a
    ''' message even when no balloon should appear.
    ''' </summary>
    Public Shared Function Silent() As NotificationMessage
        Return New NotificationMessage(Keys.Silent, String.Empty, String.Empty, ToolTipIcon.None)
    End Function
    Public Shared Function NoLicence() As NotificationMessage
        Return New NotificationMessage(Keys.NoLicence, My.Resources.localisable.MainForm_NoLicence_Message_Caption, My.Resources.localisable.MainForm_NoLicence_Message_Text, ToolTipIcon.Warning)
    End Function
    Public Shared Function NoLicenceAskAdministrator() As NotificationMessage
        Return New NotificationMessage(Keys.NoLicenceAskAdministrator, My.Resources.localisable.MainForm_NoLicenceAskAdministrator_Message_Caption, My.Resources.localisable.MainForm_NoLicenceAskAdministrator_Message_Text, ToolTipIcon.Warning)
    End Function
    Public Shared Function LicenceExpired(d As Date) As NotificationMessage

        ' The pattern string comes from the UI culture, but ToString with no provider fills in
        ' month and day names from the current culture. The two cultures can differ.
        Dim messageBody = String.Format(My.Resources.localisable.MainForm_LicenceHasExpired_Message_Text, d.ToString(Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.LongDatePattern))
        Return New NotificationMessage(Keys.LicenceExpired, My.Resources.localisable.MainForm_LicenceHasExpired_Message_Caption, messageBody, ToolTipIcon.Warning)
    End Function
    Public Shared Function LicenceExpiredAskAdministrator(d As Date) As NotificationMessage

        Dim messageBody = String.Format(My.Resources.localisable.MainForm_LicenceHasExpiredAskAdministrator_Message_Text, d.ToString(Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.LongDatePattern))
        Return New NotificationMessage(Keys.LicenceExpiredAskAdministrator, My.Resources.localisable.MainForm_LicenceHasExpiredAskAdministrator_Message_Caption, messageBody, ToolTipIcon.Warning)
    End Function
    Public Shared Function LicenceExpiresSoon(d As Date) As NotificationMessage

        Dim messageBody = String.Format(My.Resources.localisable.MainForm_LicenceExpiresSoon_Message_Text, d.ToString(Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.LongDatePattern))
        Return New NotificationMessage(Keys.LicenceExpiresSoon, My.Resources.localisable.MainForm_LicenceExpiresSoon_Message_Caption, messageBody, ToolTipIcon.Warning)
    End Function
    Public Shared Function LicenceExpiresSoonAskAdministrator(d As Date) As NotificationMessage

        Dim messageBody = String.Format(My.Resources.localisable.MainForm_LicenceExpiresSoonAskAdministrator_Message_Text, d.ToString(Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.LongDatePattern))
        Return New NotificationMessage(Keys.LicenceExpiresSoonAskAdministrator, My.Resources.localisable.MainForm_LicenceExpiresSoonAskAdministrator_Message_Caption, messageBody, ToolTipIcon.Warning)
    End Function
    Public Shared Function UpgradeReadyToInstall() As NotificationMessage
        Return New NotificationMessage(Keys.UpgradeReadyToInstall, My.Resources.localisable.MainForm_UpgradeAvailable_Message_Caption, My.Resources.localisable.MainForm_UpgradeAvailable_Message_Text, ToolTipIcon.Info)
    End Function
    Public Shared Function UpgradeReadyForAdministratorToInstall() As NotificationMessage
        Return New NotificationMessage(Keys.UpgradeReadyForAdministratorToInstall, My.Resources.localisable.MainForm_UpgradeAvailableForAdministrator_Message_Caption, My.Resources.localisable.MainForm_UpgradeAvailableForAdministrator_Message_Text, ToolTipIcon.Info)
    End Function
    Public Shared Function AssumedLocationName(locName As String) As NotificationMessage
        ' String.Format would render Nothing as an empty string, so a missing name is refused here
        ' instead of producing a message with a blank location.
        If locName Is Nothing Then Throw New ArgumentNullException("locName")

        Dim messageBody = String.Format(My.Resources.localisable.MainForm_AssumedLocationName_Message_Text, locName)
        Return New NotificationMessage(Keys.AssumedLocationName, My.Resources.localisable.MainForm_AssumedLocationName_Message_Caption, messageBody, ToolTipIcon.Info)
    End Function
    Public Shared Function AssumedLocationNameButYouCannotChange(locName As String) As NotificationMessage
        If locName Is Nothing Then Throw New ArgumentNullException("locName")

        Return New NotificationMessage(Keys.AssumedLocationNameButYouCannotChange, My.Resources.localisable.MainForm_AssumedLocationNameButYouCannotChange_Message_Caption, String.Format(My.Resources.localisable.MainForm_AssumedLocationNameButYouCannotChange_Message_Text, locName), ToolTipIcon.Info)
    End Function
    ''' <summary>
    ''' This is the only preset with the Error icon. Every other preset uses Warning, Info or None.
    ''' </summary>
    Public Shared Function ConnectionToServiceFailed() As NotificationMessage
        Return New NotificationMessage(Keys.ConnectionToServiceFailed, My.Resources.localisable.MainForm_ConnectionToServiceFailed_Message_Caption, My.Resources.localisable.MainForm_ConnectionToServiceFailed_Message_Text, ToolTipIcon.Error)
    End Function
    Public Shared Function Beta() As NotificationMessage
        Return New NotificationMessage(Keys.Beta, My.Resources.localisable.MainForm_Beta_Message_Caption, My.Resources.localisable.MainForm_Beta_Message_Text, ToolTipIcon.Warning)
    End Function
    Public Shared Function RestartedBecauseSiteFileChanged() As NotificationMessage
        Return New NotificationMessage(Keys.RestartedBecauseSiteFileChanged, My.Resources.localisable.MainForm_RestartedBecauseSiteFileChanged_Message_Caption, My.Resources.localisable.MainForm_RestartedBecauseSiteFileChanged_Message_Text, ToolTipIcon.Info)
    End Function
    Public Shared Function MissingAlertTypeImagery() As NotificationMessage
        Return New NotificationMessage(Keys.MissingAlertTypeImagery, My.Resources.localisable.MainForm_MissingAlertTypeImage_Message_Caption, My.Resources.localisable.MainForm_MissingAlertTypeImage_Message_Text, ToolTipIcon.Warning)
    End Function
    Public Shared Function AlertTypeNoLongerAvailable(previousAlertTypeKey As String, replacementAlertTypeKey As String) As NotificationMessage
        If previousAlertTypeKey Is Nothing Then Throw New ArgumentNullException("previousAlertTypeKey")
        If replacementAlertTypeKey Is Nothing Then Throw New ArgumentNullException("replacementAlertTypeKey")

        ' Raw keys are the fallback, so the message can still name an alert type that site
        ' settings no longer list.
        Dim replacementCaption = replacementAlertTypeKey
        Dim previousCaption = previousAlertTypeKey

        ' Site settings are fetched once and used for both lookups. For example, if the previous
        ' key "lockdown" is gone and "medical" is listed with the display name "Medical
        ' emergency", the message shows "lockdown" and "Medical emergency".
        With site_settings.Fetch
            If .customAlertsList.ContainsKey(previousAlertTypeKey) Then previousCaption = .customAlertsList(previousAlertTypeKey).DisplayName
            If .customAlertsList.ContainsKey(replacementAlertTypeKey) Then replacementCaption = .customAlertsList(replacementAlertTypeKey).DisplayName
        End With

        ' Caption and body are both formatted with {0} as the previous name and {1} as the
        ' replacement name.
        Return New NotificationMessage(Keys.AlertTypeNoLongerAvailable, String.Format(My.Resources.localisable.MainForm_AlertTypeNoLongerAvailable_Message_Caption, previousCaption, replacementCaption), String.Format(My.Resources.localisable.MainForm_AlertTypeNoLongerAvailable_Message_Text, previousCaption, replacementCaption), ToolTipIcon.Info)
    End Function
    Public Shared Function SwitchedToReceiveOnlyMode() As NotificationMessage
        Return New NotificationMessage(Keys.SwitchedToReceiveOnlyMode, My.Resources.localisable.MainForm_SwitchedToReceiveOnlyMode_Message_Caption, My.Resources.localisable.MainForm_SwitchedToReceiveOnlyMode_Message_Text, ToolTipIcon.Info)
    End Function
    Public Shared Function AttemptToTriggerWhenInReceiveOnlyMode(locName As String) As NotificationMessage
        If locName Is Nothing Then Throw New ArgumentNullException("locName")

        Dim messageBody = String.Format(My.Resources.localisable.MainForm_AttemptToTriggerWhenInReceiveOnlyMode_Message_Text, locName)
        Return New NotificationMessage(Keys.AttemptToTriggerWhenInReceiveOnlyMode, My.Resources.localisable.MainForm_AttemptToTriggerWhenInReceiveOnlyMode_Message_Caption, messageBody, ToolTipIcon.Warning)
    End Function
    ''' <summary>
    ''' The alert's tip source decides the body. None gives the Silent preset, ResourceFile gives
    ''' the fixed localised text, and Configuration gives the site's own text.
    ''' </summary>
    Public Shared Function ButtonTriggered(alertType As custom_alert) As NotificationMessage
        If alertType Is Nothing Then Throw New ArgumentNullException("alertType")
        Dim messageBody As String
        Select Case alertType.SourceOfTipWhenTriggered
            Case custom_alert.SourceOfTip.None
                Return Silent()

            Case custom_alert.SourceOfTip.ResourceFile
                messageBody = My.Resources.localisable.MainForm_TipWhenTriggered_Text

            Case custom_alert.SourceOfTip.Configuration
                ' TipWhenTriggered is a composite format string whose {0} gets the title-cased
                ' display name: "fire in kitchen" becomes "Fire In Kitchen", while an all-caps
                ' word such as "ICU" stays as it is. A custom text that is not a valid
                ' format string, such as one with a stray brace, is shown as it is.
                messageBody = FormatTip(alertType.TipWhenTriggered, _
                                     Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(alertType.DisplayName))
        End Select

        Return New NotificationMessage(Keys.ButtonTriggered, My.Resources.localisable.MainForm_TipWhenTriggered_Caption, messageBody, ToolTipIcon.Info)

    End Function
    ''' <summary>
    ''' This follows the same steps as ButtonTriggered but uses the colleagues-unavailable tip and a
    ''' Warning icon. RaiseLocalEmergency picks it when the button's heart count is zero or less at
    ''' the moment of raising.
    ''' </summary>
    Public Shared Function ButtonTriggeredButAssistanceUnavailable(alertType As custom_alert) As NotificationMessage
        If alertType Is Nothing Then Throw New ArgumentNullException("alertType")
        Dim messageBody As String
        Select Case alertType.SourceOfTipWhenTriggeredIfColleaguesUnavailable
            Case custom_alert.SourceOfTip.None
                Return Silent()

            Case custom_alert.SourceOfTip.ResourceFile
                messageBody = My.Resources.localisable.MainForm_TipWhenTriggeredIfColleaguesUnavailable_Text

            Case custom_alert.SourceOfTip.Configuration
                messageBody = FormatTip(alertType.TipWhenTriggeredIfColleaguesUnavailable, _
                                     Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(alertType.DisplayName))
        End Select

        Return New NotificationMessage(Keys.ButtonTriggeredButAssistanceUnavailable, My.Resources.localisable.MainForm_TipWhenTriggeredIfColleaguesUnavailable_Caption, messageBody, ToolTipIcon.Warning)

    End Function

    ''' <summary>
    ''' Only FormatException is caught. With a single argument supplied, a tip containing "{1}" also
    ''' fails because index 1 is out of range, and it comes back unchanged. A tip with no
    ''' placeholder is returned as written, and the display name is simply unused.
    ''' </summary>
    Private Shared Function FormatTip(tip As String, displayName As String) As String
        Try
            Return String.Format(tip, displayName)
        Catch ex As FormatException
            Return tip
        End Try
    End Function

End Class
