Imports System.IO
Imports evtera.control.lib
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Xunit

''' <summary>
''' Inheriting Station turns the alarm sound off and provides the Friendly, Invoke and Text
''' reflection helpers used below.
''' </summary>
Public Class HotkeyAndSoundTests
    Inherits Station

    <Fact>
    Public Sub TheRegisteredHotkeysMessageRaisesHotkeyPressed()
        Using f As New Form
            Dim hotkey As New evtera.control.lib.Hotkey(f), presses = 0
            AddHandler hotkey.HotkeyPressed, Sub() presses += 1
            Dim key As New HotkeyAndModifiers(Keys.F9, False, True, False)
            ' Before registration the check reports -1 for this F9 combination, and Register then
            ' returns 0 for it.
            Assert.Equal(-1, evtera.control.lib.Hotkey.Available(f.Handle, key))
            Assert.Equal(0, hotkey.Register(key))

            ' WM_HOTKEY as Windows sends it to the form: only the trigger id (2) is a press.
            Dim listener = Friendly(Of NativeWindow)(hotkey, "_listener")
            ' A WM_HOTKEY whose id is 1 must leave the count at 0, so the presses count of 1 comes
            ' only from the id-2 message on the next line.
            Invoke(listener, "WndProc", Message.Create(f.Handle, &H312, New IntPtr(1), IntPtr.Zero))
            Invoke(listener, "WndProc", Message.Create(f.Handle, &H312, New IntPtr(2), IntPtr.Zero))
            Assert.Equal(1, presses)
            ' Release the registration while the form and its handle still exist, before Using
            ' disposes the form.
            hotkey.UnRegister()
        End Using
    End Sub

    <Fact>
    Public Sub HotKeyMonitorTriggersAfterTheStatedPressesWithinThePeriod()
        site_settings.Fetch().TimesToPressHotKeyBeforeButtonIsTriggered = 3
        site_settings.Fetch().PeriodAfterWhichHotKeyPressCountIsReset = 300
        Dim monitor As New HotKeyMonitor, triggers = 0
        AddHandler monitor.Trigger, Sub() triggers += 1

        monitor.KeyPressed()
        monitor.KeyPressed()
        Threading.Thread.Sleep(400)
        monitor.KeyPressed()
        monitor.KeyPressed()
        Assert.Equal(0, triggers)
        monitor.KeyPressed()
        Assert.Equal(1, triggers)
        monitor.KeyPressed()
        Assert.Equal(1, triggers)
    End Sub

    <Fact>
    Public Sub PlayerForTakesTheAlertsSoundThenAssistCallThenTheBuiltInOne()
        ' Each file is empty, because only SoundLocation is checked. The key "CustomAlert.Fire"
        ' maps to "Fire.wav", and any other key such as "System-Defined" falls back to
        ' "default.wav".
        Dim media = MyFolders.ApplicationMedia()
        Directory.CreateDirectory(media)
        File.WriteAllText(Path.Combine(media, "Fire.wav"), "")
        File.WriteAllText(Path.Combine(media, "default.wav"), "")
        Assert.Equal(Path.Combine(media, "Fire.wav"), Sound.PlayerFor("CustomAlert.Fire").SoundLocation)
        Assert.Equal(Path.Combine(media, "default.wav"), Sound.PlayerFor("System-Defined").SoundLocation)

        ' With no assist_call.wav in the folder, a flood alert gets no file path and uses the
        ' built-in sound, which Load must be able to read.
        Dim builtIn = Sound.PlayerFor("customalert.flood")
        Assert.Equal("", builtIn.SoundLocation)
        builtIn.Load()

        ' Once assist_call.wav exists, it is chosen both for the flood alert and for a missing
        ' (Nothing) alert key.
        File.WriteAllText(Path.Combine(media, "assist_call.wav"), "")
        Assert.Equal(Path.Combine(media, "assist_call.wav"), Sound.PlayerFor("customalert.flood").SoundLocation)
        Assert.Equal(Path.Combine(media, "assist_call.wav"), Sound.PlayerFor(Nothing).SoundLocation)
    End Sub
End Class
