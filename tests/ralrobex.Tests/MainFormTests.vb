Imports evtera.control.lib
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Xunit
Imports ralrobex.Tests.Desk

''' <summary>
''' MainForm against a Hub: R1 start, R2 raising (up to the licence check: there is no licence)
''' and cancelling, R3 a colleague's alert; then the rules those rest on.
''' </summary>
Public Class MainFormTests

    ''' <summary>
    ''' Takes a snapshot list of every open ReportEmergencyV2Form in Application.OpenForms, so a
    ''' count is the one at the moment of the call and windows opened later are not seen.
    ''' </summary>
    Private Shared Function AlertWindows() As List(Of ReportEmergencyV2Form)
        Return Application.OpenForms.OfType(Of ReportEmergencyV2Form).ToList
    End Function

    ''' <summary>
    ''' Projects the pending notification queue to its keys, front first; an empty queue gives an
    ''' empty array, which Assert.Empty and Single rely on.
    ''' </summary>
    Private Shared Function Queued(form As MainForm) As NotificationMessage.Keys()
        Return Friendly(Of Queue(Of NotificationMessage))(form, "_notificationQueue").Select(Function(m) m.Key).ToArray
    End Function

    <Fact>
    Public Sub StartRegistersShowsTheButtonAndTrayIconWithTheLicenceStateAndExitAsks()
        Using desk As New Desk("Reception")
            Dim form = desk.Form
            Dim button = Friendly(Of ResizablePanicButton)(form, "PanicButton")
            Dim tray = Friendly(Of NotifyIcon)(form, "SysTrayIcon")
            Assert.True(form.Visible)
            Assert.True(tray.Visible)
            ' With no licence present the button reports LicenceInvalid rather than an operational
            ' state, and the tray tooltip carries the matching no-licence text.
            Assert.Equal(ResizablePanicButton.OperationalStates.LicenceInvalid, button.OperationalStatus)
            Assert.Equal(Text("MainForm_PanicButton_NoLicenceState_Tooltip"), tray.Text)
            Assert.Equal("customalert.default", DirectCast(button.CustomAlert, custom_alert).Key)
            Assert.Equal("Reception", Friendly(Of LocationController)(form, "_locationController").LocationName)

            ' The licence notice is the first balloon; the timer waits for it to go before the next.
            Assert.Contains(Queued(form).Single, {NotificationMessage.Keys.NoLicence, NotificationMessage.Keys.NoLicenceAskAdministrator})
            ' Calling the startup tick handler once takes the single queued notice out; the timer
            ' stays enabled afterwards, as the next assertion checks.
            Friendly(Of Object)(form, "DisplayNotificationsAtStartupTimer_Tick", form, EventArgs.Empty)
            Assert.Empty(Queued(form))
            Assert.True(Friendly(Of Timer)(form, "DisplayNotificationsAtStartupTimer").Enabled)

            ' Colleagues elsewhere make the button's heart count.
            desk.Colleague("Office")
            ' The tick is run by hand so the heart count is read right after one pass: one
            ' colleague at Office gives a count of 1.
            Friendly(Of Object)(form, "Timer1_Tick", form, EventArgs.Empty)
            Assert.Equal(1, button.HeartCount)

            ' A Hub started again has forgotten the button: it registers again.
            desk.Hub.Command("STOP")
            desk.Hub.Command("START")
            ' The ticks are driven directly, twice, before WaitFor blocks until the Hub reports
            ' this process id and session as registered again.
            Friendly(Of Object)(form, "Timer1_Tick", form, EventArgs.Empty)
            Friendly(Of Object)(form, "Timer1_Tick", form, EventArgs.Empty)
            desk.Hub.WaitFor($"instance {Process.GetCurrentProcess.Id} of {MySession.SID} registered")

            ' Raising is tried up to the licence check: the menu item is off and nothing is sent.
            Assert.False(Friendly(Of ToolStripMenuItem)(form, "TriggerEmergencyToolStripMenuItem").Enabled)
            ' The hotkey handler is called as if the hotkey fired; without a licence no local
            ' emergency is created and a licence notice is queued instead.
            Friendly(Of Object)(form, "_hotkeyMonitor_Trigger", form, EventArgs.Empty)
            Assert.Null(Friendly(Of Emergency)(form, "_localEmergency"))
            ' Either licence key is accepted here, as in the startup check above.
            Assert.Contains(Queued(form), Function(k) k = NotificationMessage.Keys.NoLicence OrElse k = NotificationMessage.Keys.NoLicenceAskAdministrator)

            ' Exit asks first; "No" keeps the button.
            Dim caption = Text("MainForm_FormClosing_AreYouSure_Message_Caption")
            ' Answering gives the reply to the box with this caption while Close runs; after No
            ' the form is still alive, after Yes it is disposed and the Hub reports this instance
            ' ended.
            Answering(caption, "No", AddressOf form.Close)
            Assert.False(form.IsDisposed)
            Answering(caption, "Yes", AddressOf form.Close)
            Assert.True(form.IsDisposed)
            Assert.Contains($"instance {Process.GetCurrentProcess.Id} of", desk.Hub.WaitFor("ended"))
        End Using
    End Sub

    <Fact>
    Public Sub AColleaguesAlertOpensOneWindowThatIsAttendedAndCleared()
        Using desk As New Desk("Reception")
            Dim colleague = desk.Colleague("Office")
            colleague.Type("emergency")
            ' A raise typed at the colleague's console reaches this desk as a remote alert;
            ' PumpUntil keeps going until exactly one alert window is open.
            PumpUntil(Function() AlertWindows.Count = 1)
            Dim window = AlertWindows.Single
            Assert.Equal("Office", window.emergency.AtLocationName)

            ' The escalator sends it again until someone attends: the window stays one.
            PumpUntil(Function() desk.ReceivedCount(Of IPM.Message.RaiseEmergency) >= 2)
            ' Once the Hub has delivered at least two raises, DoEvents lets the form handle the
            ' last one before the count is checked, so a duplicate window would be seen.
            Application.DoEvents()
            Assert.Single(AlertWindows)

            Friendly(Of Button)(window, "IWillAttendButton").PerformClick()
            colleague.WaitFor($"{Environment.UserName}@Reception is attending")
            ' After the reply reaches the colleague, the window title changes to the responded
            ' text.
            PumpUntil(Function() window.Text = Text("ReportEmergencyForm_Text_You_Responded", True))

            colleague.Command("over 1", "beldavel> ")
            PumpUntil(Function() window.Text = Text("ReportEmergencyForm_Text_Cancelled", True))
            ' Cancelling leaves the emergency in _remoteEmergencies but marks it inactive, while
            ' the window title switches to the cancelled text.
            Assert.False(Friendly(Of EmergencyList)(desk.Form, "_remoteEmergencies").Single.Active)
        End Using
    End Sub

    <Fact>
    Public Sub AlertsFromMyLocationOrForOtherGroupsOpenNoWindowAndAReceiveOnlyLocationRaisesNothing()
        Using desk As New Desk("Reception")
            desk.Colleague("Reception").Type("emergency")
            desk.Colleague("Ward 1").Type("emergency")
            ' Both alerts are recorded in the remote list even though neither opens a window: one
            ' comes from this desk's own location, the other from Ward 1 in another group.
            PumpUntil(Function() Friendly(Of EmergencyList)(desk.Form, "_remoteEmergencies").Count = 2)
            Application.DoEvents()
            Assert.Empty(AlertWindows)

            ' Moving to Lodge puts the desk in receive-only mode: the button state stays
            ' LicenceInvalid, the alert types menu hides and a switch notice is queued.
            Friendly(Of Object)(desk.Form, "ChangeLocation", "Lodge")
            Assert.Equal(ResizablePanicButton.OperationalStates.LicenceInvalid, Friendly(Of ResizablePanicButton)(desk.Form, "PanicButton").OperationalStatus)
            Assert.False(Friendly(Of ToolStripMenuItem)(desk.Form, "CustomAlertsToolStripMenuItem").Visible)
            Assert.Contains(NotificationMessage.Keys.SwitchedToReceiveOnlyMode, Queued(desk.Form))
            Friendly(Of Object)(desk.Form, "_hotkeyMonitor_Trigger", desk.Form, EventArgs.Empty)
            Assert.Contains(NotificationMessage.Keys.AttemptToTriggerWhenInReceiveOnlyMode, Queued(desk.Form))
            Assert.Null(Friendly(Of Emergency)(desk.Form, "_localEmergency"))
        End Using
    End Sub

    <Fact>
    Public Sub ACustomTipGetsTheAlertNameOrIsShownAsItIsWhenItIsNoFormat()
        Dim alert As New custom_alert With {.DisplayName = "fire in kitchen", .TipWhenTriggered = "{0} raised"}
        ' Worked example: the display name is capitalised word by word, giving Fire In Kitchen,
        ' and placed at {0}.
        Assert.Equal("Fire In Kitchen raised", NotificationMessage.ButtonTriggered(alert).Body)
        alert.TipWhenTriggered = "Call {ext 22"
        ' An unclosed brace makes the tip no valid format string, so the body is the tip unchanged
        ' rather than an error.
        Assert.Equal("Call {ext 22", NotificationMessage.ButtonTriggered(alert).Body)
    End Sub
End Class
