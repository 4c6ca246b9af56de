Imports System.Net.NetworkInformation
Imports System.Security.Principal
Imports evtera.lib
Imports evtera.lib.Configuration
Imports evtera.lib.IPM
Imports evtera.lib.IPM.Message
Imports Microsoft.SqlServer.Types
Imports Xunit

''' <summary>
''' Raise and Attend are Friend Shared so that IpmTests can build its emergency messages with them
''' too.
''' </summary>
Public Class EmergencyTests

    Friend Shared Function Raise(location As String, ParamArray groups As Integer()) As Emergency
        ' The station MAC, session SID, user, GPS reference and position are fixed. Only the id,
        ' location and target groups vary. With no groups given, the alert targets an empty list.
        Return Emergency.PrepareNew(Guid.NewGuid, location, 2, "customalert.default", PhysicalAddress.Parse("00155D012345"), New SecurityIdentifier("S-1-5-21-1001"),
                                    New AssistanceGroupIdList(groups), "alice", SpatialReferenceId.GPS, SqlGeography.Parse("POINT (-0.1281 51.508)"), "0123")
    End Function

    ' an attend from a session of another station, as it comes off the pipe
    Friend Shared Function Attend(e As Emergency, rid As Integer) As AttendingEmergency
        ' Every field that identifies the emergency is copied from e. Only the attending station's
        ' MAC and a session SID built from rid differ, so different rid values make different
        ' attendees.
        Dim msg = AttendingEmergency.Prepare(e.ID, e.CategoryName, e.RaisedAtStationId, e.RaisedBySessionId, e.AtLocationName, e.InGroupId, e.TargetGroups,
                                             e.Username, e.TelephoneNumber, e.SRID, e.Position, PhysicalAddress.Parse("00155D0ABCDE"),
                                             New SecurityIdentifier("S-1-5-21-" & rid), "Desk", "bob", Nothing, SpatialReferenceId.Null, SqlGeography.Null,
                                             e.Platform, Misc.Platforms.Windows, False)
        ' Going through Generate and Parse makes the result exactly what a receiver decodes.
        Return DirectCast(IPMHelper.Parse(IPMHelper.Generate(msg)), AttendingEmergency)
    End Function

    <Fact>
    Public Sub AnAlertIsRaisedAttendedOnceBySessionAndCleared()
        Dim raised = Raise("Reception", 3)
        ' The raised alert is round-tripped through the RaiseEmergency wire text and then rebuilt
        ' with FromIPM. The list checks therefore apply to a decoded copy.
        Dim msg = DirectCast(IPMHelper.Parse(IPMHelper.Generate(RaiseEmergency.Prepare(raised))), RaiseEmergency)
        Dim list As New EmergencyList From {Raise("Kitchen"), Emergency.FromIPM(msg)}
        Dim e = list.Find(raised.ID)
        Assert.Equal(Emergency.Phases.Raised, e.Phase)
        ' SRID is checked as 4326 for SpatialReferenceId.GPS, and a single target group prints as
        ' "3".
        Assert.Equal({"alice", "3", "4326", raised.Position.ToString}, {e.Username, e.TargetGroups.ToString, e.SRID.ToString, e.Position.ToString})
        Assert.True(e.AimedAtGroup(3))
        Assert.False(e.AimedAtGroup(4))

        Assert.True(e.AddAttendee(Attend(e, 1002)))
        ' A second attend with the same station and session SID returns False and is not counted.
        Assert.False(e.AddAttendee(Attend(e, 1002)))     ' the same station and session again
        Assert.True(e.AddAttendee(Attend(e, 1003)))
        Assert.Equal(2, e.Attendees.Count)
        ' Two accepted attendees move the phase from Raised to Responding.
        Assert.Equal(Emergency.Phases.Responding, e.Phase)
        e.AllClear()
        Assert.False(e.Active)
        ' The attend is accepted after AllClear, but the phase stays AllClear.
        Assert.True(e.AddAttendee(Attend(e, 1004)))       ' a late attend does not reopen it
        Assert.Equal(Emergency.Phases.AllClear, e.Phase)
        ' SamePhase takes OR-ed phase flags. Kitchen is still Raised and e is AllClear, so the
        ' count is 2.
        Assert.Equal(2, list.SamePhase(Emergency.Phases.Raised Or Emergency.Phases.AllClear).Count)

        ' Removing an id that is not in the list does nothing and does not throw.
        list.Remove(Guid.NewGuid)
        list.Remove(e.ID)
        Assert.Equal("Kitchen", list.Single.AtLocationName)
    End Sub

    <Fact>
    Public Sub WhomAnAlertIsAimedAtAndWhatAnAttendOrOverAloneTells()
        ' Having ALL_GROUPS_GROUP_ID in the target list aims the alert at any group, such as 4.
        Assert.True(Raise("Reception", 5, Constants.ALL_GROUPS_GROUP_ID).AimedAtGroup(4))
        Assert.False(Raise("Reception").AimedAtGroup(4))
        Dim e = Raise("Reception", 3)
        ' An attend on its own gives a Responding emergency with no attendees recorded. It still
        ' carries the target groups copied from e.
        Dim attended = Emergency.FromIPM(Attend(e, 1002))
        Assert.Equal(Emergency.Phases.Responding, attended.Phase)
        Assert.Empty(attended.Attendees)
        Assert.True(attended.AimedAtGroup(3))
        ' An EmergencyOver rebuilt alone is aimed at no group, not even 3.
        Assert.False(Emergency.FromIPM(EmergencyOver.Prepare(e.ID, "Reception", False)).AimedAtGroup(3))
    End Sub

    Private Shared Function Level(secs As Integer, ParamArray groups As Integer()) As escalation_level
        ' The first argument is the seconds before escalating and the rest are the groups.
        ' Level(1, 2, 3) waits one second and targets groups 2 and 3.
        Return New escalation_level With {.SecsBeforeEscalating = secs, .TargetGroups = New AssistanceGroupIdList(groups)}
    End Function

    <Fact>
    Public Sub TheEscalatorSendsPerLevelAndRepeatUntilAnswered()
        Dim e = Raise("Reception")
        ' Sends are read by the polling below while the escalator may still be adding to them,
        ' hence a concurrent queue.
        Dim sends As New Concurrent.ConcurrentQueue(Of Integer), escalations As New List(Of String), finished = 0
        Using esc As New Escalator
            AddHandler esc.OnSend, Sub(s, a) sends.Enqueue(esc.Level)
            AddHandler esc.OnEscalated, Sub(s, a) escalations.Add(a.Sequence & ":" & a.Emergency.TargetGroups.ToString)
            AddHandler esc.OnFinished, Sub(s, a) finished += 1
            esc.Trigger(e, New escalation_level_list From {Level(1, 1), Level(1, 2, 3)}, 1)
            ' The wait, up to 5 s, succeeds once level 1 has sent at least twice. This proves the
            ' last level repeats.
            Assert.True(Threading.SpinWait.SpinUntil(Function() sends.LongCount(Function(l) l = 1) >= 2, 5000))
            ' Target groups accumulate as levels escalate. Level 0 targets "1"; level 1 adds 2 and
            ' 3, giving "1,2,3".
            Assert.Equal({"0:1", "1:1,2,3"}, escalations)
            Assert.Contains(0, sends)
            ' An EmergencyOver for another id must not cancel the escalator.
            esc.ResponseReceived(EmergencyOver.Prepare(Guid.NewGuid, "Reception", False))
            Assert.False(esc.Cancelled)
            ' An attend for e itself cancels it.
            esc.ResponseReceived(Attend(e, 1002))
            Assert.True(esc.Cancelled)
            Dim sent = sends.Count
            ' Waiting 1.1 s, longer than a level's one second, shows that no further send follows
            ' the cancel.
            Threading.Thread.Sleep(1100)
            Assert.Equal(sent, sends.Count)
        End Using
        ' OnFinished fires exactly once by the time the escalator is disposed.
        Assert.Equal(1, finished)
    End Sub

End Class
