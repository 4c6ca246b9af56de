Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Security.Principal
Imports belvotia.lib
Imports belvotia.lib.Hardware
Imports evtera.lib
Imports evtera.lib.Configuration
Imports evtera.lib.IPM
Imports evtera.lib.IPM.Message
Imports Xunit

Public Class SwitchTests
    Inherits WithAHub

    ''' <summary>
    ''' A random offset gives a process id between 4200000 and 4299999, different on each run. The
    ''' same id is used for the colleague's client, the registration, the attend, the over and the
    ''' location change, so the Hub ties them all to one console.
    ''' </summary>
    Private Shared ReadOnly Pid As Integer = 4200000 + New Random().Next(100000)
    ''' <summary>
    ''' Carol's session identity registers the console, attends the alert and moves the console. A
    ''' single SID keeps those steps attributed to the same session.
    ''' </summary>
    Private Shared ReadOnly Carol As New SecurityIdentifier("S-1-5-21-7-7-7-1003")

    ''' <summary>The press of a bound switch, as its device would raise it.</summary>
    Private Shared Sub Press(sw As IHardwareSwitch)
        ' GetField on the runtime type with NonPublic Or Instance finds only a private field that
        ' the concrete switch class declares itself, not one in a base class. Invoking the
        ' delegate with the switch as sender runs every attached handler, just as the device's own
        ' press would.
        Dim pressed = CType(sw.GetType.GetField("SwitchPressedEvent", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(sw), [Delegate])
        pressed.DynamicInvoke(sw, EventArgs.Empty)
    End Sub

    ''' <summary>H7: the station's Big Green Button (shadowing the console) on a PacDrive board, at Reception in the Ward group.</summary>
    <Fact>
    Public Sub H7_APressRaisesAnAlertAndTheAppearanceFollowsIt()
        Dim station = station_settings.Fetch
        ' Single requires exactly one hardware switch in the station settings. It throws on none
        ' or several, so the test depends on the fetched defaults holding one.
        station.HardwareSwitches.Values.Single.Enabled = True
        station.HostUpdated(New host With {.Name = My.Computer.Name})
        ' This machine's host record names Reception, and the bound switch reports that as its
        ' LocationName, as checked below.
        station.Hosts(My.Computer.Name).RecordUseOfLocationName("Reception")
        station.Persist()
        Dim site = site_settings.Fetch
        ' The raised alert's category is asserted as customalert.default, so the alert must be
        ' found under this default key.
        site.customAlertsList.Add(custom_alert.DEFAULT_KEY, New custom_alert With {.Key = custom_alert.DEFAULT_KEY, .DisplayName = "Assistance"})
        site.Groups.Add(1, New group With {.Id = 1, .Name = "Ward"})
        ' Reception is put in group 1 (Ward). That is why the raised alert carries TargetGroups
        ' {1}.
        site.Locations.Add("Reception", New location With {.Name = "Reception", .GroupId = 1})
        site.Persist()
        ' Exactly one board is attached before binding, so BindToDevices yields one switch for the
        ' Single below.
        PacDrive.AttachedBoards = 1
        ' The Hub must be running before Client and Register, which both talk to it.
        StartHub()
        Dim colleague = Client(Pid)
        ' The registered console's group is kept so that the converted alert can be checked as
        ' aimed at it.
        Dim inGroup = Register(Pid, Carol, "carol").GroupId

        Dim controller As New HardwareSwitchController
        ' Start comes before BindToDevices. Adding the LocationNameChanged handler afterwards lets
        ' the switch follow the console when it moves at the end of the test.
        controller.Start()
        controller.BindToDevices()
        AddHandler Hub.LocationNameChanged, AddressOf controller.OnLocationNameChanged
        Try
            Dim sw = controller.Switches.Single
            Assert.Equal("Reception", sw.LocationName)
            Assert.Equal(Misc.HardwareSwitchAppearances.AssistanceIsAvailable, sw.Appearance)

            Press(sw)
            ' SpinUntil polls for up to 10 seconds, because the alert reaches the colleague
            ' asynchronously after the press.
            Assert.True(Threading.SpinWait.SpinUntil(Function() colleague.OfType(Of RaiseEmergency).Any, 10000))
            Dim raised = colleague.OfType(Of RaiseEmergency).Single
            Assert.Equal({"Reception", "customalert.default"}, {raised.AtLocationName, raised.CategoryName})
            Assert.Equal({1}, raised.TargetGroups)
            Assert.True(Emergency.FromIPM(raised).AimedAtGroup(inGroup))
            ' The appearance runs from AssistanceIsAvailable through AssistanceRequested after the
            ' press, to ResponseReceived after the attend, and back to AssistanceIsAvailable after
            ' the over.
            Assert.True(Threading.SpinWait.SpinUntil(Function() sw.Appearance = Misc.HardwareSwitchAppearances.AssistanceRequested, 10000))

            Assert.True(Assert.IsType(Of Ack)(Service.Send(Attend(raised, Pid, Carol))).IsOk)
            Assert.True(Threading.SpinWait.SpinUntil(Function() sw.Appearance = Misc.HardwareSwitchAppearances.ResponseReceived, 10000))
            Assert.True(Assert.IsType(Of Ack)(Service.Send(Over(raised.ID, Pid))).IsOk)
            Assert.True(Threading.SpinWait.SpinUntil(Function() sw.Appearance = Misc.HardwareSwitchAppearances.AssistanceIsAvailable, 10000))

            ' the console moves: so does the switch that shadows it
            Dim setLocation = SetLocationName.Prepare("Kitchen")
            ' Without this process id and session, the Hub could not tell which console is
            ' changing its location name.
            setLocation.ProcessId = Pid
            setLocation.SessionSID = Carol
            Assert.True(Assert.IsType(Of AckSetLocationName)(Service.Send(setLocation)).Success)
            ' There is no wait here. The assertion relies on the switch's handler having run by
            ' the time Send returns the acknowledgement.
            Assert.Equal("Kitchen", sw.LocationName)
        Finally
            ' Unbind and Stop run even when an assertion fails, and after them the controller must
            ' hold no switches.
            controller.UnbindDevices()
            controller.Stop()
        End Try
        Assert.Empty(controller.Switches)
    End Sub
End Class
