Imports System.IO
Imports System.Reflection
Imports evtera.control.lib
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Xunit
Imports ralrobex.Tests.Desk

''' <summary>
''' MainForm's menus, forms and timers against a Hub: R4 alert types, location, settings,
''' appearance and transparency; R5 the licence wizard and refresh; R6 pin master, refresh, the
''' Windows programs it starts and About; R7 the timers and watchers; then the rules they rest on.
''' </summary>
Public Class MenusFormsTimersTests
    Implements IDisposable

    ''' <summary>The Windows programs started here record their command lines in this file.</summary>
    Private ReadOnly _started As String = Path.Combine(Path.GetTempPath, "started." & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Each test gets its own folder and record file, named with a Guid in N format, since xUnit
    ''' builds a new instance of this class for each test and calls Dispose after it.
    ''' </summary>
    Private ReadOnly _bin As String = Path.Combine(Path.GetTempPath, "bin." & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' PATH as it was before the constructor changed it; Dispose puts it back.
    ''' </summary>
    Private ReadOnly _path As String = Environment.GetEnvironmentVariable("PATH")

    ''' <summary>
    ''' Writes four shell scripts named after the programs MainForm starts, each appending its own
    ''' name and arguments as one line to the record file, makes them executable and puts their
    ''' folder first on PATH, so launches reach them first. Clicking the event log item, for
    ''' example, appends the line eventvwr.exe /c:EVTERA.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_bin)
        For Each program In {"explorer.exe", "eventvwr.exe", "msiexec.exe", "xdg-open"}
            File.WriteAllText(Path.Combine(_bin, program), "#!/bin/sh" & vbLf & "echo ""$(basename ""$0"") $*"" >> '" & _started & "'" & vbLf)
            ' WaitForExit makes sure each script is executable before any test step can launch it.
            Process.Start("chmod", "+x """ & Path.Combine(_bin, program) & """").WaitForExit()
        Next
        ' The colon is the Unix PATH separator; the scripts' folder is searched before the saved
        ' PATH.
        Environment.SetEnvironmentVariable("PATH", _bin & ":" & _path)
    End Sub

    ''' <summary>
    ''' Besides undoing PATH and removing the scripts, resets the appearance mode and transparency
    ''' that some tests change, so each test starts from desktop-and-tray at 100.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("PATH", _path)
        ralrobex.Configuration.user_settings.Fetch.UIMode = ralrobex.Misc.UIModes.DesktopAndSysTray
        ralrobex.Configuration.user_settings.Fetch.Transparency = 100
        Directory.Delete(_bin, True)
        ' File.Delete does not throw when a test started no program and the record file never
        ' appeared.
        File.Delete(_started)
    End Sub

    ''' <summary>
    ''' Waits up to 10 seconds, polling every 50 ms, for the first script line, then 300 ms more so
    ''' programs started together can append theirs; returns an empty array if nothing was recorded.
    ''' Callers that expect several lines still wrap it in PumpUntil with a count.
    ''' </summary>
    Private Function Started() As String()
        Dim deadline = Date.Now.AddSeconds(10)
        Do Until File.Exists(_started) OrElse Date.Now > deadline
            Threading.Thread.Sleep(50)
        Loop
        Threading.Thread.Sleep(300)
        Return If(File.Exists(_started), File.ReadAllLines(_started), {})
    End Function

    ''' <summary>
    ''' The program opens MainForm as its default instance (My.Forms), which SettingsForm reaches;
    ''' the desk's form takes that place.
    ''' </summary>
    Private Shared Function OpenDesk(location As String) As Desk
        Dim theDesk As New Desk(location)
        ' My.MyProject.Forms is a non-public shared property; setting its m_MainForm field makes
        ' the default MainForm instance the desk's form, so forms that reach MainForm through
        ' My.Forms act on the form under test.
        Dim forms = GetType(MainForm).Assembly.GetType("ralrobex.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        forms.GetType.GetField("m_MainForm").SetValue(forms, theDesk.Form)
        Return theDesk
    End Function

    ''' <summary>
    ''' Runs an action that opens a dialog, and acts on the dialog once it is shown.
    ''' </summary>
    Private Shared Sub WithDialog(Of T As Form)(act As Action(Of T), action As Action)
        ' The poller only ticks while a message loop runs; the action opens a modal dialog whose
        ' own loop keeps ticking it, so act runs inside that loop. Worked order: Click opens
        ' ChooseLocationForm, the next tick finds it visible, act sets the name and accepts, the
        ' dialog closes and the action returns. act must close the dialog or the action never
        ' returns.
        Dim poller As New Timer With {.Interval = 100}
        AddHandler poller.Tick,
            Sub()
                Dim dialog = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.Visible)
                If dialog Is Nothing Then Return
                ' Stopping before act means act runs once, even if it opens further dialogs whose
                ' loops would keep ticking.
                poller.Stop()
                act(dialog)
            End Sub
        poller.Start()
        action()
        poller.Dispose()
    End Sub

    ''' <summary>
    ''' Runs an action and answers every message box it shows with the first button (OK, Yes);
    ''' returns each box's caption and text.
    ''' </summary>
    Private Shared Function AnswerBoxes(action As Action) As List(Of String)
        Dim seen As New List(Of String)
        Dim answerer As New Timer With {.Interval = 100}
        AddHandler answerer.Tick,
            Sub()
                ' Message boxes are found by type name and their text read from a private field by
                ' reflection; the list is copied first because clicking closes the box and changes
                ' OpenForms while it is enumerated. The timer keeps running, so boxes shown one
                ' after another are all answered.
                For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm" AndAlso f.Visible).ToList
                    seen.Add(box.Text & ": " & CStr(box.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                    ' Buttons are ordered by their left edge, so the leftmost one is clicked.
                    box.Controls.OfType(Of Button).OrderBy(Function(b) b.Left).First.PerformClick()
                Next
            End Sub
        answerer.Start()
        action()
        answerer.Dispose()
        Return seen
    End Function

    Private Shared Sub Click(form As Form, item As String)
        Friendly(Of ToolStripMenuItem)(form, item).PerformClick()
    End Sub

    ''' <summary>
    ''' Rewrites the desk's site.xml with a text transform and then forces site_settings to refresh;
    ''' a transform whose tag is absent leaves the file as it was, since String.Replace then returns
    ''' the text unchanged.
    ''' </summary>
    Private Shared Sub WriteSite(desk As Desk, change As Func(Of String, String))
        Dim file = Path.Combine(desk.Root, "data", "Obrenix-Amps", "EVTERA3", "site.xml")
        IO.File.WriteAllText(file, change(IO.File.ReadAllText(file)))
        site_settings.ForceRefresh()
    End Sub

    <Fact>
    Public Sub R4AlertTypesLocationSettingsAppearanceAndTransparency()
        Using desk = OpenDesk("Reception")
            Dim form = desk.Form
            ' A second alert type, fetched by Refresh site configuration, for the locations that may raise it.
            WriteSite(desk, Function(xml) xml.Replace("</custom_alert_list>", "<custom_alert><key>customalert.fire</key><display_name>Fire</display_name><hint>Fire!</hint><image_resource_name /></custom_alert></custom_alert_list>"))
            ' Refreshing the site configuration answers with exactly one message box.
            Assert.Single(AnswerBoxes(Sub() Click(form, "RefreshSiteConfigurationToolStripMenuItem")))

            ' Switch location: the Hub puts the station in the ward, whose group raises only the default.
            WithDialog(Of ChooseLocationForm)(Sub(dialog)
                                                  ' Setting the name and pressing the accept button
                                                  ' closes the modal dialog, so the Click in the
                                                  ' action returns.
                                                  dialog.LocationName = "Ward 1"
                                                  dialog.AcceptButton.PerformClick()
                                              End Sub, Sub() Click(form, "SwitchLocationToolStripMenuItem"))
            Dim location = Friendly(Of LocationController)(form, "_locationController")
            ' Both values are compared as strings, the group id turned to text with CStr.
            Assert.Equal({"Ward 1", "1"}, {location.LocationName, CStr(location.GroupId)})
            Dim alertTypes = Friendly(Of ToolStripMenuItem)(form, "CustomAlertsToolStripMenuItem")
            ' With only the default alert type allowed in the ward's group, the alert types menu
            ' is not available.
            Assert.False(alertTypes.Available)

            ' Settings: name, location, transparency; the button takes them.
            WithDialog(Of SettingsForm)(Sub(dialog)
                                            Friendly(Of TextBox)(dialog, "DisplayNameField").Text = "Anne"
                                            Friendly(Of ChooseLocationControl)(dialog, "ChooseLocationControl1").LocationName = "Reception"
                                            Friendly(Of TrackBar)(dialog, "TransparencyField").Value = 60
                                            ' OK applies all three fields at once; the assertions
                                            ' below read them back from the shared user settings,
                                            ' the location controller and user_settings.
                                            Friendly(Of Button)(dialog, "OKButton").PerformClick()
                                        End Sub, Sub() Click(form, "SettingsToolStripMenuItem"))
            Assert.Equal("Anne", shared_user_settings.Fetch.MyDisplayName)
            Assert.Equal("Reception", location.LocationName)
            Assert.Equal(60, ralrobex.Configuration.user_settings.Fetch.Transparency)
            Friendly(Of Object)(form, "MainForm_Deactivate", form, EventArgs.Empty)
            ' Deactivating the form applies the transparency: 60 out of 100 gives an opacity of
            ' 0.6, compared to two decimal places; activating restores 1.0.
            Assert.Equal(0.6, form.Opacity, 2)
            Friendly(Of Object)(form, "MainForm_Activated", form, EventArgs.Empty)
            Assert.Equal(1.0, form.Opacity, 2)

            ' At reception both alert types may be raised: the one chosen on the menu is kept.
            Assert.Equal({"customalert.default", "customalert.fire"}, alertTypes.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) CStr(i.Tag)))
            ' The menu holds each alert type's key in its Tag; the second item is the fire type,
            ' and clicking it saves its key and hands it to the button.
            alertTypes.DropDownItems(1).PerformClick()
            Assert.Equal("customalert.fire", shared_user_settings.Fetch.CurrentCustomAlertKey)
            Assert.Equal("customalert.fire", DirectCast(Friendly(Of ResizablePanicButton)(form, "PanicButton").CustomAlert, custom_alert).Key)

            ' Appearance: tray only hides the button, tray and desktop shows it again.
            Click(form, "NotificationAreaOnlyToolStripMenuItem")
            Assert.Equal(ralrobex.Misc.UIModes.SysTrayOnly, ralrobex.Configuration.user_settings.Fetch.UIMode)
            ' Tray only hides the form itself and checks its menu item; choosing tray and desktop
            ' makes it visible again and clears that check.
            Assert.False(form.Visible)
            Assert.True(Friendly(Of ToolStripMenuItem)(form, "NotificationAreaOnlyToolStripMenuItem").Checked)
            Click(form, "NotificationAreaAndDesktopToolStripMenuItem")
            Assert.True(form.Visible)
            Assert.False(Friendly(Of ToolStripMenuItem)(form, "NotificationAreaOnlyToolStripMenuItem").Checked)
        End Using
    End Sub

    <Fact>
    Public Sub R5TheLicenceWizardRefusesWhatTheServerRefusesAndRefreshAsksTheHub()
        Using desk = OpenDesk("Reception")
            Dim form = desk.Form
            Dim boxes As List(Of String) = Nothing
            ' Both menu items open the same licence wizard, so the same refused code is tried
            ' through each.
            For Each item In {"ActivateLicenceToolStripMenuItem", "SwitchSitesToolStripMenuItem"}
                WithDialog(Of SelectLicenceForm)(Sub(wizard)
                                                     Friendly(Of RadioButton)(wizard, "EnterActivationCodeRadioButton").Checked = True
                                                     Friendly(Of TextBox)(wizard, "ActivationCodeFld").Text = "123456"
                                                     ' The refused code shows one message box; the wizard
                                                     ' stays on its first page, as the disabled Previous
                                                     ' button shows, and both link handlers are called
                                                     ' directly before Cancel closes it.
                                                     boxes = AnswerBoxes(Sub() Friendly(Of Button)(wizard, "NextButton").PerformClick())
                                                     Assert.False(Friendly(Of Button)(wizard, "PreviousButton").Enabled)
                                                     Friendly(Of Object)(wizard, "LinkLabel1_LinkClicked", wizard, Nothing)
                                                     Friendly(Of Object)(wizard, "FreeTrialLabel_LinkClicked", wizard, Nothing)
                                                     Friendly(Of Button)(wizard, "CancelButton").PerformClick()
                                                 End Sub, Sub() Click(form, item))
                ' The refusal text names the site code, and Licence.Fetch afterwards still finds
                ' no licence.
                Assert.Contains("refused site 123456", Assert.Single(boxes))
            Next
            Assert.False(Licence.Fetch.Exists)
            ' the wizard's links, opened twice, go to the browser
            Desk.PumpUntil(Function() Started.Length = 4)
            ' Two runs of the wizard each open both links, giving four xdg-open lines; the
            ' recorded lines are sorted because the scripts append in the order they finish.
            Assert.Equal({global_settings.Fetch.MyEVTERADotCom.AbsoluteUri, global_settings.Fetch.MyEVTERADotCom.AbsoluteUri, Text("RegisterForTrialURL"), Text("RegisterForTrialURL")}.Select(Function(a) "xdg-open " & a), Started.OrderBy(Function(l) l))

            ' A refresh with nothing new shows the unchanged-licence box, and the Hub logs that it
            ' was asked to refresh the licence.
            boxes = AnswerBoxes(Sub() Click(form, "RefreshLicenceToolStripMenuItem"))
            Assert.Equal(Text("MainForm_LicenceUnchanged_Message_Caption") & ": " & Text("MainForm_LicenceUnchanged_Message_Text"), Assert.Single(boxes))
            desk.Hub.WaitFor("Hub.Refresh: licence")
        End Using
    End Sub

    <Fact>
    Public Sub R6PinMasterFoldersActivityLogHelpVisitAndAbout()
        Using desk = OpenDesk("Reception")
            Dim form = desk.Form
            WithDialog(Of PinMasterForm)(Sub(dialog)
                                             Friendly(Of RadioButton)(dialog, "Pin10_RadioButton").Checked = True
                                             ' Choosing the tenth pin option and pressing OK puts
                                             ' the Joker read from file in play.
                                             Friendly(Of Button)(dialog, "OKButton").PerformClick()
                                         End Sub, Sub() Click(form, "PinMasterToolStripMenuItem"))
            Assert.True(Joker.FromFile.InPlay)

            For Each item In {"ApplicationDataToolStripMenuItem", "UserDataToolStripMenuItem", "InstalledPathToolStripMenuItem", "ApplicationLogsToolStripMenuItem", "UserLogsToolStripMenuItem",
                              "ActivityLogToolStripMenuItem", "HelpToolStripMenuItem", "VisitMyDotEVTERADotComToolStripMenuItem"}
                ' Each of the eight items starts one program through the PATH scripts: five open
                ' folders in explorer.exe, one opens eventvwr.exe and two open addresses with
                ' xdg-open.
                Click(form, item)
            Next
            Dim folders = {MyFolders.ApplicationData, MyFolders.UserApplicationData, Path.GetDirectoryName(GetType(MainForm).Assembly.Location), MyFolders.ApplicationLogs, MyFolders.UserLogs}
            ' Each folder line is explorer.exe with /e,/root, joined directly to the folder path;
            ' the installed path is the folder holding MainForm's assembly.
            Dim expected = folders.Select(Function(f) "explorer.exe /e,/root," & f).
                Concat({"eventvwr.exe /c:EVTERA", "xdg-open " & Text("HelpURL"), "xdg-open " & global_settings.Fetch.MyEVTERADotCom.AbsoluteUri})
            Desk.PumpUntil(Function() Started.Length = 8)
            ' Both sides are sorted, since the scripts record lines in finishing order, not click
            ' order.
            Assert.Equal(expected.OrderBy(Function(l) l), Started.OrderBy(Function(l) l))

            Dim about As String = Nothing
            WithDialog(Of AboutForm)(Sub(dialog)
                                         about = Friendly(Of Label)(dialog, "DetailsLabel").Text
                                         ' The About dialog is modal, so it must be closed here
                                         ' for the Click to return.
                                         dialog.Close()
                                     End Sub, Sub() Click(form, "AboutToolStripMenuItem3"))
            ' The details show the current location and the default alert type's name.
            Assert.Contains("Location: Reception", about)
            Assert.Contains("Alert type: Assistance Required", about)
        End Using
    End Sub

    <Fact>
    Public Sub R7TimersWatchersUpgradeAndLocationSensing()
        ' A restart for a changed site file is announced by the program it starts.
        Environment.SetEnvironmentVariable("RALROBEX_RESTARTED_BECAUSE_SITE_FILE_CHANGED", "1")
        Using desk = OpenDesk("Reception")
            Dim form = desk.Form
            ' The same projection as MainFormTests' helper: the queued notification keys, front
            ' first.
            Dim queued = Function() Friendly(Of Queue(Of NotificationMessage))(form, "_notificationQueue").Select(Function(m) m.Key).ToArray
            Assert.Contains(NotificationMessage.Keys.RestartedBecauseSiteFileChanged, queued())
            ' Startup both queues the restart notice and clears the variable, so a later start
            ' would not announce it again.
            Assert.Null(Environment.GetEnvironmentVariable("RALROBEX_RESTARTED_BECAUSE_SITE_FILE_CHANGED"))
            Dim watcher = Friendly(Of FileSystemWatcher)(form, "SiteSettingsFileWatcher")
            ' The watcher looks only at site.xml in the application data folder.
            Assert.Equal({MyFolders.ApplicationData, "site.xml"}, {watcher.Path, watcher.Filter})
            Assert.True(Friendly(Of Timer)(form, "ReturnToTopTimer").Enabled)
            Assert.NotNull(Friendly(Of Threading.Timer)(form, "ReportUserActivityTimer"))
            ' ReportUserActivity is the callback of a Threading.Timer, which takes one Object
            ' state argument, so any object can be passed.
            Friendly(Of Object)(form, "ReportUserActivity", New Object)

            ' The release on this machine is downloaded, announced and installed through msiexec.
            Dim idt = Path.Combine(desk.Root, "Property.idt"), msi = Path.Combine(desk.Root, "evtera-99.1.2.msi")
            ' Tab-separated rows ending in CRLF: a header row, a column-definition row, a
            ' table-name row, then one row giving ProductVersion 99.1.2, the same version as the
            ' file name and the site entry.
            File.WriteAllText(idt, "Property" & vbTab & "Value" & vbCrLf & "s72" & vbTab & "l0" & vbCrLf & "Property" & vbTab & "Property" & vbCrLf & "ProductVersion" & vbTab & "99.1.2" & vbCrLf)
            ' msibuild builds the installer from that table; WaitForExit makes sure the file is
            ' complete before it is hashed.
            Process.Start("msibuild", $"""{msi}"" -i ""{idt}""").WaitForExit()
            ' The upgrades folder must exist before the check, as the installer ends up there
            ' under its own name, which the msiexec line below shows.
            Directory.CreateDirectory(MyFolders.Upgrades)
            Dim hash = New obrenix.lib.HexString(obrenix.lib.MD5Helper.CalculateBytes(msi)).ToString
            ' The release entry becomes the first child of site_settings: its source is the
            ' installer's file URI and its hash the MD5 hex string computed from the same file,
            ' with version 99.1.2.
            WriteSite(desk, Function(xml) xml.Replace("<site_settings>", $"<site_settings><latest_release><source>{New Uri(msi).AbsoluteUri}</source><version>99.1.2</version><hash>{hash}</hash></latest_release>"))
            ' Running the check by hand makes the install item available and queues the
            ' ready-to-install notice.
            Friendly(Of Object)(form, "CheckForUpgradesTimer_Tick", form, EventArgs.Empty)
            Assert.True(Friendly(Of ToolStripMenuItem)(form, "InstallUpgradeToolStripMenuItem").Available)
            Assert.Contains(NotificationMessage.Keys.UpgradeReadyToInstall, queued())
            Click(form, "InstallUpgradeToolStripMenuItem")
            ' Installing launches msiexec.exe with /i and the copy in the upgrades folder;
            ' StartsWith allows further arguments after the path.
            Assert.StartsWith("msiexec.exe /i " & Path.Combine(MyFolders.Upgrades, "evtera-99.1.2.msi"), Started.Single)

            ' Location sensing: the site's sensors reach their burden of proof and the location is suggested.
            WriteSite(desk, Function(xml) xml.Replace("<site_settings>", "<site_settings><location_sense><burden_of_proof>2</burden_of_proof><sensor_list><sensor><type>TimeElapsed</type><points>1</points><settings><starting_value_milliseconds>100</starting_value_milliseconds></settings></sensor></sensor_list></location_sense>"))
            ' With the site now listing one TimeElapsed sensor worth one point and a burden of
            ' proof of two, sensing is started and PumpUntil runs until the assumed-location
            ' notice is queued.
            Friendly(Of Object)(form, "StartLocationSensing")
            PumpUntil(Function() queued().Contains(NotificationMessage.Keys.AssumedLocationName))
            ' The sensor array is stopped before the desk is disposed.
            Friendly(Of LocationSense.SensorArray)(form, "_locationSensor").Stop()
        End Using
    End Sub

    <Fact>
    Public Sub SettingsRefuseReservedCharactersAnInvalidLocationAndSwitchMistakes()
        Using desk = OpenDesk("Reception")
            Dim form = desk.Form
            Dim boxes As List(Of String) = Nothing
            WithDialog(Of SettingsForm)(
                Sub(dialog)
                    Dim errors = Friendly(Of ErrorProvider)(dialog, "ErrorProvider1")
                    Dim name = Friendly(Of TextBox)(dialog, "DisplayNameField")
                    Dim location = Friendly(Of ChooseLocationControl)(dialog, "ChooseLocationControl1")
                    name.Text = "Ann|e"
                    ' A display name with | fails validation, and the error names both reserved
                    ' characters, | and ¬.
                    Assert.False(dialog.ValidateChildren)
                    Assert.Equal(String.Format(Text("SettingsForm_DisplayNameField_ValidationError"), "| ¬"), errors.GetError(name))
                    name.Text = "Anne"
                    location.LocationName = "Desk¬2"
                    Assert.False(dialog.ValidateChildren)
                    ' The same characters are refused in a location name; the error sits on the
                    ' location control's NameField.
                    Assert.Equal(String.Format(Text("ChooseLocationForm_ShortDescriptionRequired"), "| ¬"), errors.GetError(Friendly(Of TextBox)(location, "NameField")))
                    location.LocationName = "Reception"
                    ' Users who may not change the location must not be asked for it.
                    Friendly(Of ComboBox)(dialog, "UserPermissionsField").SelectedIndex = 0
                    boxes = AnswerBoxes(Sub() Friendly(Of Button)(dialog, "OKButton").PerformClick())
                    ' The refused combination shows one box, and OK leaves the dialog open and
                    ' visible.
                    Assert.False(dialog.IsDisposed OrElse Not dialog.Visible)

                    ' A physical switch needs a port of this computer that no other switch uses.
                    Dim aSwitch As New hardware_switch With {.SwitchType = evtera.lib.Misc.HardwareSwitchTypes.RS232}
                    aSwitch.ShadowConsole()
                    ' The editor is shown without a modal loop, so the test drives it directly;
                    ' /dev/ttyS9 is listed as taken by another switch.
                    Using editor As New HardwareSwitchSettingsForm With {.Switch = aSwitch, .ReservedPorts = {"/dev/ttyS9"}}
                        editor.Show()
                        Dim port = Friendly(Of ComboBox)(editor, "PortnameField")
                        port.Text = ""
                        ' An empty port name fails validation with the value-required error.
                        Assert.False(editor.ValidateChildren)
                        Assert.Equal(Text("HardwareSwitchSettingsForm_PortnameField_ValueRequired"), Friendly(Of ErrorProvider)(editor, "ErrorProvider1").GetError(port))
                        ' A taken port gives the in-use box and a port that does not exist gives
                        ' the invalid box; each names the port, and neither closes the editor or
                        ' stores a port.
                        For Each portName In {"/dev/ttyS9", "NOPORT"}
                            port.Text = portName
                            boxes.AddRange(AnswerBoxes(Sub() Friendly(Of Button)(editor, "OK_Button").PerformClick()))
                        Next
                        Assert.Equal(DialogResult.None, editor.DialogResult)
                        Assert.False(aSwitch.ConnectionParameters.ContainsKey("port"))
                    End Using
                    ' Closing without OK keeps the refused name out of the shared settings, as
                    ' checked after the dialog.
                    dialog.Close()
                End Sub, Sub() Click(form, "SettingsToolStripMenuItem"))
            ' The three boxes appear in the order the steps ran: settings combination, port in
            ' use, port invalid.
            Assert.Equal({Text("SettingsForm_InvalidCombinationOfSettings_Caption") & ": " & Text("SettingsForm_InvalidCombinationOfSettings_Text"),
                          Text("HardwareSwitchSettingsForm_PortnameInUse_Message_Caption") & ": " & String.Format(Text("HardwareSwitchSettingsForm_PortnameInUse_Message_Text"), "/dev/ttyS9"),
                          Text("HardwareSwitchSettingsForm_PortnameInvalid_Message_Caption") & ": " & String.Format(Text("HardwareSwitchSettingsForm_PortnameInvalid_Message_Text"), "NOPORT")}, boxes)
            Assert.NotEqual("Anne", shared_user_settings.Fetch.MyDisplayName)

            ' Switch location refuses a reserved character.
            WithDialog(Of ChooseLocationForm)(Sub(dialog)
                                                  dialog.LocationName = "Desk|2"
                                                  ' A name with | is refused by a box when accept is
                                                  ' pressed; the dialog is then closed, so the
                                                  ' location stays Reception.
                                                  boxes = AnswerBoxes(Sub() dialog.AcceptButton.PerformClick())
                                                  dialog.Close()
                                              End Sub, Sub() Click(form, "SwitchLocationToolStripMenuItem"))
            ' Only the caption is compared: the part before the first colon of the recorded line.
            Assert.Equal(Text("ChooseLocationForm_FormClosing_ShortDescriptionRequired_Message_Caption"), Assert.Single(boxes).Split(":"c)(0))
            Assert.Equal("Reception", Friendly(Of LocationController)(form, "_locationController").LocationName)
        End Using
    End Sub

    <Fact>
    Public Sub TheLicenceWizardChecksCodesFilesAndTheChoiceOfAColleaguesLicence()
        Using desk = OpenDesk("Reception")
            Dim garbage = Path.Combine(desk.Root, "licence.dat")
            ' A file that exists but holds no licence, for the last file check.
            File.WriteAllText(garbage, "not a licence")
            Dim boxes As New List(Of String)
            WithDialog(Of SelectLicenceForm)(
                Sub(wizard)
                    Dim nextButton = Friendly(Of Button)(wizard, "NextButton")
                    Friendly(Of RadioButton)(wizard, "EnterActivationCodeRadioButton").Checked = True
                    ' Worked cases in order: empty gives the enter-code error, 12-34!56 the
                    ' invalid-characters error, and 1234567 (seven digits) and 000000 both the
                    ' invalid-code error.
                    For Each code In {"", "12-34!56", "1234567", "000000"}
                        Friendly(Of TextBox)(wizard, "ActivationCodeFld").Text = code
                        boxes.AddRange(AnswerBoxes(Sub() nextButton.PerformClick()))
                    Next
                    Friendly(Of RadioButton)(wizard, "FromFileRadioButton").Checked = True
                    ' An empty name, a missing file and the existing non-licence file give the
                    ' three file errors in that order.
                    For Each file In {"", garbage & ".missing", garbage}
                        Friendly(Of TextBox)(wizard, "FromFilenameFld").Text = file
                        boxes.AddRange(AnswerBoxes(Sub() nextButton.PerformClick()))
                    Next
                    ' No colleague offers a licence here: there is none to choose.
                    Friendly(Of RadioButton)(wizard, "ShareExistingRadioButton").Checked = True
                    ' The first Next moves on without a box; the second, with no colleague's
                    ' licence offered and so none chosen, gives the select-licence error.
                    nextButton.PerformClick()
                    boxes.AddRange(AnswerBoxes(Sub() nextButton.PerformClick()))
                    Friendly(Of Button)(wizard, "CancelButton").PerformClick()
                End Sub, Sub() Click(desk.Form, "ActivateLicenceToolStripMenuItem"))
            ' Every box has the caption Error, so each recorded line is Error: followed by the
            ' text.
            Assert.Equal({"Please enter your activation code", "Invalid characters in your activation code", "Invalid activation code", "Invalid activation code",
                          "Please enter a filename", "File not found", "Invalid licence file", "Please select a licence"}.Select(Function(t) "Error: " & t), boxes)
            Assert.False(Licence.Fetch.Exists)
        End Using
    End Sub

    <Fact>
    Public Sub TransparencyStaysBetweenThirtyAndOneHundredPercent()
        Using desk = OpenDesk("Reception")
            WithDialog(Of SettingsForm)(Sub(dialog)
                                            Dim slider = Friendly(Of TrackBar)(dialog, "TransparencyField")
                                            ' The slider runs from 30 to 100, so the out-of-focus
                                            ' transparency can never go below 30 percent.
                                            Assert.Equal({30, 100}, {slider.Minimum, slider.Maximum})
                                            slider.Value = 30
                                            ' The button follows the slider before OK; Cancel puts the setting back.
                                            Assert.Equal(30, desk.Form.TransparencyWhenOutOfFocus)
                                            ' Closing the dialog without OK puts the transparency
                                            ' back to 100.
                                            dialog.Close()
                                        End Sub, Sub() Click(desk.Form, "SettingsToolStripMenuItem"))
            Assert.Equal(100, desk.Form.TransparencyWhenOutOfFocus)
        End Using
    End Sub
End Class
