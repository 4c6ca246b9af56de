' Manages program exceptions through the Windows Firewall with Advanced Security COM policy
' object, which the constructor creates once and holds in _policy for every later call. Adding
' checks the target path, then creates an allow rule only when no rule of that name exists.
' Removing deletes by name only when the rule is present. Both refuse to change anything when
' group policy overrides local policy or when inbound traffic is blocked. IsEnabled looks at each
' active profile.
Imports NetFwTypeLib

Class WFWithAdvancedSecurity
    Implements IFirewall

    ' Windows Firewall with Advanced Security
    Private _policy As INetFwPolicy2

    ''' <summary>
    ''' Existence is probed by name lookup. Any exception from Item, including one for an unknown
    ''' name, is read as absent, so callers get False instead of an error.
    ''' </summary>
    Private Function RuleExists(ByVal rulename As String) As Boolean
        Try
            Dim rule As INetFwRule = _policy.Rules.Item(rulename)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub New()
        Dim mgrType As Type = ProgIds.GetTypeFromProgID("HNetCfg.FwPolicy2", False)

        If mgrType Is Nothing Then
            Throw New InvalidOperationException("Not installed")
        End If

        _policy = CType(Activator.CreateInstance(mgrType), INetFwPolicy2)
    End Sub

    Public Sub AddException(ByVal ruleName As String, ByVal forFileName As String, ByVal ruleDescription As String, ByVal ruleGroupName As String) Implements IFirewall.AddException
        If String.IsNullOrEmpty(ruleName) Then Throw New ArgumentNullException("ruleName")
        If String.IsNullOrEmpty(forFileName) Then Throw New ArgumentNullException("forFileName")
        ' The path checks run in a fixed order so each failure gets its own exception: empty, then
        ' invalid characters, then not absolute, then missing file.
        If forFileName.IndexOfAny(System.IO.Path.GetInvalidPathChars()) >= 0 Then Throw New ArgumentException("Cannot contain invalid path characters", "forFileName")
        If Not System.IO.Path.IsPathRooted(forFileName) Then Throw New ArgumentException("Absolute path required", "forFileName")
        If Not System.IO.File.Exists(forFileName) Then Throw New System.IO.FileNotFoundException("File does not exist", forFileName)

        ' An existing rule with the same name makes the call a no-op, even if that rule points at
        ' another file. Repeated calls therefore never add duplicates.
        If Not RuleExists(ruleName) Then
            Select Case _policy.LocalPolicyModifyState
                Case NET_FW_MODIFY_STATE_.NET_FW_MODIFY_STATE_GP_OVERRIDE
                    'Group policy is controlling the firewall, so we can't make changes here.
                    Throw New InvalidOperationException("Changes will not take effect for the current profile because the firewall is controlled by group policy")
                Case NET_FW_MODIFY_STATE_.NET_FW_MODIFY_STATE_INBOUND_BLOCKED
                    'Inbound traffic is blocked so we can't make changes that depend on inbound traffic.
                    Throw New InvalidOperationException("Changes will not take effect for the current profile because unsolicited inbound traffic is not allowed")
                ' Any other modify state falls through and the rule is built.
                Case Else
                    Dim ruleType As Type = ProgIds.GetTypeFromProgID("HNetCfg.FWRule", False)

                    Dim rule As INetFwRule = Nothing

                    If ruleType IsNot Nothing Then
                        Try
                            rule = CType(Activator.CreateInstance(ruleType), INetFwRule)
                        Catch ex As MissingMethodException
                        End Try
                    End If

                    ' Two failures end here as a TypeLoadException: an unregistered ProgID, or a
                    ' MissingMethodException swallowed above.
                    If rule Is Nothing Then
                        Throw New TypeLoadException("Could not grant authorization: can't create INetFwRule instance.")
                    End If

                    rule.Action = NET_FW_ACTION_.NET_FW_ACTION_ALLOW
                    rule.Name = ruleName
                    rule.Description = ruleDescription
                    rule.Grouping = ruleGroupName
                    rule.ApplicationName = forFileName
                    rule.Enabled = True
                    rule.InterfaceTypes = "All"

                    ' ruleDescription and ruleGroupName are not checked and are assigned as given.
                    ' The rule takes effect once it is added to the policy's rule collection.
                    _policy.Rules.Add(rule)
            End Select
        End If
    End Sub

    Public ReadOnly Property IsEnabled() As Boolean Implements IFirewall.IsEnabled
        Get
            ' CurrentProfileTypes is a bitmask of the active profiles. For example, with 6
            ' (private 2 plus public 4), domain gives 6 And 1 = 0 and is skipped; private gives 6
            ' And 2 = 2, so FirewallEnabled(private) is read; if that is off, public is checked
            ' next. The result is true as soon as any active profile has the firewall on.
            Dim current As Integer = _policy.CurrentProfileTypes
            For Each profile As NET_FW_PROFILE_TYPE2_ In New NET_FW_PROFILE_TYPE2_() {NET_FW_PROFILE_TYPE2_.NET_FW_PROFILE2_DOMAIN, NET_FW_PROFILE_TYPE2_.NET_FW_PROFILE2_PRIVATE, NET_FW_PROFILE_TYPE2_.NET_FW_PROFILE2_PUBLIC}
                If (current And CInt(profile)) <> 0 AndAlso _policy.FirewallEnabled(profile) Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Unlike AddException, ruleName is not checked here. The file path is checked only for shape
    ''' and existence and plays no part in choosing the rule, which is removed by name alone.
    ''' </summary>
    Public Sub RemoveException(ByVal ruleName As String, ByVal forFileName As String) Implements IFirewall.RemoveException
        If String.IsNullOrEmpty(forFileName) Then Throw New ArgumentNullException("forFileName")
        If forFileName.IndexOfAny(System.IO.Path.GetInvalidPathChars()) >= 0 Then Throw New ArgumentException("Cannot contain invalid path characters", "forFileName")
        If Not System.IO.Path.IsPathRooted(forFileName) Then Throw New ArgumentException("Absolute path required", "forFileName")
        If Not System.IO.File.Exists(forFileName) Then Throw New System.IO.FileNotFoundException("File does not exist", forFileName)

        ' A missing rule makes removal a no-op. The group-policy and inbound-blocked errors are
        ' raised only when there is something to remove.
        If RuleExists(ruleName) Then
            Select Case _policy.LocalPolicyModifyState
                Case NET_FW_MODIFY_STATE_.NET_FW_MODIFY_STATE_GP_OVERRIDE
                    'Group policy is controlling the firewall, so we can't make changes here.
                    Throw New InvalidOperationException("Changes will not take effect for the current profile because the firewall is controlled by group policy")
                Case NET_FW_MODIFY_STATE_.NET_FW_MODIFY_STATE_INBOUND_BLOCKED
                    'Inbound traffic is blocked so we can't make changes that depend on inbound traffic.
                    Throw New InvalidOperationException("Changes will not take effect for the current profile because unsolicited inbound traffic is not allowed")
            End Select
            _policy.Rules.Remove(ruleName)
        End If
    End Sub

    ''' <summary>
    ''' Both ProgIDs must be registered. Nothing is instantiated here on Windows.
    ''' </summary>
    Public Shared Function IsInstalled() As Boolean
        ' Returns False as soon as either ProgID is missing. FirewallManager calls this before it
        ' constructs the class, so the constructor's own check normally passes.
        Dim ruleType As Type = ProgIds.GetTypeFromProgID("HNetCfg.FwRule", False)
        If ruleType Is Nothing Then
            Return False
        End If

        Dim mgrType As Type = ProgIds.GetTypeFromProgID("HNetCfg.FwPolicy2", False)

        If mgrType Is Nothing Then
            Return False
        End If

        Return True
    End Function
End Class
