Imports System.Net
Imports evtera.lib
Imports evtera.lib.IPM
Imports evtera.lib.IPM.Message
Imports Xunit

Public Class IpmTests

    ''' <summary>
    ''' Twelve hex digits of a fresh Guid give each test its own pipe, so servers from different
    ''' tests never meet.
    ''' </summary>
    Private Shared Function PipeName() As String
        Return "evteralib.Tests." & Guid.NewGuid.ToString("N").Substring(0, 12)
    End Function

    ''' <summary>The server listens on a thread of its own: wait for its pipe (a socket file here).</summary>
    Private Shared Function Listening(name As String) As IPMServer
        Dim server As New IPMServer(name, 1)
        ' On this platform the pipe is a socket file named CoreFxPipe_ plus the name in the temp
        ' folder. The SpinUntil result is ignored, so the server is returned after at most 5 s
        ' whether or not the file has appeared.
        Threading.SpinWait.SpinUntil(Function() IO.File.Exists(IO.Path.Combine(IO.Path.GetTempPath, "CoreFxPipe_" & name)), 5000)
        Return server
    End Function

    <Fact>
    Public Sub EveryKindTravelsToTheServerAndItsReplyBack()
        Dim e = EmergencyTests.Raise("Reception", 0, 3)
        ' The array holds one instance of every message kind, 21 in all.
        Dim kinds As IInterProcessMessage() = {
            Ack.PrepareSuccess(), AckGetColleagueList.Prepare(New ColleagueList, 2),
            AckGetStatus.Prepare(IPAddress.Loopback, Joker.Play(TimeSpan.FromMinutes(5))), AckInstanceStart.Prepare(Ack.OK, "Reception", e.RaisedAtStationId, 3),
            AckSetLocationName.Prepare("Reception", 3), AckSetMode.Prepare(New ModeController(Misc.Classifications.JustTesting)),
            EmergencyTests.Attend(e, 1002),
            EmergencyOver.Prepare(e.ID, "Reception", True), GetColleagueList.Prepare(), GetStatus.Prepare(), InstanceEnd.Prepare(),
            InstanceStart.Prepare(True, "alice", Misc.PresentationTypes.Software), LastUserActivity.Prepare(42),
            PinMaster.Prepare(TimeSpan.FromMinutes(90)), RaiseEmergency.Prepare(e), Refresh.Prepare(Misc.RefreshOptions.SiteSettings Or Misc.RefreshOptions.Licence),
            SetLicence.Prepare(New Licence), SetLocationName.Prepare("Reception"), SetMode.Prepare(Misc.Classifications.ForReal),
            SetSiteConfiguration.Prepare("<site_settings />", Date.UtcNow), SettingsChanged.Prepare(Misc.Files.Station, "<station_settings />")}
        Dim name = PipeName()
        Dim received As New List(Of String)
        Using server = Listening(name)
            ' the server answers each kind with the next one
            AddHandler server.OnMessageReceivedEvent,
                Sub(s, ea)
                    received.Add(IPMHelper.Generate(ea.MsgIn))
                    ' After the Add, Count is i + 1, so kinds(i) is answered with kinds((i + 1)
                    ' Mod 21). The last kind wraps round to Ack.
                    ea.MsgOut = kinds(received.Count Mod kinds.Length)
                End Sub
            For i = 0 To kinds.Length - 1
                ' Each send uses a new client.
                Dim reply = New IPMClient(name).Send(kinds(i))
                ' Messages are compared as their generated text.
                Assert.Equal(IPMHelper.Generate(kinds(i)), received(i))
                Assert.Equal(IPMHelper.Generate(kinds((i + 1) Mod kinds.Length)), IPMHelper.Generate(reply))
            Next
        End Using
        ' The kind is the text before the first '¬'. Twenty-one distinct kinds shows that every
        ' message type has its own name on the wire.
        Assert.Equal(21, received.Select(Function(s) s.Split("¬"c)(0)).Distinct.Count)
    End Sub

    <Fact>
    Public Sub MalformedTextIsRefused()
        ' An empty string throws ArgumentNullException rather than FormatException.
        Assert.Throws(Of ArgumentNullException)(Function() IPMHelper.Parse(""))
        For Each bad In {"Ack", "Unknown¬1¬x", "Ack¬1", "GetStatus¬1¬one"}
            Assert.Throws(Of FormatException)(Function() IPMHelper.Parse(bad))
            ' For the same inputs, TryParse returns False instead of throwing.
            Assert.False(IPMHelper.TryParse(bad, Nothing))
        Next
    End Sub

    <Fact>
    Public Sub SendWithoutAnAnswerReturnsNothing()
        ' With no server at all, Send returns Nothing.
        Assert.Null(New IPMClient(PipeName()).Send(GetStatus.Prepare()))
        ' a server that gives no reply
        Dim name = PipeName()
        Using server = Listening(name)
            ' This server has no handler, so it sends no reply and Send again returns Nothing.
            Assert.Null(New IPMClient(name).Send(GetStatus.Prepare()))
        End Using
        ' the pipe left behind by a server that died: the connect times out
        name = PipeName()
        Dim stale = IO.Path.Combine(IO.Path.GetTempPath, "CoreFxPipe_" & name)
        ' An empty file takes the place of the socket file, so a connect is attempted and has to
        ' time out.
        IO.File.WriteAllText(stale, "")
        Try
            Assert.Null(New IPMClient(name) With {.ConnectTimeout = 300}.Send(GetStatus.Prepare()))
        Finally
            ' The file is removed even when the assertion fails, so no stale pipe outlives the
            ' test.
            IO.File.Delete(stale)
        End Try
    End Sub

End Class
