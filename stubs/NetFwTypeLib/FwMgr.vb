' Stand-in for the Windows Firewall COM library (NetFwTypeLib): the XP SP2 API, HNetCfg.FwMgr and
' HNetCfg.FwAuthorizedApplication. An authorized application is an allowing rule for its program in
' the same machine state (FirewallStore) that FwPolicy2 serves.
Imports System.Runtime.InteropServices

''' <summary>
''' The local policy and its current profile are views of the one machine state, so the manager
''' serves as both.
''' </summary>
<ProgId("HNetCfg.FwMgr")>
Public Class FwMgr
    Implements INetFwMgr, INetFwPolicy, INetFwProfile

    Public ReadOnly Property LocalPolicy As INetFwPolicy Implements INetFwMgr.LocalPolicy
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property CurrentProfile As INetFwProfile Implements INetFwPolicy.CurrentProfile
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property AuthorizedApplications As INetFwAuthorizedApplications Implements INetFwProfile.AuthorizedApplications
        Get
            Return New FwAuthorizedApplications
        End Get
    End Property

    Public ReadOnly Property ExceptionsNotAllowed As Boolean Implements INetFwProfile.ExceptionsNotAllowed
        Get
            Return CBool(Setting("exceptionsNotAllowed", "false"))
        End Get
    End Property

    Public ReadOnly Property FirewallEnabled As Boolean Implements INetFwProfile.FirewallEnabled
        Get
            Return CBool(Setting("enabled", "true"))
        End Get
    End Property
End Class

Friend Class FwAuthorizedApplications
    Implements INetFwAuthorizedApplications

    Public Sub Add(app As INetFwAuthorizedApplication) Implements INetFwAuthorizedApplications.Add
        Call New FwRules().Add(New FwRule With {.Name = app.Name, .ApplicationName = app.ProcessImageFileName, .Enabled = True})
    End Sub

    Public Sub Remove(imageFileName As String) Implements INetFwAuthorizedApplications.Remove
        Dim state = Load()
        RulesWhere(state, "applicationName", imageFileName).Remove()
        Save(state)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return RulesWhere(Load(), "action", "NET_FW_ACTION_ALLOW").Where(Function(r) r.@applicationName IsNot Nothing).
            Select(Function(r) New FwAuthorizedApplication With {.Name = r.@name, .ProcessImageFileName = r.@applicationName}).GetEnumerator()
    End Function
End Class

<ProgId("HNetCfg.FwAuthorizedApplication")>
Public Class FwAuthorizedApplication
    Implements INetFwAuthorizedApplication

    Public Property Name As String Implements INetFwAuthorizedApplication.Name
    Public Property ProcessImageFileName As String Implements INetFwAuthorizedApplication.ProcessImageFileName
End Class
