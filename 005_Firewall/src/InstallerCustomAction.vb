' Windows Installer custom actions that add or remove a firewall exception for an application
' during setup, reading their inputs from the session's custom action data. Each entry point wraps
' the handle in a session, checks the argument count and then calls the firewall manager only when
' a supported firewall is detected. Firewall errors are logged but still return 0 so setup
' continues. Only too few arguments or an unexpected failure returns 1603, the installer's
' fatal-error code.
Imports System.IO
Imports obrenix.lib

Public Class InstallerCustomAction
  ''' <summary>
  ''' File.AppendText creates the file if it is missing, so each message becomes a new line at the
  ''' end.
  ''' </summary>
  Private Shared Sub recordAnIssue(inFileName As String, message As String)
    Using fs = File.AppendText(inFileName)
      fs.WriteLine(message)
    End Using
  End Sub

  Public Shared Function AddException(ByVal aMsiHandle As String) As Integer
    Dim session As New MsiSession(aMsiHandle)

    Try
      session.Log($"CustomActionData=""{session.CustomActionData}""")

      ' Arguments are positional: rule name, path, description, group, issue log file. Any extra
      ' arguments are ignored.
      If session.Arguments.Length < 5 Then
        session.Log($"Insufficient parameters, expected ""CustomActionData property"" in format ""{"ruleName pathToAssembly ruleDescription ruleGroupName issueLogFileName"}""")
        Return 1603
      End If

      Dim ruleName As String = session.Arguments(0)
      Dim rulePath As String = session.Arguments(1)
      Dim ruleDescription As String = session.Arguments(2)
      Dim ruleGroup As String = session.Arguments(3)
      Dim issueLogFileName As String = session.Arguments(4)

      ' The inner Try keeps firewall errors from failing the install; they are logged and the
      ' method still reaches Return 0.
      Try
        Dim firewallProxy = New FirewallManager

        If firewallProxy.IsInstalled Then
          firewallProxy.AddException(ruleName, rulePath, ruleDescription, ruleGroup)
          session.Log($"Added exception to firewall ({ruleName})")
        Else
          session.Log("No supported firewall detected")
        End If
      Catch ex As Exception
        session.Log($"Unable to add exception ({ruleName}) to firewall: {ex.Message}")
        ' If writing the issue log throws, the outer Catch turns it into 1603.
        recordAnIssue(issueLogFileName, ex.ToString())
      End Try

      session.Log("Success")
      Return 0
    Catch ex As Exception
      session.Log(ex.ToString())
      Return 1603
    End Try
  End Function

  Public Shared Function RemoveException(ByVal aMsiHandle As String) As Integer
    Dim session As New MsiSession(aMsiHandle)

    Try
      session.Log($"CustomActionData=""{session.CustomActionData}""")

      ' Removal needs only the rule name and path.
      If session.Arguments.Length < 2 Then
        session.Log($"Insufficient parameters, expected ""CustomActionData property"" in format ""{"ruleName pathToAssembly"}""")
        Return 1603
      End If

      Dim ruleName As String = session.Arguments(0), rulePath As String = session.Arguments(1)

      Try
        Dim firewallProxy = New FirewallManager

        If firewallProxy.IsInstalled Then
          firewallProxy.RemoveException(ruleName, rulePath)
          session.Log($"Removed exception from firewall ({ruleName})")
        Else
          session.Log("No supported firewall detected")
        End If
      Catch ex As Exception
        ' Unlike AddException, no issue log file is written here.
        session.Log($"Unable to remove exception ({ruleName}) from firewall: {ex.Message}")
      End Try

      session.Log("Success")
      Return 0
    Catch ex As Exception
      session.Log(ex.ToString())
      Return 1603
    End Try
  End Function
End Class
