Imports System.IO
Imports NetFwTypeLib
Imports Xunit

''' <summary>
''' Each test starts from a fresh machine: the firewall stand-in keeps its state in a file of the
''' test's own, named by NETFWTYPELIB_STORE. A fresh FwPolicy2 reads that state as a later process does.
''' </summary>
Public Class FirewallManagerTests
    Implements IDisposable

    Private ReadOnly _store As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
    Private ReadOnly _program As String = GetType(FirewallManagerTests).Assembly.Location
    Private Const Rule As String = "Little Green Button - Service (UDP&TCP-In)"

    Public Sub New()
        Environment.SetEnvironmentVariable("NETFWTYPELIB_STORE", _store)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(_store)
    End Sub

    Private Shared Function RuleExists(name As String) As Boolean
        Try
            Return New FwPolicy2().Rules.Item(name) IsNot Nothing
        Catch ex As FileNotFoundException
            Return False
        End Try
    End Function

    <Fact>
    Public Sub AddsARuleForTheProgramAndRemovesIt()
        Dim mgr As New FirewallManager
        Assert.True(mgr.IsInstalled)
        Assert.True(mgr.IsEnabled)

        mgr.AddException(Rule, _program, "Allow the service in", "Little Green Button")
        Dim added = New FwPolicy2().Rules.Item(Rule)
        Assert.Equal(_program, added.ApplicationName)
        Assert.Equal("Little Green Button", added.Grouping)
        Assert.True(added.Enabled)
        Assert.Equal(NET_FW_ACTION_.NET_FW_ACTION_ALLOW, added.Action)

        Call New FirewallManager().RemoveException(Rule, _program)
        Assert.False(RuleExists(Rule))
    End Sub

    <Fact>
    Public Sub RefusesAProgramThatIsNotAnExistingAbsolutePath()
        Dim mgr As New FirewallManager
        Dim missing = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".exe")
        Assert.Throws(Of ArgumentException)(Sub() mgr.AddException(Rule, "belvotia.exe", "", ""))
        Assert.Throws(Of FileNotFoundException)(Sub() mgr.AddException(Rule, missing, "", ""))
        Assert.Throws(Of FileNotFoundException)(Sub() mgr.RemoveException(Rule, missing))
        Assert.False(RuleExists(Rule))
    End Sub

    ''' <summary>
    ''' Under group policy a rule that exists already is left as it is, while adding a new one or
    ''' removing one throws.
    ''' </summary>
    <Fact>
    Public Sub GroupPolicyOverrideRefusesChanges()
        Dim mgr As New FirewallManager
        mgr.AddException(Rule, _program, "", "")
        Dim state = XElement.Load(_store)
        state.SetAttributeValue("modifyState", NET_FW_MODIFY_STATE_.NET_FW_MODIFY_STATE_GP_OVERRIDE.ToString())
        state.Save(_store)

        mgr.AddException(Rule, _program, "", "")
        Assert.Throws(Of InvalidOperationException)(Sub() mgr.AddException("Another rule", _program, "", ""))
        Assert.Throws(Of InvalidOperationException)(Sub() mgr.RemoveException(Rule, _program))
        Assert.True(RuleExists(Rule))
        Assert.False(RuleExists("Another rule"))
    End Sub
End Class
