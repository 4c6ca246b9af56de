Imports System.ComponentModel
Imports System.IO
Imports Firewall
Imports NetFwTypeLib
Imports obrenix.lib
Imports Xunit

''' <summary>
''' MSI-handle custom actions run by the example Windows Installer host (examples/MsiHost) against
''' the msi.dll stand-in. The firewall stand-in keeps its rules in a file of this class's own.
''' </summary>
Public Class MsiHostTests
    Implements IDisposable

    ''' <summary>
    ''' Collects each line that MsiHost.Run passes to its log callback, in order; the session test
    ''' reads entries by position, so the CustomActionData property line must come first.
    ''' </summary>
    Private ReadOnly _log As New List(Of String)
    ''' <summary>
    ''' A fresh name for each test instance keeps firewall rules from leaking between tests; nothing
    ''' creates the file here, and Dispose deletes it afterwards.
    ''' </summary>
    Private ReadOnly _store As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
    ''' <summary>
    ''' Passed to AddException as its last argument: the failure test expects this file to be
    ''' written, and the success test expects it never to appear.
    ''' </summary>
    Private ReadOnly _issues As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".log")
    ''' <summary>
    ''' The test assembly's own path gives the firewall rule a program file that exists.
    ''' </summary>
    Private ReadOnly _program As String = GetType(MsiHostTests).Assembly.Location

    Public Sub New()
        ' Sends NetFwTypeLib's rule storage to this instance's file before any test body runs.
        Environment.SetEnvironmentVariable("NETFWTYPELIB_STORE", _store)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' File.Delete does not throw for a missing file, so cleanup works for tests that never
        ' created either file.
        File.Delete(_store)
        File.Delete(_issues)
    End Sub

    Private Function Run(action As Func(Of String, Integer), customActionData As String) As Integer
        ' Returns the action's exit code and appends every log line to _log.
        Return MsiHost.Run(action, customActionData, AddressOf _log.Add)
    End Function

    <Fact>
    Public Sub SessionServesPropertiesAndLogs()
        ' The data splits at "|": the left part becomes Arguments, with the quoted "Rule A" kept
        ' as one argument, and the right part becomes MethodName.
        Dim result = Run(Function(handle)
                             Dim session As New MsiSession(handle)
                             Assert.Equal({"Rule A", "/x/y"}, session.Arguments)
                             Assert.Equal("AddException", session.MethodName)
                             session.SetProperty("ISSUES", "1")
                             Assert.Equal("1", session.GetProperty("ISSUES"))
                             ' A property that was never set reads back as an empty string, not
                             ' Nothing.
                             Assert.Equal("", session.GetProperty("UNSET"))
                             session.Log("done")
                             Return 0
                         End Function, """Rule A"" /x/y|AddException")
        Assert.Equal(0, result)
        Assert.EndsWith("Property CustomActionData=""Rule A"" /x/y|AddException", _log(0))
        ' Session.Log prefixes each message with MethodName and a colon.
        Assert.Equal("AddException: done", _log(1))
    End Sub

    <Fact>
    Public Sub SessionRefusesABadHandle()
        Assert.Throws(Of ArgumentException)(Function() New MsiSession("handle"))
        ' A numeric handle with no session behind it fails with native code 6, while a non-numeric
        ' one fails earlier with ArgumentException.
        Assert.Equal(6, Assert.Throws(Of Win32Exception)(Function() New MsiSession("255")).NativeErrorCode)
    End Sub

    <Fact>
    Public Sub FirewallActionsAddAndRemoveTheRule()
        Assert.Equal(0, Run(AddressOf InstallerCustomAction.AddException, $"""Little Green Button"" {_program} ""Allow in"" LGB {_issues}|AddException"))
        ' The fourth argument, LGB, ends up as the rule's Grouping.
        Assert.Equal("LGB", New FwPolicy2().Rules.Item("Little Green Button").Grouping)
        Assert.Equal(0, Run(AddressOf InstallerCustomAction.RemoveException, $"""Little Green Button"" {_program}|RemoveException"))
        ' Looking up a removed rule throws FileNotFoundException.
        Assert.Throws(Of FileNotFoundException)(Function() New FwPolicy2().Rules.Item("Little Green Button"))
        Assert.Contains("AddException: Added exception to firewall (Little Green Button)", _log)
        Assert.Contains("RemoveException: Removed exception from firewall (Little Green Button)", _log)
        Assert.False(File.Exists(_issues))
    End Sub

    <Fact>
    Public Sub AddExceptionRecordsAFailureInTheIssueLog()
        ' A missing program makes the add fail, yet the action still returns 0; the failure shows
        ' up only in the issue log and the session log.
        Assert.Equal(0, Run(AddressOf InstallerCustomAction.AddException, $"Rule /no/such/program.exe Allow LGB {_issues}|AddException"))
        Assert.Contains("FileNotFoundException", File.ReadAllText(_issues))
        Assert.Contains(_log, Function(line) line.StartsWith("AddException: Unable to add exception (Rule) to firewall"))
    End Sub

    <Fact>
    Public Sub ActionsRefuseTooFewArguments()
        ' Four arguments are too few for AddException, and one is too few for RemoveException;
        ' both return 1603 before any rule is written, so the store file is never created.
        Assert.Equal(1603, Run(AddressOf InstallerCustomAction.AddException, $"Rule {_program} Allow LGB|AddException"))
        Assert.Equal(1603, Run(AddressOf InstallerCustomAction.RemoveException, "Rule|RemoveException"))
        Assert.False(File.Exists(_store))
    End Sub

End Class
