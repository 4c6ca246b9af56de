' Stand-in for the Windows Firewall COM library (NetFwTypeLib): its interfaces and enums, only the
' members that 005_Firewall calls.

Public Enum NET_FW_MODIFY_STATE_
    NET_FW_MODIFY_STATE_OK = 0
    NET_FW_MODIFY_STATE_GP_OVERRIDE = 1
    NET_FW_MODIFY_STATE_INBOUND_BLOCKED = 2
End Enum

Public Enum NET_FW_ACTION_
    NET_FW_ACTION_BLOCK = 0
    NET_FW_ACTION_ALLOW = 1
End Enum

Public Enum NET_FW_PROFILE_TYPE2_
    NET_FW_PROFILE2_DOMAIN = 1
    NET_FW_PROFILE2_PRIVATE = 2
    NET_FW_PROFILE2_PUBLIC = 4
End Enum

' Windows Firewall with Advanced Security
Public Interface INetFwPolicy2
    ReadOnly Property Rules As INetFwRules
    ReadOnly Property LocalPolicyModifyState As NET_FW_MODIFY_STATE_
    ReadOnly Property CurrentProfileTypes As Integer
    ''' <summary>
    ''' This is read-only here, whereas the real interface also lets a caller set it for each
    ''' profile.
    ''' </summary>
    ReadOnly Property FirewallEnabled(profileType As NET_FW_PROFILE_TYPE2_) As Boolean
End Interface

Public Interface INetFwRules
    Function Item(name As String) As INetFwRule
    Sub Add(rule As INetFwRule)
    Sub Remove(name As String)
End Interface

Public Interface INetFwRule
    Property Action As NET_FW_ACTION_
    Property Name As String
    Property Description As String
    Property Grouping As String
    Property ApplicationName As String
    Property Enabled As Boolean
    Property InterfaceTypes As String
End Interface

' Windows Firewall of XP SP2
Public Interface INetFwMgr
    ReadOnly Property LocalPolicy As INetFwPolicy
End Interface

Public Interface INetFwPolicy
    ReadOnly Property CurrentProfile As INetFwProfile
End Interface

Public Interface INetFwProfile
    ReadOnly Property AuthorizedApplications As INetFwAuthorizedApplications
    ReadOnly Property ExceptionsNotAllowed As Boolean
    ReadOnly Property FirewallEnabled As Boolean
End Interface

Public Interface INetFwAuthorizedApplications
    Inherits IEnumerable
    Sub Add(app As INetFwAuthorizedApplication)
    Sub Remove(imageFileName As String)
End Interface

Public Interface INetFwAuthorizedApplication
    Property Name As String
    Property ProcessImageFileName As String
End Interface
