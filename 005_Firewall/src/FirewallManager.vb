''' <summary>
''' Picks one firewall backend at construction: the advanced-security one if its IsInstalled reports
''' true, otherwise the XP SP2 one, otherwise none. Add and remove calls are forwarded unchanged to
''' the chosen backend, after a check that one exists.
''' </summary>
Public Class FirewallManager
    Private _tech As IFirewall

    Public ReadOnly Property IsInstalled() As Boolean
        Get
            Return _tech IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsEnabled() As Boolean
        Get
            ' AndAlso short-circuits, so _tech.IsEnabled is never read when no backend was found.
            Return (IsInstalled AndAlso _tech.IsEnabled)
        End Get
    End Property

    Public Sub New()
        Dim success As Boolean = WFWithAdvancedSecurity.IsInstalled
        If success Then
            _tech = New WFWithAdvancedSecurity
            Return
        End If

        success = WFWithXPWithSP2.IsInstalled
        If success Then
            _tech = New WFWithXPWithSP2
            Return
        End If

        ' A Nothing backend makes IsInstalled false, and it makes AddException and RemoveException
        ' throw InvalidOperationException.
        _tech = Nothing
    End Sub

    Public Sub AddException(ByVal ruleName As String, ByVal forFileName As String, ByVal ruleDescription As String, ByVal ruleGroupName As String)
        If Not IsInstalled() Then Throw New InvalidOperationException("No supported firewall detected")
        _tech.AddException(ruleName, forFileName, ruleDescription, ruleGroupName)
    End Sub

    Public Sub RemoveException(ByVal ruleName As String, ByVal forFileName As String)
        If Not IsInstalled() Then Throw New InvalidOperationException("No supported firewall detected")
        _tech.RemoveException(ruleName, forFileName)
    End Sub
End Class
