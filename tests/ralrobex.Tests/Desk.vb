Imports System.IO
Imports System.Reflection
Imports evtera.lib.Configuration
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One station for a test (beldavel.Tests/Station.vb) whose site.xml has a ward whose alerts go to
''' the ward only and a lodge that may raise nothing, its Hub (talnelix) and colleagues (beldavel), and MainForm
''' built and shown in this process as the program does. Mono reads TMPDIR once per process, so the
''' pipes are in this process's temp folder and the Hub and beldavel are started with it.
''' </summary>
Public Class Desk
    Inherits Station
    Implements IDisposable

    Private Const SiteXml As String =
        "<escalation_path_list><escalation_path><id>ward</id><escalation_level_list><escalation_level><target_group_id_list><target_group_id>1</target_group_id></target_group_id_list></escalation_level></escalation_level_list></escalation_path></escalation_path_list>" &
        "<group_list><group><id>1</id><name>Ward</name><when_list><when><key_list><key>customalert.default</key></key_list><use_escalation_path_id>ward</use_escalation_path_id></when></when_list></group>" &
        "<group><id>3</id><name>Lodge</name><when_list /></group></group_list>" &
        "<location_list><location><name>Ward 1</name><group_id>1</group_id></location><location><name>Lodge</name><group_id>3</group_id></location></location_list></site_settings>"

    Public ReadOnly Hub As Running
    Public ReadOnly Form As MainForm
    ''' <summary>Every alert message the Hub hands this instance, as the form's IPM server gets it.</summary>
    Public ReadOnly Received As New List(Of evtera.lib.IPM.IInterProcessMessage)
    Private ReadOnly _consoles As New List(Of Running)
    ''' <summary>Held while the Hub's pipe in the shared temp folder is this test's.</summary>
    Private ReadOnly _pipeLock As FileStream

    Public Overrides ReadOnly Property Pipes As String
        Get
            Return Path.GetTempPath
        End Get
    End Property

    Public Sub New(location As String)
        _pipeLock = New FileStream(Path.Combine(Path.GetTempPath, "ralrobex.Tests.lock"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
        Dim deadline = Date.Now.AddMinutes(10)
        Do
            Try
                _pipeLock.Lock(0, 1)
                Exit Do
            Catch ex As IOException When Date.Now < deadline
                Threading.Thread.Sleep(500)
            End Try
        Loop
        Dim site = Path.Combine(Data, "site.xml")
        File.WriteAllText(site, File.ReadAllText(site).Replace("</site_settings>", SiteXml))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Root, "data"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "config"))
        site_settings.ForceRefresh()
        station_settings.ForceRefresh()
        shared_user_settings.ForceRefresh()
        global_settings.ForceRefresh()
        shared_user_settings.Fetch().PlayAlarmSound = False

        Hub = Start("talnelix.exe")
        Hub.WaitFor("belvotia> ")
        Hub.Type("START")
        Hub.WaitFor("Hub started")

        Form = New MainForm
        Form.Show()
        ' An Application.Restart for a changed site file would end the test host.
        Friendly(Of FileSystemWatcher)(Form, "SiteSettingsFileWatcher").EnableRaisingEvents = False
        Hub.WaitFor($"instance {Process.GetCurrentProcess.Id} of")
        AddHandler Friendly(Of evtera.lib.IPM.IPMServer)(Form, "_IPMServer").OnMessageReceivedEvent,
            Sub(sender, e)
                SyncLock Received
                    Received.Add(e.MsgIn)
                End SyncLock
            End Sub
        Call Friendly(Of Object)(Form, "ChangeLocation", location)
        PumpUntil(Function() Form.Visible)
    End Sub

    ''' <summary>A beldavel at its own location, registered with the Hub.</summary>
    Public Function Colleague(location As String) As Running
        Dim console = Start("beldavel.exe")
        _consoles.Add(console)
        console.WaitFor("beldavel> ")
        console.Command("setlocationname " & location, "beldavel> ")
        Return console
    End Function

    Public Function ReceivedCount(Of T)() As Integer
        SyncLock Received
            Return Received.OfType(Of T).Count
        End SyncLock
    End Function

    Public Shared Sub PumpUntil(done As Func(Of Boolean), Optional seconds As Integer = 20)
        Dim deadline = Date.Now.AddSeconds(seconds)
        Do Until done()
            If Date.Now > deadline Then Throw New TimeoutException("condition not met")
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' Runs an action that asks a question in a message box, and answers it with the button.
    ''' </summary>
    Public Shared Sub Answering(caption As String, answer As String, action As Action)
        Dim clicker As New Timer With {.Interval = 200}
        AddHandler clicker.Tick,
            Sub()
                For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Text = caption).ToList
                    Dim button = box.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = answer)
                    If button IsNot Nothing Then
                        clicker.Stop()
                        button.PerformClick()
                    End If
                Next
            End Sub
        clicker.Start()
        action()
        clicker.Dispose()
    End Sub

    ''' <summary>A field or property of a form or control, or the result of one of its methods.</summary>
    Public Shared Function Friendly(Of T)(owner As Object, name As String, ParamArray args As Object()) As T
        Const flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim type = owner.GetType
        Do
            Dim m = type.GetMethod(name, flags Or BindingFlags.DeclaredOnly)
            If m IsNot Nothing Then Return CType(m.Invoke(owner, args), T)
            Dim f = type.GetField(name, flags Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return CType(f.GetValue(owner), T)
            Dim p = type.GetProperty(name, flags Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return CType(p.GetValue(owner), T)
            type = type.BaseType
        Loop
    End Function

    ''' <summary>A string of the program's (or, with control.lib, evtera.control.lib's) resources.</summary>
    Public Shared Function Text(key As String, Optional controlLib As Boolean = False) As String
        Return If(controlLib, New Resources.ResourceManager("evtera.control.lib.localisable", GetType(evtera.control.lib.Sound).Assembly),
                              New Resources.ResourceManager("ralrobex.localisable", GetType(MainForm).Assembly)).GetString(key)
    End Function

    Public Shadows Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then
            Answering(Text("MainForm_FormClosing_AreYouSure_Message_Caption"), "Yes", AddressOf Form.Close)
        End If
        For Each window In Application.OpenForms.OfType(Of evtera.control.lib.ReportEmergencyV2Form).ToList
            window.Dispose()
        Next
        For Each console In _consoles
            console.Dispose()
        Next
        Hub.Dispose()
        _pipeLock.Dispose()
        MyBase.Dispose()
    End Sub
End Class
