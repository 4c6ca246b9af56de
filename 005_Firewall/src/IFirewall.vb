''' <summary>
''' Common contract for every firewall backend, so FirewallManager can forward calls unchanged.
''' </summary>
Interface IFirewall
    ReadOnly Property IsEnabled() As Boolean
    Sub AddException(ByVal ruleName As String, ByVal forFileName As String, ByVal ruleDescription As String, ByVal ruleGroupName As String)
    Sub RemoveException(ByVal ruleName As String, ByVal forFileName As String)
End Interface
