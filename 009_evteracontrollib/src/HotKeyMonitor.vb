' Counts repeated hotkey presses and raises Trigger once enough arrive within a period. Both
' limits are read from site settings on each press.
Imports System.Windows.Forms

Public Class HotKeyMonitor

    Public Event Trigger(sender As Object, e As EventArgs)

    Private _myTraceSource As New TraceSource(Me.GetType.FullName)

    Public Sub KeyPressed()
        ' Static locals persist between calls for this instance. Starting at MinValue makes the
        ' first press always open a new window.
        Static pressCount As Integer = 0, firstPressTime As DateTime = DateTime.MinValue

        Dim now = Date.Now, whencePressWindowBegan = now.Subtract(firstPressTime)
        _myTraceSource.TraceEvent(TraceEventType.Information, 0, "KeyPressed: pressCount={0}, sinceFirstPress={1}", pressCount, whencePressWindowBegan)

        If whencePressWindowBegan.TotalMilliseconds >= evtera.lib.Configuration.site_settings.Fetch.PeriodAfterWhichHotKeyPressCountIsReset Then
            pressCount = 1
            firstPressTime = now
        Else
            pressCount += 1
        End If

        ' Example: with a required count of 3, three presses inside the period give counts 1, 2
        ' and 3 and fire. The reset makes the next press start a fresh window.
        If pressCount >= evtera.lib.Configuration.site_settings.Fetch.TimesToPressHotKeyBeforeButtonIsTriggered Then
            RaiseEvent Trigger(Me, EventArgs.Empty)
            pressCount = 0
            firstPressTime = DateTime.MinValue
        End If
    End Sub

End Class
