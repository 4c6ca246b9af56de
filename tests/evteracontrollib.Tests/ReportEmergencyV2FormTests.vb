Imports System.Net.NetworkInformation
Imports System.Security.Principal
Imports evtera.control.lib
Imports evtera.lib
Imports evtera.lib.Configuration
Imports GMap.NET.WindowsForms
Imports Microsoft.SqlServer.Types
Imports Xunit

''' <summary>
''' Each test raises an alert reported by another station from Ward 1, while this station's
''' controller sits at Office.
''' </summary>
Public Class ReportEmergencyV2FormTests
    Inherits Station

    ''' <summary>
    ''' The station that receives the alert and sends the responses.
    ''' </summary>
    Private ReadOnly _myStation As PhysicalAddress = PhysicalAddress.Parse("02-00-00-00-00-01")
    ''' <summary>
    ''' The reporting station. It is also the station of every colleague built by Colleague.
    ''' </summary>
    Private ReadOnly _theirStation As PhysicalAddress = PhysicalAddress.Parse("02-00-00-00-00-02")
    Private ReadOnly _theirSession As New SecurityIdentifier("S-1-5-21-1-2-3-1001")
    ''' <summary>
    ''' Every message the form asks to send, kept in order for checks on what was sent.
    ''' </summary>
    Private ReadOnly _sent As New List(Of IPM.IInterProcessMessage)
    ''' <summary>
    ''' The list returned whenever the form asks for colleagues. Tests fill it before calling Raise.
    ''' </summary>
    Private _colleagues As New ColleagueList

    ''' <summary>
    ''' The emergency comes from Ward 1 with assistance group 0, and the controller places this
    ''' station at Office. Both places matter when colleagues are counted.
    ''' </summary>
    Private Function NewAlertWindow(category As String, position As SqlGeography) As ReportEmergencyV2Form
        Dim e = Emergency.PrepareNew(Guid.NewGuid, "Ward 1", 0, category, _theirStation, _theirSession,
                                     New AssistanceGroupIdList({0}), "Nurse Joy", SpatialReferenceId.GPS, position, "555 0100")
        Dim form As New ReportEmergencyV2Form(e, _myStation, New LocationController(False, "desk-pc", "Office"))
        ' The host answers each message at once, as the client does over its pipe.
        AddHandler form.OnMessageToSend, Sub(sender, args)
                                             _sent.Add(args.ToSend)
                                             ' Only GetColleagueList gets a reply. Every other
                                             ' message is just recorded.
                                             If TypeOf args.ToSend Is IPM.Message.GetColleagueList Then args.Response = IPM.Message.AckGetColleagueList.Prepare(_colleagues, 0)
                                         End Sub
        Return form
    End Function

    ''' <summary>
    ''' Pumps window messages until the condition holds or 5 seconds pass. It returns quietly at the
    ''' deadline, so the assertion that follows reports a timeout.
    ''' </summary>
    Private Shared Sub PumpUntil(done As Func(Of Boolean))
        Dim deadline = Date.Now.AddSeconds(5)
        Do Until done() OrElse Date.Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' The SID ends in 2000 plus the current list size, so each colleague added gets a distinct
    ''' logon session. LastActivity lies idleSecs in the past.
    ''' </summary>
    Private Function Colleague(location As String, idleSecs As Integer) As ColleagueListEntry
        Return New ColleagueListEntry With {.StationId = _theirStation, .LogonSessionId = New SecurityIdentifier("S-1-5-21-1-2-3-" & (2000 + _colleagues.Count)),
                                            .LocationName = location, .GroupId = 1, .LastActivity = Date.Now.AddSeconds(-idleSecs)}
    End Function

    <Fact>
    Public Sub RaiseShowsTheAlertAndCountsAvailableColleagues()
        ' CanRespondTo False is why IWillAttendButton is disabled. MapButton is disabled because
        ' the position is null.
        site_settings.Fetch().customAlertsList.Add("customalert.fire", New custom_alert With {.Key = "customalert.fire", .DisplayName = "Fire", .ImageResourceName = "fire", .CanRespondTo = False})
        ' Ward 7 counts. Ward 8 has been idle too long. Ward 1 is the alert's location, "office"
        ' matches this station's Office regardless of case, and an empty location name counts
        ' neither.
        _colleagues.AddRange({Colleague("Ward 7", 5), Colleague("Ward 8", 999999), Colleague("Ward 1", 5), Colleague("office", 5), Colleague("", 5)})
        Using form = NewAlertWindow("customalert.fire", SqlGeography.Null)
            form.Raise()
            Assert.True(form.Visible)
            Assert.Equal(Color.Red, form.BackColor)
            Assert.Equal("Fire", form.Text)
            Assert.False(Friendly(Of Button)(form, "IWillAttendButton").Enabled)
            Assert.False(Friendly(Of Button)(form, "MapButton").Enabled)
            ' Raise starts the timeline with a single entry.
            Assert.Equal(1, Friendly(Of ListBox)(form, "TimelineField").Items.Count)

            ' Only the colleague elsewhere, active lately and not at either location counts.
            Dim count = Friendly(Of LinkLabel)(form, "ColleagueCountField")
            ' The colleague count fills in only after the GetColleagueList reply is handled, so
            ' wait for it.
            PumpUntil(Function() count.Text <> "")
            Assert.IsType(Of IPM.Message.GetColleagueList)(_sent(0))
            Assert.Equal(String.Format(Text("ReportEmergencyForm_ColleagueCount_GtZero_Text"), 1), count.Text)
        End Using
    End Sub

    <Fact>
    Public Sub RespondSendsAttendingEmergencyAndAttendsTurnTheWindowGreen()
        ' The name put into AttendingEmergency is taken from shared user settings.
        shared_user_settings.Fetch().MyDisplayName = "Dr Who"
        Using form = NewAlertWindow("customalert.default", SqlGeography.Null)
            form.Raise()
            Dim respond = Friendly(Of Button)(form, "IWillAttendButton"), headline = Friendly(Of Label)(form, "HeadlineField")

            ' The click sends exactly one AttendingEmergency. It carries the emergency ID, this
            ' station and the controller's location.
            respond.PerformClick()
            Dim attending = _sent.OfType(Of IPM.Message.AttendingEmergency)().Single()
            Assert.Equal(form.emergency.ID, attending.ID)
            Assert.Equal(_myStation, attending.ResponseFromStationId)
            Assert.Equal("Office", attending.ResponseFromLocationName)
            Assert.Equal("Dr Who", attending.ResponseFromUserName)

            ' Another station attending shows the others-responded headline with 1, turns the
            ' window green and leaves responding possible.
            form.Attend(_theirStation, New SecurityIdentifier("S-1-5-21-1-2-3-1002"), "Ward 7", "Nurse Ratched", SpatialReferenceId.Null, SqlGeography.Null, Misc.Platforms.Windows)
            Assert.Equal(String.Format(Text("ReportEmergencyForm_HeadlineText_Others_Responded"), 1), headline.Text)
            Assert.Equal(Color.LawnGreen, form.BackColor)
            Assert.True(respond.Enabled)

            ' This station's own attendance is recognised by station and session, even though the
            ' location is written "office". The headline changes to you-plus-one and the button is
            ' disabled.
            form.Attend(_myStation, MySession.SID, "office", "Dr Who", SpatialReferenceId.Null, SqlGeography.Null, Misc.Platforms.Windows)
            Assert.Equal(Text("ReportEmergencyForm_HeadlineText_You_Plus_One_Responded"), headline.Text)
            Assert.Equal(Text("ReportEmergencyForm_Text_You_Responded"), form.Text)
            Assert.False(respond.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AllClearTurnsTheWindowYellowOnce()
        Using form = NewAlertWindow("customalert.default", SqlGeography.Null)
            form.Raise()
            Dim timeline = Friendly(Of ListBox)(form, "TimelineField")
            ' The second AllClear changes nothing: the timeline holds only the raise entry and one
            ' cancel entry.
            form.AllClear()
            form.AllClear()
            Assert.Equal(Color.Yellow, form.BackColor)
            Assert.Equal(Text("ReportEmergencyForm_HeadlineText_Cancelled"), Friendly(Of Label)(form, "HeadlineField").Text)
            Assert.True(Friendly(Of Button)(form, "DismissButton").Visible)
            Assert.Equal(2, timeline.Items.Count)
            Assert.EndsWith(Text("ReportEmergencyForm_Timeline_Cancelled"), CStr(timeline.Items(1)))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingAnUnansweredAlertAsksFirstOrIsPrevented()
        ' The window is not in Using, because closing it is what is tested; disposal is checked
        ' instead.
        Dim form = NewAlertWindow("customalert.default", SqlGeography.Null)
        form.Raise()
        ' With PreventClose, Close leaves the window open without asking.
        form.ActionOnCloseIfEmergencyActive = ReportEmergencyV2Form.ActionOnClose.PreventClose
        form.Close()
        Assert.False(form.IsDisposed)

        ' The prompt is answered by a timer: No keeps the window, Yes closes it.
        Dim captions As New List(Of String), answer = DialogResult.No
        ' Every 100 ms the timer answers any modal window other than the alert with the current
        ' answer and records its caption.
        Using answerer As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler answerer.Tick, Sub()
                                          For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form AndAlso f.Modal).ToList()
                                              captions.Add(box.Text)
                                              box.DialogResult = answer
                                          Next
                                      End Sub
            form.ActionOnCloseIfEmergencyActive = ReportEmergencyV2Form.ActionOnClose.Prompt
            form.Close()
            ' No keeps the window. After the answer becomes Yes, Close disposes it, and the two
            ' captions show PreventClose asked nothing.
            Assert.False(form.IsDisposed)
            answer = DialogResult.Yes
            form.Close()
            Assert.True(form.IsDisposed)
        End Using
        Assert.Equal({Text("ReportEmergencyForm_FormClosing_AreYouSure_Message_Caption"), Text("ReportEmergencyForm_FormClosing_AreYouSure_Message_Caption")}, captions)
    End Sub

    <Fact>
    Public Sub TheMapShowsTheEmergencyItsRespondersAndTheAllClear()
        Dim here = GeoCoding.LatAndLongAndZToSQLGeography(51.5, -0.12, 0)
        Using form = NewAlertWindow("customalert.default", here)
            form.Raise()
            ' Raising an alert with a position creates a map that can be found by emergency ID
            ' before it is shown, with a single marker naming the reporter and location.
            Dim map = MapForm.FindByEmergencyId(form.emergency.ID)
            Assert.NotNull(map)
            Dim markers = Friendly(Of GMapOverlay)(map, "_overlay").Markers
            Assert.Equal({"Assistance required by Nurse Joy - Ward 1"}, markers.Select(Function(m) m.ToolTipText))

            ' MapButton shows that map, owned by the alert window.
            Friendly(Of Button)(form, "MapButton").PerformClick()
            Assert.True(map.Visible)
            Assert.Same(form, map.Owner)

            ' A responder with a GPS position adds a marker, and the first marker's tooltip turns
            ' into the responder count.
            form.Attend(_theirStation, New SecurityIdentifier("S-1-5-21-1-2-3-1002"), "Ward 7", "Nurse Ratched", SpatialReferenceId.GPS, GeoCoding.LatAndLongAndZToSQLGeography(51.51, -0.1, 0), Misc.Platforms.Windows)
            Assert.Equal({"1 responded", "Nurse Ratched - Ward 7 responded"}, markers.Select(Function(m) m.ToolTipText))
            form.AllClear()
            ' AllClear relabels the emergency marker as cancelled and leaves it at 51.5.
            Assert.Equal("Cancelled by Nurse Joy - Ward 1", markers(0).ToolTipText)
            Assert.Equal(51.5, markers(0).Position.Lat, 6)
        End Using
    End Sub
End Class
