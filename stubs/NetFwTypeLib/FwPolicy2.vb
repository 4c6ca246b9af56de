' Stand-in for the Windows Firewall COM library (NetFwTypeLib): HNetCfg.FwPolicy2, HNetCfg.FwRule and
' the rules collection, kept in the machine's firewall state (FirewallStore).
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' FwPolicy2 reads no cached state. Each property builds its answer afresh from FirewallStore, so a
''' rule added through one instance is seen by a new one.
''' </summary>
<ProgId("HNetCfg.FwPolicy2")>
Public Class FwPolicy2
    Implements INetFwPolicy2

    Public ReadOnly Property Rules As INetFwRules Implements INetFwPolicy2.Rules
        Get
            Return New FwRules
        End Get
    End Property

    Public ReadOnly Property LocalPolicyModifyState As NET_FW_MODIFY_STATE_ Implements INetFwPolicy2.LocalPolicyModifyState
        Get
            Return [Enum].Parse(GetType(NET_FW_MODIFY_STATE_), Setting("modifyState", "NET_FW_MODIFY_STATE_OK"))
        End Get
    End Property

    Public ReadOnly Property CurrentProfileTypes As Integer Implements INetFwPolicy2.CurrentProfileTypes
        Get
            Return [Enum].Parse(GetType(NET_FW_PROFILE_TYPE2_), Setting("currentProfile", "NET_FW_PROFILE2_PRIVATE"))
        End Get
    End Property

    ''' <summary>
    ''' The profileType argument is ignored in this stub: one stored setting answers for every
    ''' profile, unlike Windows Firewall, which keeps one per profile.
    ''' </summary>
    Public ReadOnly Property FirewallEnabled(profileType As NET_FW_PROFILE_TYPE2_) As Boolean Implements INetFwPolicy2.FirewallEnabled
        Get
            Return CBool(Setting("enabled", "true"))
        End Get
    End Property
End Class

Friend Class FwRules
    Implements INetFwRules

    ''' <summary>Throws, as the firewall does, when no rule has that name.</summary>
    Public Function Item(name As String) As INetFwRule Implements INetFwRules.Item
        Dim r = RulesWhere(Load(), "name", name).FirstOrDefault()
        If r Is Nothing Then Throw New FileNotFoundException("No firewall rule named " & name)
        Return New FwRule With {.Action = [Enum].Parse(GetType(NET_FW_ACTION_), r.@action), .Name = r.@name, .Description = r.@description,
            .Grouping = r.@grouping, .ApplicationName = r.@applicationName, .Enabled = CBool(r.@enabled), .InterfaceTypes = r.@interfaceTypes}
    End Function

    Public Sub Add(rule As INetFwRule) Implements INetFwRules.Add
        Dim state = Load()
        state.Add(<rule action=<%= rule.Action.ToString() %> name=<%= rule.Name %> description=<%= rule.Description %> grouping=<%= rule.Grouping %>
                      applicationName=<%= rule.ApplicationName %> enabled=<%= rule.Enabled %> interfaceTypes=<%= rule.InterfaceTypes %>/>)
        Save(state)
    End Sub

    Public Sub Remove(name As String) Implements INetFwRules.Remove
        Dim state = Load()
        RulesWhere(state, "name", name).Remove()
        Save(state)
    End Sub
End Class

<ProgId("HNetCfg.FwRule")>
Public Class FwRule
    Implements INetFwRule

    Public Property Action As NET_FW_ACTION_ = NET_FW_ACTION_.NET_FW_ACTION_ALLOW Implements INetFwRule.Action
    Public Property Name As String Implements INetFwRule.Name
    Public Property Description As String Implements INetFwRule.Description
    Public Property Grouping As String Implements INetFwRule.Grouping
    Public Property ApplicationName As String Implements INetFwRule.ApplicationName
    Public Property Enabled As Boolean Implements INetFwRule.Enabled
    Public Property InterfaceTypes As String = "All" Implements INetFwRule.InterfaceTypes
End Class
