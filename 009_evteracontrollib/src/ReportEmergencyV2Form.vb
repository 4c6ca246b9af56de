' Shows one raised emergency to the user and keeps that display current as the alert changes. It
' sets the title, headline, picture and timeline from the emergency's category, using the site's
' custom alert settings when the category matches one. It sounds and repeats an alarm and flashes
' the window until someone responds, the alert is cancelled or the screensaver takes over. Callers
' construct the form with the emergency, station and location and then call Raise to show it;
' Attend, AllClear and the emergency setter update it afterwards. Messages leave only through the
' OnMessageToSend event, and shared counters raise FirstOpened when the first instance loads and
' LastClosed when the last one closes.
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Windows.Forms
Imports evtera.lib
Imports evtera.lib.IPM
Imports evtera.lib.Misc
Imports Microsoft.SqlServer.Types
Imports obrenix.lib

Public Class ReportEmergencyV2Form
    ''' <summary>
    ''' The form never delivers messages itself. Handlers of OnMessageToSend do the sending, and for
    ''' a colleague list request the handler must fill e.Response before RaiseEvent returns, because
    ''' GetLatestColleagueList reads it straight afterwards.
    ''' </summary>
    Public Delegate Sub OnMessageToSendEventHandler(sender As Object, e As MessageToSendEventArgs)
    Public Event OnMessageToSend As OnMessageToSendEventHandler

    'Note on reentrancy in this form:
    'A LegacyButton may have multiple emergencies associated with it at the same time.
    'The designed behavoiur is that such are shown in a cascade. That is, multiple ReportEmergencyForm instances can
    '  exist at once, and the user can step through them by closing each one in turn.
    'So, for all those rare times we need per-form behaviour, an instance of 
    '  ReportEmergencyV2Form is written to be reentrant because ReportEmergencyV2Form can be instanced more than
    '  once at the same time.
    'In the code below such a per-form aspect can be though of as Me. I.e. a piece of data on a specific instance.
    'Conversely some aspects of ReportEmergencyForm have to be shared between instances and those are identified with
    '  Shared (static) Name Spaces, Events, and Methods
    '

    Private Shared _countLock As Object = New Object
    ''' <summary>
    ''' Counts loaded instances. It is changed only under _countLock, in Load and FormClosed, and
    ''' the 0 to 1 and 1 to 0 crossings drive FirstOpened and LastClosed.
    ''' </summary>
    Private Shared _count As Integer = 0
    ''' <summary>
    ''' Holds the IDs of emergencies that got a form in the constructor, excluding legacy-button
    ''' emergencies; nothing in this class removes an entry.
    ''' </summary>
    Private Shared _alreadySeen As List(Of Guid) = New List(Of Guid)

    Public Shared ReadOnly Property Count As Integer
        Get
            Return _count
        End Get
    End Property

    Public Shared Function AlreadySeen(id As Guid)
        Return _alreadySeen.Contains(id)
    End Function
    ''' <summary>
    ''' RaiseEvent fires only handlers attached to the instance that crosses the threshold. A
    ''' subscriber must therefore attach to every instance to be sure of seeing FirstOpened and
    ''' LastClosed.
    ''' </summary>
    Public Event FirstOpened As FirstOpenedEventHandler
    Public Delegate Sub FirstOpenedEventHandler(sender As Object, e As EventArgs)
    Public Event LastClosed As LastClosedEventHandler
    Public Delegate Sub LastClosedEventHandler(sender As Object, e As EventArgs)

    'Behaviour on close if an application exit is attempted
    Public Enum ActionOnClose
        Allow
        Prompt
        PreventClose
    End Enum
    Private _myTraceSource As New TraceSource(Me.GetType().FullName)
    ''' <summary>
    ''' Created lazily in AttractionsOn for the current category, and stopped and disposed in
    ''' AttractionsOff. PlayAlarmSoundOnce may swap it for the built-in sound.
    ''' </summary>
    Private _player As Media.SoundPlayer
    ''' <summary>
    ''' The station and location identify this workstation. Attend uses them to recognise the user's
    ''' own response, RefreshAvailableResponders uses them to skip this user, and DoAttendEmergency
    ''' puts them in the outgoing message.
    ''' </summary>
    Private _stationId As PhysicalAddress
    Private _location As LocationController
    ''' <summary>
    ''' Set by Raise; AppendToTimeline measures every offset from this moment.
    ''' </summary>
    Private _startedAt As Date
    ''' <summary>
    ''' Attend and DoAttendEmergency set this flag, and AllClear sets _hasBeenCancelled. Raise
    ''' clears both. Either flag stops RegainFromScreensaver from restarting the alarm and turns off
    ''' the close confirmation.
    ''' </summary>
    Private _someoneIsResponding As Boolean = False
    Private _iAmAResponder As Boolean = False
    Private _hasBeenCancelled As Boolean = False
    ''' <summary>
    ''' Read once per instance when it is created, and keyed by category name. When it is Nothing,
    ''' every emergency gets the normal texts.
    ''' </summary>
    Private _customAlerts As Configuration.custom_alert_list =
    evtera.lib.Configuration.site_settings.Fetch.customAlertsList

    Private _actionOnApplicationExitIfEmergencyActive As ActionOnClose = ActionOnClose.Prompt
    Public Property ActionOnApplicationExitIfEmergencyActive As ActionOnClose
        Get
            Return _actionOnApplicationExitIfEmergencyActive
        End Get
        Set
            _actionOnApplicationExitIfEmergencyActive = Value
        End Set
    End Property

    Private _actionOnCloseIfEmergencyActive As ActionOnClose = ActionOnClose.Prompt
    Public Property ActionOnCloseIfEmergencyActive As ActionOnClose
        Get
            Return _actionOnCloseIfEmergencyActive
        End Get
        Set
            _actionOnCloseIfEmergencyActive = Value
        End Set
    End Property

    Private _emergency As Emergency
    ''' <summary>
    ''' The order matters here. The alarm is stopped first. SetAlertData runs while _emergency still
    ''' holds the old value, so its reclassification check compares the old category with the new
    ''' one. The alarm is restarted only after the assignment, so the new sound matches the new
    ''' category.
    ''' </summary>
    Public Property emergency As Emergency
        Get
            Return _emergency
        End Get
        Set
            'Put the ID on the form if this is for real data, as against a designer preview
            If _emergency Is Nothing AndAlso value IsNot Nothing Then
                IDLabel.Text = value.ID.ToString()
            End If

            ' True only when an emergency is already held and the category differs, for example
            ' when "customalert.default" becomes another configured key. A first assignment or a
            ' same-category update leaves the alarm untouched.
            Dim customAlertChanged = (_emergency IsNot Nothing AndAlso _emergency.CategoryName <> value.CategoryName)

            If customAlertChanged Then
                AttractionsOff()
            End If

            SetAlertData(value)

            _emergency = value

            ' AttractionsOff left _player as Nothing, so AttractionsOn builds a new player for the
            ' new category.
            If customAlertChanged Then
                AttractionsOn()
            End If

            Me.FormatLocationNameField(_emergency)
        End Set
    End Property

    Private _doNotObscure As Form
    Public Property DoNotObscure As Form
        Get
            Return _doNotObscure
        End Get
        Set
            _doNotObscure = Value
        End Set
    End Property

    ''' <summary>
    ''' Mnemonics are honoured only while Alt is held. A bare keystroke returns False, so typing a
    ''' letter cannot press a button such as I Will Attend.
    ''' </summary>
    Protected Overrides Function ProcessDialogChar(charCode As Char) As Boolean
        If ((ModifierKeys And Keys.Alt) <> Keys.Alt) Then
            Return False
        Else
            Return MyBase.ProcessDialogChar(charCode)
        End If
    End Function

    ''' <summary>
    ''' Applies the custom alert texts and image when the category is a configured custom alert, and
    ''' the generic texts otherwise. Any of the four caught exceptions is traced and falls back to
    ''' SetNormalData.
    ''' </summary>
    Private Sub SetAlertData(emergency As Emergency)
        Dim rm As Resources.ResourceManager

        Try
            ' Images come from the non-localisable resource set embedded in this form's assembly.
            rm = New Resources.ResourceManager("evtera.control.lib.nonlocalisable",
            GetType(ReportEmergencyV2Form).Assembly)

            If _customAlerts IsNot Nothing AndAlso _customAlerts.ContainsKey(emergency.CategoryName) Then
                Dim customAlert = _customAlerts(emergency.CategoryName)
                Me.Text = String.Format(My.Resources.localisable.ReportEmergencyForm_TextWhenAlert_Raised,
                                        customAlert.DisplayName)
                Dim imageForCustomAlert = CType(rm.GetObject(customAlert.ImageResourceName), Bitmap)

                ' When the named image is missing, "border_none" is used instead, so SetNormalData
                ' below runs only if both lookups return Nothing.
                If imageForCustomAlert Is Nothing Then imageForCustomAlert = CType(rm.GetObject("border_none"), Bitmap)

                ' The default custom alert always shows the "lifering" image, whatever image its
                ' configuration names.
                If emergency.CategoryName = "customalert.default" Then
                    'hard code the legacy graphic
                    PictureBox1.Image = CType(rm.GetObject("lifering"), Image)
                ElseIf imageForCustomAlert IsNot Nothing Then
                    PictureBox1.Image = imageForCustomAlert
                Else
                    ' Even on this path, the headline and the attend button state below are still
                    ' taken from the custom alert.
                    Me.SetNormalData(rm, emergency)
                End If

                HeadlineField.Text = String.Format(My.Resources.localisable.ReportEmergencyForm_HeadlineTextWhenAlert_Raised,
                                                   customAlert.DisplayNameShortcutCharEscaped)

                ' An empty timeline means this is the first call, so the request is logged with
                ' the clock time. Later calls log a reclassification with an offset when the held
                ' category differs from this alert's key.
                If TimelineField.Items.Count = 0 Then
                    AppendToTimeline(Now, String.Format(My.Resources.localisable.ReportEmergencyForm_TimelineWhenAlert_AssistanceRequested, customAlert.DisplayName), False)
                ElseIf _emergency.CategoryName <> customAlert.Key Then
                    'must have been reclassified to something, as there's already a timeline entry
                    AppendToTimeline(Now, String.Format(My.Resources.localisable.ReportEmergencyForm_TimelineWhenAlert_Reclassified, customAlert.DisplayName), True)
                End If

                ' Some custom alert types cannot be responded to, and this setting decides whether
                ' the attend button is enabled.
                IWillAttendButton.Enabled = customAlert.CanRespondTo

            Else
                Me.SetNormalData(rm, emergency)

            End If

        Catch anEx As ArgumentNullException
            Me._myTraceSource.TraceEvent(TraceEventType.Error, 0, anEx.Message)

            If rm IsNot Nothing Then Me.SetNormalData(rm, emergency)
        Catch anEx As FormatException
            Me._myTraceSource.TraceEvent(TraceEventType.Error, 0, anEx.Message)

            Me.SetNormalData(rm, emergency)
        Catch anEx As Resources.MissingManifestResourceException
            Me._myTraceSource.TraceEvent(TraceEventType.Error, 0, anEx.Message)

            Me.SetNormalData(rm, emergency)
        Catch anEx As Resources.MissingSatelliteAssemblyException
            Me._myTraceSource.TraceEvent(TraceEventType.Error, 0, anEx.Message)

            Me.SetNormalData(rm, emergency)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the generic raised texts. It uses the same timeline rule as the custom path,
    ''' comparing the held category with the incoming one, and always re-enables the attend button.
    ''' </summary>
    Private Sub SetNormalData(rm As Resources.ResourceManager, emergency As Emergency)
        Me.Text = My.Resources.localisable.ReportEmergencyForm_Text_Raised

        HeadlineField.Text = My.Resources.localisable.ReportEmergencyForm_HeadlineText_Raised

        If TimelineField.Items.Count = 0 Then
            AppendToTimeline(Now, My.Resources.localisable.ReportEmergencyForm_Timeline_AssistanceRequested, False)
        ElseIf _emergency.CategoryName <> emergency.CategoryName Then
            'must have been reclassified to something, as there's already a timeline entry
            AppendToTimeline(Now, My.Resources.localisable.ReportEmergencyForm_Timeline_Reclassified, True)
        End If

        IWillAttendButton.Enabled = True
    End Sub

    ''' <summary>
    ''' Uses the same test as SetAlertData. CanClose uses it to choose the custom close prompt.
    ''' </summary>
    Private Function IsCustomAlert(emergency As Emergency) As Boolean
        Return _customAlerts IsNot Nothing AndAlso _customAlerts.ContainsKey(emergency.CategoryName)
    End Function

    ''' <summary>
    ''' Stops the repeating timer and releases the sound player. Window flashing is left alone; the
    ''' FLASHW_TIMERNOFG flag set in AttractionsOn ends it once the window reaches the foreground.
    ''' </summary>
    Private Sub AttractionsOff()
        GrabUsersAttentionTimer.Enabled = False

        If _player IsNot Nothing Then
            _player.Stop()
            _player.Dispose()
            _player = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Reuses any existing player, plays the alarm once, brings the form forward and flashes both
    ''' the caption and the taskbar. A FlashCount of 0 means the flashing lasts until the window is
    ''' in the foreground.
    ''' </summary>
    Private Sub AttractionsOn()
        If _player Is Nothing Then
            _player = Sound.PlayerFor(_emergency.CategoryName)
        End If

        PlayAlarmSoundOnce()

        Me.BringToForegound()

        FlashWindow(True, True, 0)

        Dim periodBetweenSoundingAlarmsMillis = Configuration.site_settings.Fetch.PeriodBetweenRepeatedAlarmCalls

        ' A configured period of zero or less gives a single alarm with no repeats.
        If periodBetweenSoundingAlarmsMillis > 0 Then
            GrabUsersAttentionTimer.Interval = periodBetweenSoundingAlarmsMillis
            GrabUsersAttentionTimer.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Switches the form to the cancelled state in yellow and black. The _hasBeenCancelled flag
    ''' makes repeat calls do nothing, so the timeline gets only one cancellation entry. Any map for
    ''' this emergency is told as well.
    ''' </summary>
    Public Sub AllClear()
        Debug.Assert(Not Me.IsDisposed)

        If _hasBeenCancelled Then Exit Sub

        _hasBeenCancelled = True
        Me.AttractionsOff()
        Me.Text = My.Resources.localisable.ReportEmergencyForm_Text_Cancelled
        HeadlineField.Text = My.Resources.localisable.ReportEmergencyForm_HeadlineText_Cancelled
        Me.FormatLocationNameField(_emergency)
        IWillAttendButton.Enabled = False
        Me.Recolour(Color.Yellow, Color.Black)
        DismissButton.Visible = True
        ColleagueCountField.Visible = False

        Me.AppendToTimeline(DateTime.Now, My.Resources.localisable.ReportEmergencyForm_Timeline_Cancelled, True)
        MapForm.FindByEmergencyId(_emergency.ID)?.Cancelled(_emergency.Scene, _emergency.Position)

        Me.BringToForegound()
    End Sub

    ''' <summary>
    ''' The first entry passes calculateOffset False and so shows the clock time. Later entries show
    ''' their distance from _startedAt.
    ''' </summary>
    Private Sub AppendToTimeline(timestamp As Date, text As String, calculateOffset As Boolean)
        Dim prefix As String
        If calculateOffset Then
            Dim offset = timestamp.Subtract(_startedAt)

            ' Second and minute offsets are whole units rounded by CInt, and hours are truncated. For
            ' example, 75 s gives TotalMinutes 1.25 and shows "+1" minute, and 1 h 40 min shows
            ' "+1" hour 40 minutes. Entries without an offset use the culture's long time pattern
            ' instead.
            If offset.TotalSeconds < 60 Then
                prefix = String.Format("+{0}{1}", CInt(offset.TotalSeconds), My.Resources.localisable.ReportEmergencyForm_Timeline_AbbreviationForSecond)
            ElseIf offset.TotalMinutes < 60 Then
                prefix = String.Format("+{0}{1}", CInt(offset.TotalMinutes), My.Resources.localisable.ReportEmergencyForm_Timeline_AbbreviationForMinute)
            Else
                prefix = String.Format("+{0}{1}{2}{3}", CInt(Math.Floor(offset.TotalHours)), My.Resources.localisable.ReportEmergencyForm_Timeline_AbbreviationForHour, offset.Minutes, My.Resources.localisable.ReportEmergencyForm_Timeline_AbbreviationForMinute)
            End If
        Else
            prefix = timestamp.ToString("T")
        End If

        ' A tab separates the prefix from the text. Setting TopIndex keeps the newest entry
        ' scrolled into view.
        TimelineField.Items.Add(String.Format("{0}{1}{2}", prefix, vbTab, text))
        TimelineField.TopIndex = TimelineField.Items.Count - 1
    End Sub

    ''' <summary>
    ''' Handles one response to this emergency, whether it came from this user or from someone else.
    ''' It turns the form green, stops the alarm, rewrites the headline with the responder count and
    ''' adds a timeline entry.
    ''' </summary>
    Public Sub Attend(StationId As System.Net.NetworkInformation.PhysicalAddress,
                      SID As System.Security.Principal.SecurityIdentifier,
                      fromLocationName As String,
                      fromUsername As String,
                      respondersSRID As SpatialReferenceId,
                      respondersPosition As SqlGeography,
                      respondersPlatform As Platforms)
        ' A Static local in an instance method keeps one value per form instance, and it survives
        ' between calls. It counts responses from other people only.
        Static i As Integer

        'note that this is also another way in which we detect self (as well as MachineGuid as Sid)
        Dim isResponseFromSelf = (StationId.Equals(_stationId) AndAlso SID = evtera.lib.MySession.SID AndAlso LocationName.AreSame(fromLocationName, _location.LocationName))

        ' Once this user has responded, the flag stays True for all later responses.
        _iAmAResponder = _iAmAResponder OrElse isResponseFromSelf
        _someoneIsResponding = True

        If Not isResponseFromSelf Then
            System.Threading.Interlocked.Increment(i)
        End If

        Me.AttractionsOff()
        Me.FormatLocationNameField(_emergency)

        Me.Recolour(Color.LawnGreen, Color.Black)

        ' For example, if this user responded and then two colleagues did, i is 2 and the "you
        ' plus others" text is shown with 2. With i at 1, the "you plus one" text is used instead.
        If _iAmAResponder Then
            Select Case i
                Case 0 : HeadlineField.Text = My.Resources.localisable.ReportEmergencyForm_HeadlineText_You_Responded
                Case 1 : HeadlineField.Text = My.Resources.localisable.ReportEmergencyForm_HeadlineText_You_Plus_One_Responded
                Case Else : HeadlineField.Text = String.Format(My.Resources.localisable.ReportEmergencyForm_HeadlineText_You_Plus_Others_Responded, i)
            End Select

            Me.Text = My.Resources.localisable.ReportEmergencyForm_Text_You_Responded
        Else
            HeadlineField.Text = String.Format(My.Resources.localisable.ReportEmergencyForm_HeadlineText_Others_Responded, i)

            Me.Text = String.Format(My.Resources.localisable.ReportEmergencyForm_Text_Others_Responded, i)
        End If

        ' Only the user's own response disables the button. A colleague's response leaves it
        ' enabled, so this user can still attend as well.
        If isResponseFromSelf Then
            IWillAttendButton.Enabled = False
        End If

        DismissButton.Visible = True

        ColleagueCountField.Visible = False

        Dim whatHappened As String
        If isResponseFromSelf Then
            whatHappened = My.Resources.localisable.ReportEmergencyForm_Timeline_Responded_Phrase_You
        Else
            whatHappened = New PersonAndPlace(respondersPlatform, fromLocationName, fromUsername).Description()
        End If

        Me.AppendToTimeline(DateTime.Now, String.Format(My.Resources.localisable.ReportEmergencyForm_Timeline_Responded, whatHappened), True)

        ' The map receives the total number of responders. Example: this user responds after two
        ' others, so i is 2 and IWillAttend gets 3. A third colleague arriving afterwards makes i
        ' 3, and AttendedBy gets 3 + 1 = 4.
        Dim map = MapForm.FindByEmergencyId(_emergency.ID)
        If map IsNot Nothing AndAlso isResponseFromSelf Then
            map.IWillAttend(respondersPosition, StationId, SID, i + 1)
        ElseIf map IsNot Nothing Then
            map.AttendedBy(whatHappened, respondersPosition, StationId, SID, i + If(_iAmAResponder, 1, 0))
        End If
    End Sub

    ''' <summary>
    ''' Called on Activated, Move, ResizeEnd and Shown. It puts this form directly beneath
    ''' DoNotObscure in the Z-order, without moving or resizing either form.
    ''' </summary>
    Private Sub AvoidObscuring()
        If _doNotObscure Is Nothing Then Exit Sub

        Me.PlaceBeneath(_doNotObscure)
    End Sub

    Private Sub BringToForegound()
        Me.Activate()
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Sends the attendance notice through OnMessageToSend. It carries every detail of the
    ''' emergency plus this station's identity, location and display name. Only _someoneIsResponding
    ''' changes here; the form's display changes when Attend is called.
    ''' </summary>
    Private Sub DoAttendEmergency(which As Emergency)
        Dim x As IPM.Message.AttendingEmergency

        _someoneIsResponding = True

        x = IPM.Message.AttendingEmergency.Prepare(which.ID,
                                                   which.CategoryName,
                                                   which.RaisedAtStationId,
                                                   which.RaisedBySessionId,
                                                   which.AtLocationName,
                                                   which.InGroupId,
                                                   which.TargetGroups,
                                                   which.Username,
                                                   which.TelephoneNumber,
                                                   which.SRID,
                                                   which.Position,
                                                   _stationId,
                                                   MySession.SID,
                                                   _location.LocationName,
                                                   CStr(Configuration.shared_user_settings.Fetch.MyDisplayName),
                                                   _location.TelephoneNumber,
                                                   _location.SRID,
                                                   _location.Position,
                                                   which.Platform,
                                                   Platforms.Windows, False)

        Dim e As MessageToSendEventArgs

        e = New MessageToSendEventArgs With {.ToSend = x}

        RaiseEvent OnMessageToSend(Me, e)
    End Sub

    ''' <summary>
    ''' Fills a FLASHWINFO structure for FlashWindowEx. A FlashCount of 0 adds FLASHW_TIMERNOFG, so
    ''' the flashing continues until the window comes to the foreground. Any exception yields False.
    ''' </summary>
    Private Function FlashWindow(FlashTitleBar As Boolean,
                                 FlashTray As Boolean,
                                 FlashCount As Integer) As Boolean
        Dim result As Boolean

        Try
            Dim fInfo As New WinAPI.FLASHWINFO
            With fInfo
                .hwnd = CUInt(Me.Handle)
                If FlashTitleBar Then
                    .dwFlags = .dwFlags Or WinAPI.FlashWindowFlags.FLASHW_CAPTION
                End If
                If FlashTray Then
                    .dwFlags = .dwFlags Or WinAPI.FlashWindowFlags.FLASHW_TRAY
                End If
                .uCount = CUInt(FlashCount)
                If FlashCount = 0 Then
                    .dwFlags = .dwFlags Or WinAPI.FlashWindowFlags.FLASHW_TIMERNOFG
                End If
                .dwTimeout = 0 'Default of 0 = uses Windows' Cursor Blink rate
                ' Win32 requires cbSize to hold the structure's marshalled size, so it is set
                ' after the other fields.
                .cbSize = CUInt(Marshal.SizeOf(fInfo))
            End With

            result = WinAPI.FlashWindowEx(fInfo) <> 0
            ' Return the State of the Form's Handle before the Flash
        Catch
            result = False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Asks for the colleague list synchronously through OnMessageToSend. It returns Nothing and
    ''' traces an error when no handler supplied a response.
    ''' </summary>
    Private Function GetLatestColleagueList() As ColleagueList
        Dim e As New MessageToSendEventArgs With {.ToSend = IPM.Message.GetColleagueList.Prepare}

        RaiseEvent OnMessageToSend(Me, e)

        If e.Response Is Nothing Then
            _myTraceSource.TraceEvent(TraceEventType.Error, 0, "Failed to contact service")

            Return Nothing
        End If

        Return CType(e.Response, IPM.Message.AckGetColleagueList).Colleagues
    End Function

    ''' <summary>
    ''' Example with min 10000, max 600000 and rate 1.15: an interval below 10000 becomes 10000,
    ''' then 11500, then 13225, then 15209 after CInt rounding. Growth continues until the product
    ''' reaches 600000, at which point the interval stays at 600000.
    ''' </summary>
    Private Function IncreaseInterval(current As Integer, min As Integer, max As Integer, rate As Decimal) As Integer
        If current < min Then Return min

        current = CInt(current * rate)

        If current >= max Then Return max

        Return current
    End Function

    ''' <summary>
    ''' All three arguments are required. The emergency is stored directly rather than through the
    ''' emergency property, so no alert data, sound or display is applied until Raise.
    ''' </summary>
    Public Sub New(theEmergency As Emergency, theStationId As PhysicalAddress, theLocation As LocationController)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        If theEmergency Is Nothing Then Throw New ArgumentNullException(NameOf(theEmergency))
        If theStationId Is Nothing Then Throw New ArgumentNullException(NameOf(theStationId))
        If theLocation Is Nothing Then Throw New ArgumentNullException(NameOf(theLocation))

        _emergency = theEmergency
        _stationId = theStationId
        _location = theLocation

        ' A legacy button can hold several emergencies at once, and those are not recorded as
        ' already seen.
        If Not theEmergency.AtLegacyButton Then _alreadySeen.Add(theEmergency.ID)
    End Sub

    ''' <summary>
    ''' Passing under.Handle as the insert-after window places this form directly below it in the
    ''' Z-order. A failed call throws a Win32Exception built from the last Win32 error.
    ''' </summary>
    Private Sub PlaceBeneath(under As Form)
        If Not WinAPI.SetWindowPos(Handle, under.Handle, 0, 0, 0, 0,
                                   WinAPI.SetWindowPosFlags.SWP_NOMOVE Or
                                       WinAPI.SetWindowPosFlags.SWP_NOSIZE) Then
            Throw New Win32Exception(Marshal.GetLastWin32Error())
        End If
    End Sub

    ''' <summary>
    ''' When the user has turned the alarm sound off, only the sound is skipped; the flashing and
    ''' foregrounding still happen. If the category player throws, it is replaced by the built-in
    ''' sound and played again.
    ''' </summary>
    Private Sub PlayAlarmSoundOnce()
        If Not Configuration.shared_user_settings.Fetch.PlayAlarmSound Then Exit Sub

        Try
            _player.Play()
        Catch ex As Exception
            _player = Sound.PlayerForBuiltInSound
            _player.Play()
        End Try
    End Sub

    Private Sub FormatLocationNameField(e As Emergency)
        LocationNameField.Text = New PersonAndPlace(e.Platform, e.AtLocationName, e.Username).Description()
        ContactDetailsField.Text = e.TelephoneNumber
    End Sub

    ''' <summary>
    ''' Resets the flags and the start time, restarts the alarm, paints the form red and white, and
    ''' shows it. It then starts the colleague refresh timer, whose first tick comes after the
    ''' timer's current interval.
    ''' </summary>
    Public Sub Raise()
        _someoneIsResponding = False
        _hasBeenCancelled = False
        _startedAt = DateAndTime.Now
        AttractionsOn()
        FormatLocationNameField(_emergency)
        IWillAttendButton.Enabled = True

        Recolour(Color.Red, Color.White)

        If Configuration.global_settings.Fetch.DevAids Then
            IDLabel.Text = _emergency.ID.ToString
            IDLabel.Visible = True
        End If

        ' The map needs a position, so an emergency without one gets a disabled Map button and no
        ' MapForm.
        MapButton.Enabled = Not _emergency.Position.IsNull

        ' The map that the Map button shows: the emergency and this user's location.
        If MapButton.Enabled AndAlso MapForm.FindByEmergencyId(_emergency.ID) Is Nothing Then
            With New MapForm
                .RaisedBy(_emergency.ID, _emergency.Scene, _emergency.Position, _emergency.RaisedAtStationId, _emergency.RaisedBySessionId)
                .MyLocation(_location.LocationName, _location.Position, _stationId, MySession.SID)
            End With
        End If

        ' On the first raise the timeline is empty, so the request entry is added. On a later
        ' raise with the same category nothing is appended.
        SetAlertData(_emergency)

        Me.Show()

        RefreshColleagueListTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Invalidating the three buttons makes them repaint at once with the new colours.
    ''' </summary>
    Private Sub Recolour(background As Color, foreground As Color)
        Me.BackColor = background
        Me.ForeColor = foreground
        TimelineField.BackColor = background
        TimelineField.ForeColor = foreground
        ColleagueCountField.ForeColor = foreground
        ColleagueCountField.LinkColor = foreground

        IWillAttendButton.Invalidate()
        DismissButton.Invalidate()
        MapButton.Invalidate()
    End Sub

    Private Sub RefreshColleagueListTimer_Tick(sender As Object, e As EventArgs) Handles RefreshColleagueListTimer.Tick
        Try
            ' The timer is disabled while refreshing so that no tick can run during the request.
            ' The Finally block re-arms it with a longer interval even if the refresh throws.
            RefreshColleagueListTimer.Enabled = False

            RefreshAvailableResponders()
        Finally
            RefreshColleagueListTimer.Interval = IncreaseInterval(RefreshColleagueListTimer.Interval,
                                                                  10 * 1000, 10 * 60 * 1000, 1.15D)
            RefreshColleagueListTimer.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Counts the colleagues who could still respond and shows that number. An entry is skipped if
    ''' it has no location, or is at the emergency's location, or is the raiser's own session and
    ''' station, or is at this user's location. It is also skipped if it is outside the target
    ''' groups or is not an available responder within the inactivity threshold.
    ''' </summary>
    Private Sub RefreshAvailableResponders()
        Dim Colleagues As ColleagueList

        Colleagues = GetLatestColleagueList()

        If Colleagues Is Nothing Then Exit Sub

        Dim thresholdSecs As Integer = Configuration.site_settings.Fetch.SecsBeforeSessionIsConsideredInactive

        Dim countAvailableResponders As Integer = 0

        For Each c As ColleagueListEntry In Colleagues
            If String.IsNullOrEmpty(c.LocationName) Then Continue For

            If Me.emergency.SameLocation(c.LocationName) Then Continue For
            If Me.emergency.SameSessionAndStation(c.StationId, c.LogonSessionId) Then Continue For
            If LocationName.AreSame(c.LocationName, _location.LocationName) Then Continue For
            ' A target group of 0 means every group is targeted.
            If Not (Me.emergency.TargetGroups.Contains(0) OrElse (Me.emergency.TargetGroups.Contains(c.GroupId))) Then Continue For

            If Not c.IsAvailableResponder(thresholdSecs) Then Continue For

            countAvailableResponders += 1
        Next

        If countAvailableResponders = 0 Then
            ColleagueCountField.Text = My.Resources.localisable.ReportEmergencyForm_ColleagueCount_IsZero_Text
        Else
            ColleagueCountField.Text = String.Format(My.Resources.localisable.ReportEmergencyForm_ColleagueCount_GtZero_Text,
                                   countAvailableResponders)
        End If
    End Sub

    ''' <summary>
    ''' Hides the form and silences the alarm; the form's state is kept.
    ''' </summary>
    Public Sub YieldToScreensaver()
        Me.Visible = False
        Me.AttractionsOff()
    End Sub

    ''' <summary>
    ''' Shows the form again, but restarts the alarm only while the emergency is still unanswered
    ''' and not cancelled.
    ''' </summary>
    Public Sub RegainFromScreensaver()
        Me.Visible = True

        If _hasBeenCancelled OrElse _someoneIsResponding Then Exit Sub

        Me.AttractionsOn()
    End Sub

    Private Sub DismissButton_Click(sender As Object, e As EventArgs) Handles DismissButton.Click
        Me.Close()
    End Sub

    Private Sub IWillAttendButton_Click(sender As Object, e As EventArgs) Handles IWillAttendButton.Click
        DoAttendEmergency(_emergency)
    End Sub

    Private Sub GrabUsersAttentionTimer_Tick(sender As Object, e As EventArgs) Handles GrabUsersAttentionTimer.Tick
        Me.PlayAlarmSoundOnce()
        Me.BringToForegound()
    End Sub

    ''' <summary>
    ''' The button is enabled only when Raise found a position, and in that case a map for this ID
    ''' exists. A minimised map is restored and then shown owned by this form, or brought to the
    ''' front, and aligned to the Dismiss button.
    ''' </summary>
    Private Sub MapButton_Click(sender As Object, e As EventArgs) Handles MapButton.Click
        Dim form As MapForm

        form = MapForm.FindByEmergencyId(emergency.ID)

        If form.WindowState = FormWindowState.Minimized Then form.WindowState = FormWindowState.Normal

        If form.Visible Then
            form.BringToFront()
        Else
            form.Show(Me)
        End If

        form.AlignTo(DismissButton)
    End Sub

    Private Sub ReportEmergencyV2Form_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        AvoidObscuring()
    End Sub

    ''' <summary>
    ''' The count is decremented under the same lock as Load, so exactly one closing form sees it
    ''' reach 0 and raises LastClosed.
    ''' </summary>
    Private Sub ReportEmergencyV2Form_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        SyncLock _countLock
            _count -= 1

            If _count = 0 Then
                RaiseEvent LastClosed(Me, EventArgs.Empty)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' True only while nobody is responding, the alert is not cancelled and the emergency has no
    ''' attendees. Only in that state do the close actions apply.
    ''' </summary>
    Public Overloads Function ShouldAskForConfirmation() As Boolean
        Return Not _someoneIsResponding AndAlso Not _hasBeenCancelled AndAlso _emergency.Attendees.Count = 0
    End Function

    ''' <summary>
    ''' A Windows shutdown always allows the close. An ApplicationExitCall uses the application-exit
    ''' action, and every other reason uses the close action. Example: the user clicks X with Prompt
    ''' set while nobody responds, so a Yes/No box appears with No as the default, and answering No
    ''' keeps the form open.
    ''' </summary>
    Private Function CanClose(whyClose As CloseReason) As Boolean
        'How shall we deal with the query close based on our current state?
        Dim behaviour As ActionOnClose

        Select Case whyClose
            Case CloseReason.ApplicationExitCall
                behaviour = ActionOnApplicationExitIfEmergencyActive
            Case CloseReason.WindowsShutDown
                Return True     'No user behaviour defined for when it is already being closed
            Case Else
                behaviour = ActionOnCloseIfEmergencyActive
        End Select

        'If position gives grounds, query close has user-friendly behaviour
        If ShouldAskForConfirmation() Then
            Select Case behaviour
                Case ActionOnClose.Allow
                    'prevention turned off so always allow the close
                    'fall through to the default of return True
                Case ActionOnClose.Prompt
                    Dim message As String = String.Format(My.Resources.localisable.ReportEmergencyForm_FormClosing_AreYouSure_Message_Text, _emergency.AtLocationName)

                    If IsCustomAlert(_emergency) And (_emergency.CategoryName <> "customalert.default") Then
                        Dim customAlert = _customAlerts(_emergency.CategoryName)

                        Debug.Print("customAlert.DisplayName=" & customAlert.DisplayName)
                        message = String.Format(My.Resources.localisable.ReportEmergencyForm_FormClosing_AreYouSureWhenAlert_Message_Text, _emergency.AtLocationName, whichAOrAn(customAlert.DisplayName), customAlert.DisplayName)
                    End If

                    Dim response = MessageBox.Show(Me, message, My.Resources.localisable.ReportEmergencyForm_FormClosing_AreYouSure_Message_Caption,
                                                   MessageBoxButtons.YesNo,
                                                   MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    'If you have the user-friendly option, ask
                    If response <> DialogResult.Yes Then Return False
                    'fall through to the default of return True
                    'they want to allow the close even though it may miss target responders
                Case ActionOnClose.PreventClose
                    'Prevention mode activated so don't allow the close
                    Return False
            End Select
        End If

        'either there was nothing to worry about, or was but user says allow the close
        Return True
    End Function

    ''' <summary>
    ''' Chooses the article by the first letter alone, so "Intruder" gets "an" and "Medical" gets
    ''' "a".
    ''' </summary>
    Private Function whichAOrAn(noun As String)
        Select Case noun(0).ToString.ToLower
            Case "a", "e", "i", "o", "u"
                Return "an"
            Case Else
                Return "a"
        End Select
    End Function

    ''' <summary>
    ''' A close already cancelled by another handler is left cancelled. Owned maps are detached only
    ''' once the close is certain, so a refused close keeps them owned.
    ''' </summary>
    Private Sub ReportEmergencyForm_FormClosing(sender As Object,
                                                e As FormClosingEventArgs) Handles Me.FormClosing
        _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "ReportEmergencyForm_FormClosing. CloseReason={0}", e.CloseReason)

        If e.Cancel Then Exit Sub

        e.Cancel = Not CanClose(e.CloseReason)

        If e.Cancel Then Exit Sub

        'Release all owned tracking mapforms becauase if they are owned by an emergency,
        '  they will not close and will prevent an application exit
        For Each aForm In Me.OwnedForms
            If TypeOf aForm Is MapForm Then aForm.Owner = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Counting happens in Load rather than in the constructor, so a form that is constructed but
    ''' never shown does not change Count or raise FirstOpened.
    ''' </summary>
    Private Sub ReportEmergencyV2Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        Icon = My.Resources.nonlocalisable.ralrobex

        ColleagueCountField.Text = String.Empty

        SyncLock _countLock
            _count += 1

            If _count = 1 Then
                RaiseEvent FirstOpened(Me, EventArgs.Empty)
            End If
        End SyncLock
    End Sub

    Private Sub ReportEmergencyV2Form_Move(sender As Object, e As EventArgs) Handles Me.Move
        AvoidObscuring()
    End Sub

    Private Sub ReportEmergencyV2Form_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        AvoidObscuring()
    End Sub

    Private Sub ReportEmergencyV2Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        AvoidObscuring()
    End Sub

    ''' <summary>
    ''' Measuring with the label's width and a height of 0 lets word wrapping find the height the
    ''' text needs. The label is then resized so the whole headline fits.
    ''' </summary>
    Private Sub HeadlineField_Paint(sender As Object, e As PaintEventArgs) Handles HeadlineField.Paint
        Dim headline As Label = CType(sender, Label)
        Dim sz = New Size(headline.Width, 0)

        sz = TextRenderer.MeasureText(headline.Text, headline.Font, sz, TextFormatFlags.WordBreak)
        headline.Height = sz.Height
    End Sub
End Class
