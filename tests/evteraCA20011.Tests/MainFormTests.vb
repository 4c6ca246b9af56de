Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports evtera.CA20011
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Xunit

''' <summary>
''' The activation-code dialog in a data folder of its own, with no licence: no valid licence or
''' activation code is made, so Continue is never reached with a code that passes.
''' </summary>
Public Class MainFormTests
    Inherits InTempFolders

    Private Shared Function Friendly(Of T)(form As MainForm, name As String) As T
        ' The named control is read through a non-public instance property by reflection. A wrong
        ' name makes GetProperty return Nothing, and the call then fails.
        Return CType(GetType(MainForm).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), T)
    End Function

    <Fact>
    Public Sub TheCodeIsCheckedAsTyped()
        Using form As New MainForm
            form.Show()
            Dim field = Friendly(Of TextBox)(form, "ActivationCodeFld")
            Dim errors = Friendly(Of ErrorProvider)(form, "ErrorProvider1")
            ' Each code is typed in turn, must fail validation, and leaves its own error text on
            ' the field.
            Dim messages = {" - ", "01000!", "0100012", "ABCDEF", "010001"}.Select(
                Function(code)
                    field.Text = code
                    Assert.False(form.ValidateChildren())
                    Return errors.GetError(field)
                End Function).ToList()
            ' The expected texts are in the same order as the codes: empty, bad characters, two
            ' invalid codes, and an incomplete one.
            Assert.Equal({"Please enter your activation code", "Invalid characters in your activation code", "Invalid activation code", "Invalid activation code", "Activation code isn't complete - might be from an earlier version"}, messages)
        End Using
    End Sub

    <Fact>
    Public Sub CancelAsksFirst()
        ' The answers are dequeued in order: No to the first confirmation, then Yes to the second.
        Dim captions As New List(Of String), answers As New Queue(Of DialogResult)({DialogResult.No, DialogResult.Yes})
        ' The timer ticks on the UI thread every 200 ms, even while a modal box's loop is running.
        ' Each tick answers the topmost visible modal form.
        Using form As New MainForm, answerer As New Timer With {.Interval = 200, .Enabled = True}
            AddHandler answerer.Tick, Sub()
                                          Dim box = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                          If box Is Nothing OrElse answers.Count = 0 Then Return
                                          captions.Add(box.Text)
                                          Dim answer = answers.Dequeue()
                                          ' BeginInvoke sets the DialogResult after the tick
                                          ' returns, and that closes the box.
                                          box.BeginInvoke(New Action(Sub() box.DialogResult = answer))
                                      End Sub
            form.Show()
            ' The first Cancel is answered No, so the form must survive. The second is answered
            ' Yes, so the form must be disposed.
            Friendly(Of Button)(form, "CancelBtn").PerformClick()
            Assert.False(form.IsDisposed)
            Friendly(Of Button)(form, "CancelBtn").PerformClick()
            Assert.True(form.IsDisposed)
        End Using
        Assert.Equal({"Warning", "Warning"}, captions)
    End Sub

    ''' <summary>
    ''' setns from libc moves the calling thread into another Linux namespace.
    ''' </summary>
    <DllImport("libc", SetLastError:=True)>
    Private Shared Function setns(fd As Integer, nstype As Integer) As Integer
    End Function

    Private Shared Function Stations(prefix As String, ParamArray args As String()) As Process
        ' stations.sh is run under sh with its arguments. Redirecting standard input lets the
        ' caller write commands to the started process.
        Dim psi As New ProcessStartInfo("sh", String.Join(" ", args.Prepend(Path.Combine(AppContext.BaseDirectory, "stations.sh")))) With {.UseShellExecute = False, .RedirectStandardInput = True}
        psi.EnvironmentVariables("EVTERA_NETNS") = prefix
        Return Process.Start(psi)
    End Function

    ''' <summary>
    ''' Two stations of site 10001 (examples/stations/stations.sh, as root): a Hub (talnelix) on one, the
    ''' dialog on the other, run on a thread in that station's network namespace. Their licences hold
    ''' the site id alone, so the one offered is shown as insufficient.
    ''' </summary>
    <Fact>
    Public Sub AskingColleaguesShowsTheLicenceTheHubOfAnotherStationOffers()
        ' A random prefix names this run's network namespaces. The stations' data lives under the
        ' temporary Root.
        Dim prefix = "ca" & New Random().Next(100000, 999999), site = Path.Combine(Root, "site")
        ' Two stations, a and b, are brought up for site 10001 before anything is started.
        Stations(prefix, "up", site, "a:1", "b:1").WaitForExit()
        Dim hub As Process = Nothing
        Try
            For Each s In {"a", "b"}
                ' The data folder is the parent of Logs, which is created along with it. The site
                ' settings and the licence are placed there.
                Dim data = Directory.CreateDirectory(Path.Combine(site, s, "share", "Obrenix-Amps", "EVTERA3", "Logs")).Parent.FullName
                File.Copy(Path.Combine(AppContext.BaseDirectory, "site.xml"), Path.Combine(data, "site.xml"))
                ' Each licence holds only the site id, stored with LocalStorage protection.
                File.WriteAllBytes(Path.Combine(data, "licence.dat"), New Licence With {.SiteId = New SiteId("10001")}.ToBytes(Licence.ProtectionMeasure.LocalStorage))
            Next
            ' The Hub runs under mono in station a's namespace. START is then written to its
            ' standard input.
            hub = Stations(prefix, "run", site, "a", "env", "MONO_IOMAP=all", "mono", Path.Combine(AppContext.BaseDirectory, "talnelix.exe"))
            hub.StandardInput.WriteLine("START")
            ' This process's data folder now points at station b, so the settings are refreshed to
            ' read b's files.
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(site, "b", "share"))
            station_settings.ForceRefresh()
            site_settings.ForceRefresh()
            Dim found As String = Nothing
            Dim ui As New Threading.Thread(
                Sub()
                    Using ns = File.OpenRead($"/var/run/netns/{prefix}-b")
                        ' 0x40000000 is Linux's CLONE_NEWNET, so only this thread enters station
                        ' b's network namespace. If the call fails, the thread returns, found
                        ' stays Nothing and the assertion fails.
                        If setns(ns.SafeFileHandle.DangerousGetHandle.ToInt32, &H40000000) <> 0 Then Return
                    End Using
                    Using form As New MainForm
                        form.Show()
                        Dim label = Friendly(Of Label)(form, "LicenceIFoundLbl")
                        ' The loop gives up after 40 seconds and asks again every 3 seconds.
                        ' DoEvents keeps the form processing messages meanwhile.
                        Dim deadline = Date.Now.AddSeconds(40), askAgain = Date.Now
                        Do Until label.Text.StartsWith("Ignored") OrElse Date.Now > deadline
                            ' asked again until the Hub has started and answers
                            If Date.Now >= askAgain Then
                                ' The label's double-click handler is called directly by
                                ' reflection, which asks the colleagues again.
                                GetType(MainForm).GetMethod("LicenceIFoundLbl_DoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {Nothing, EventArgs.Empty})
                                askAgain = Date.Now.AddSeconds(3)
                            End If
                            Application.DoEvents()
                            Threading.Thread.Sleep(50)
                        Loop
                        found = label.Text
                    End Using
                End Sub)
            ' WinForms requires a single-threaded apartment on the thread that shows the form.
            ui.SetApartmentState(Threading.ApartmentState.STA)
            ui.Start()
            ui.Join()
            Assert.Equal("Ignored 10001 - insufficient", found)
        Finally
            If hub IsNot Nothing Then
                ' QUIT asks the Hub to end. It is killed after 10 seconds, and the namespaces are
                ' then taken down.
                hub.StandardInput.WriteLine("QUIT")
                If Not hub.WaitForExit(10000) Then hub.Kill()
            End If
            Stations(prefix, "down", site).WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub OnUpgradeWithNoCodeNeededItEndsAtOnce()
        ' -ONUPGRADE is run in a separate mono process, which must end within 30 seconds with exit
        ' code 0.
        Dim psi As New ProcessStartInfo("mono", $"""{GetType(MainForm).Assembly.Location}"" -ONUPGRADE") With {.UseShellExecute = False}
        Using p = Process.Start(psi)
            Assert.True(p.WaitForExit(30000))
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub
End Class
