Imports System.IO
Imports System.Reflection
Imports evtera.CA20011
Imports evtera.lib
Imports Xunit

''' <summary>
''' The activation-code dialog in a data folder of its own, with no licence: no valid licence or
''' activation code is made, so Continue is never reached with a code that passes.
''' </summary>
Public Class MainFormTests
    Implements IDisposable
    Private ReadOnly _root As String = Path.Combine(Path.GetTempPath(), "evteraCA20011.Tests." & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", _root)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _root)
        Directory.CreateDirectory(MyFolders.ApplicationData)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_root, True)
    End Sub

    Private Shared Function Friendly(Of T)(form As MainForm, name As String) As T
        Return CType(GetType(MainForm).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), T)
    End Function

    <Fact>
    Public Sub TheCodeIsCheckedAsTyped()
        Using form As New MainForm
            form.Show()
            Dim field = Friendly(Of TextBox)(form, "ActivationCodeFld")
            Dim errors = Friendly(Of ErrorProvider)(form, "ErrorProvider1")
            Dim messages = {" - ", "01000!", "0100012", "ABCDEF", "010001"}.Select(
                Function(code)
                    field.Text = code
                    Assert.False(form.ValidateChildren())
                    Return errors.GetError(field)
                End Function).ToList()
            Assert.Equal({"Please enter your activation code", "Invalid characters in your activation code", "Invalid activation code", "Invalid activation code", "Activation code isn't complete - might be from an earlier version"}, messages)
        End Using
    End Sub

    <Fact>
    Public Sub CancelAsksFirst()
        Dim captions As New List(Of String), answers As New Queue(Of DialogResult)({DialogResult.No, DialogResult.Yes})
        Using form As New MainForm, answerer As New Timer With {.Interval = 200, .Enabled = True}
            AddHandler answerer.Tick, Sub()
                                          Dim box = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                          If box Is Nothing OrElse answers.Count = 0 Then Return
                                          captions.Add(box.Text)
                                          Dim answer = answers.Dequeue()
                                          box.BeginInvoke(New Action(Sub() box.DialogResult = answer))
                                      End Sub
            form.Show()
            Friendly(Of Button)(form, "CancelBtn").PerformClick()
            Assert.False(form.IsDisposed)
            Friendly(Of Button)(form, "CancelBtn").PerformClick()
            Assert.True(form.IsDisposed)
        End Using
        Assert.Equal({"Warning", "Warning"}, captions)
    End Sub

    <Fact>
    Public Sub OnUpgradeWithNoCodeNeededItEndsAtOnce()
        Dim psi As New ProcessStartInfo("mono", $"""{GetType(MainForm).Assembly.Location}"" -ONUPGRADE") With {.UseShellExecute = False}
        Using p = Process.Start(psi)
            Assert.True(p.WaitForExit(30000))
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub
End Class
