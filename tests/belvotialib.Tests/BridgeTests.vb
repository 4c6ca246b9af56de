Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Principal
Imports belvotia.lib
Imports belvotia.lib.ISM
Imports evtera.lib
Imports evtera.lib.Configuration
Imports evtera.lib.IPM.Message
Imports Microsoft.SqlServer.Types
Imports obrenix.lib
Imports Xunit
Imports ISMMessage = belvotia.lib.ISM.Message

''' <summary>
''' The Hub as the master of its subnet on the bridge stand-in (site.xml points every bridge at it),
''' with a mobile station of the same channel played by a plain IRC connection.
''' </summary>
Public Class BridgeTests
    Inherits WithAHub

    Private Shared ReadOnly Pid As Integer = 4200000 + New Random().Next(100000)
    Private Shared ReadOnly Alice As New SecurityIdentifier("S-1-5-21-7-7-7-1001")
    Private ReadOnly _server As New IRCBridgeServer.BridgeServer(IPAddress.Loopback, 0)
    Private _mobile As TcpClient
    Private _mobileLines As New ConcurrentQueue(Of String)

    Public Sub New()
        _server.Start()
        Dim site = site_settings.Fetch
        ' the configured and primary bridges are down: the Hub falls back to the alternate
        Dim closed As New TcpListener(IPAddress.Loopback, 0)
        closed.Start()
        Dim down As New Uri("irc://127.0.0.1:" & CType(closed.LocalEndpoint, IPEndPoint).Port)
        closed.Stop()
        site.Bridge.URL = down
        site.PrimaryBridge = down
        site.AlternateBridge = New Uri("irc://127.0.0.1:" & _server.Port)
        site.SuppressConnectionToBridge = False
        site.Persist()
    End Sub

    ''' <summary>A mobile station joins the channel; what the bridge sends it is kept.</summary>
    Private Sub JoinAsMobile()
        _mobile = New TcpClient("127.0.0.1", _server.Port)
        Dim reader As New StreamReader(_mobile.GetStream)
        Dim t As New Threading.Thread(
            Sub()
                Try
                    Do
                        Dim line = reader.ReadLine
                        If line Is Nothing Then Return
                        _mobileLines.Enqueue(line)
                    Loop
                Catch ex As IOException
                End Try
            End Sub) With {.IsBackground = True}
        t.Start()
        Say("NICK M0A0B0C0D0E0F", "USER M0A0B0C0D0E0F 0 * :phone", "JOIN #site")
    End Sub

    Private Sub Say(ParamArray lines As String())
        Dim bytes = Text.Encoding.UTF8.GetBytes(String.Join(vbCrLf, lines) & vbCrLf)
        _mobile.GetStream.Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>The channel line of the mobile station that starts with start.</summary>
    Private Function Heard(start As String) As String
        Dim found As String = Nothing
        Assert.True(Threading.SpinWait.SpinUntil(Function()
                                                     found = _mobileLines.Select(Function(l) l.Substring(l.IndexOf(" :") + 2)).FirstOrDefault(Function(l) l.StartsWith(start))
                                                     Return found IsNot Nothing
                                                 End Function, 15000), start & " not heard")
        Return found
    End Function

    Private Function StationsViaBridge() As Integer
        Dim ask = GetColleagueList.Prepare(Alice)
        ask.ProcessId = Pid
        Return Assert.IsType(Of AckGetColleagueList)(Service.Send(ask)).StationsViaBridge
    End Function

    ''' <summary>H6: the alternate bridge when the others are down, status, counts both ways, alerts to and from the bridge, the bridge suppressed.</summary>
    <Fact>
    Public Sub H6_TheMasterLinksItsClientsToTheBridge()
        StartHub()
        Dim client = Me.Client(Pid)
        Register(Pid, Alice, "alice")
        Assert.True(Threading.SpinWait.SpinUntil(Function() Hub.BridgeStatus.StartsWith("joined #site on irc://127.0.0.1:" & _server.Port), 30000), Hub.BridgeStatus)

        ' a newcomer hears the stations and the available responders of the Hub's subnet
        JoinAsMobile()
        Assert.EndsWith("¬1¬0", Heard("Count¬"))
        Assert.EndsWith("¬#site¬1", Heard("ARCount¬"))

        ' the bridge's count of its stations reaches the clients
        Say("PRIVMSG #site :Count¬¬0¬3")
        Assert.True(Threading.SpinWait.SpinUntil(Function() StationsViaBridge() = 3, 10000))
        Assert.Contains("0 Windows and 3 mobile stations", Hub.BridgeStatus)

        ' an alert from the bridge reaches the clients, from the mobile station
        Dim fromBridge = ISMMessage.Emergency.Prepare(Guid.NewGuid, "customalert.default", Alice, "Car park", 0, New AssistanceGroupIdList,
                                                      "carol", SpatialReferenceId.Null, SqlGeography.Null, "", evtera.lib.Misc.Platforms.Android)
        Say("PRIVMSG #site :Emergency¬10.9.9.9¬" & String.Join("¬", CType(fromBridge.GetPayloadParts, Object()).Select(Function(p) Convert.ToString(p))))
        Dim shown = Arrived(Of RaiseEmergency)(client, fromBridge.ID)
        Assert.Equal("Car park", shown.AtLocationName)
        Assert.Equal(evtera.lib.Misc.Platforms.Android, shown.Platform)

        ' a client's alert goes to the bridge; an attend too long for an IRC line goes shrunk
        Dim raised = Raise(Pid, Alice, "Reception")
        Service.Send(raised)
        Assert.Contains(raised.ID.ToString, Heard("Emergency¬"))
        Dim attending = Attend(raised, Pid, Alice)
        attending.ResponseFromUserName = New String("b"c, 300)
        Service.Send(attending)
        Dim line = Heard("AttendingEmergency¬")
        Assert.EndsWith("¬Y", line)
        Assert.Contains(WellKnownSID.Nobody.ToString, line)
        Assert.DoesNotContain(Alice.ToString, line)

        ' one that no shrinking makes fit does not go; the next one does
        Service.Send(Raise(Pid, Alice, New String("R"c, 500)))
        Service.Send(Over(raised.ID, Pid))
        Heard("EmergencyOver¬")
        Assert.Single(_mobileLines.Where(Function(l) l.Contains(" :Emergency¬")))

        ' suppressed: the master leaves the bridge
        Dim site = site_settings.Fetch
        site.SuppressConnectionToBridge = True
        site.Persist()
        site_settings.ForceRefresh()
        Assert.Equal("suppressed (suppress_connection_to_bridge)", Hub.BridgeStatus)
        Heard("stopping")
    End Sub

    Public Overrides Sub Dispose()
        If _mobile IsNot Nothing Then _mobile.Close()
        MyBase.Dispose()
        _server.Dispose()
    End Sub
End Class
