Imports System.IO
Imports evtera.control.lib.InstallerCustomAction
Imports Xunit

''' <summary>
''' The MSI-handle custom action run by the example Windows Installer host (examples/MsiHost); a
''' timer answers the dialogs the way the user would.
''' </summary>
Public Class AnnounceIssuesWithFirewallTests
    Implements IDisposable
    Private ReadOnly _issues As String = Path.GetTempFileName()
    Private ReadOnly _log As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(_issues)
    End Sub

    ''' <summary>Runs the action, answering each dialog in turn; returns its result and the dialogs' captions.</summary>
    Private Function Run(customActionData As String, ParamArray answers As DialogResult()) As (Result As Integer, Captions As List(Of String))
        Dim captions As New List(Of String), pending As New Queue(Of DialogResult)(answers)
        Using answerer As New Timer With {.Interval = 200, .Enabled = True}
            AddHandler answerer.Tick, Sub()
                                          ' the last dialog opened is the one in front
                                          Dim box = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                          If box Is Nothing OrElse pending.Count = 0 Then Return
                                          captions.Add(box.Text)
                                          ' answered after the tick, so a prompt that the answer brings up gets its turn
                                          Dim answer = pending.Dequeue()
                                          box.BeginInvoke(New Action(Sub() box.DialogResult = answer))
                                      End Sub
            Return (MsiHost.MsiHost.Run(AddressOf AnnounceIssuesWithFirewall.IfAnyDetected, customActionData, AddressOf _log.Add), captions)
        End Using
    End Function

    <Fact>
    Public Sub TheIssueLogBringsUpTheDialogWhereContinueGoesOnAndCancelStopsTheInstall()
        Dim continued = Run(_issues & "|IfAnyDetected", DialogResult.OK)
        Assert.Equal(0, continued.Result)
        Assert.Equal({"TelviVex - Important"}, continued.Captions)

        Dim cancelled = Run(_issues & "|IfAnyDetected", DialogResult.Cancel, DialogResult.No, DialogResult.Cancel, DialogResult.Yes)
        Assert.Equal(1602, cancelled.Result)
        Assert.Equal({"TelviVex - Important", "Warning", "TelviVex - Important", "Warning"}, cancelled.Captions)
        Assert.Contains($"IfAnyDetected: {_issues} detected, user chose Cancel", _log)
    End Sub

    <Fact>
    Public Sub WithoutAnIssueLogNoDialogShowsAndWithoutDataTheActionFails()
        File.Delete(_issues)
        Dim quiet = Run(_issues & "|IfAnyDetected")
        Assert.Equal(0, quiet.Result)
        Assert.Empty(quiet.Captions)
        Assert.Equal(1603, Run("|IfAnyDetected").Result)
    End Sub
End Class
