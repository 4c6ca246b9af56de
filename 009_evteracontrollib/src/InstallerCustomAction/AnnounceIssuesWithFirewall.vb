' Windows Installer custom action that checks for a firewall issue log and shows FirewallIssueForm
' if the log exists. The log path comes from the first CustomActionData argument.
Imports obrenix.lib
Imports System.IO

Namespace InstallerCustomAction
Public Class AnnounceIssuesWithFirewall

    Public Shared Function IfAnyDetected(aMsiHandle As String) As Integer
        Dim msi As New obrenix.lib.MsiSession(aMsiHandle)

        Try
            msi.Log(String.Format("CustomActionData=""{0}""", msi.CustomActionData))

            If msi.Arguments.Length < 1 Then
                msi.Log(String.Format("Insufficient parameters, expected ""CustomActionData property"" in format ""{0}""", "issueLogFileName"))
                ' 1603 is the Windows Installer fatal-error code; it is also returned when any
                ' exception is caught.
                Return 1603
            End If

            Dim issueLogFileName = msi.Arguments(0)

            ' Defaults to OK so a missing log file lets the install continue.
            Dim userchoice As DialogResult = DialogResult.OK
            If File.Exists(issueLogFileName) Then

                Using issueForm As New FirewallIssueForm
                    userchoice = issueForm.ShowDialog()
                End Using

                msi.Log(String.Format("{0} detected, user chose {1}", issueLogFileName, userchoice))
            Else
                msi.Log(String.Format("{0} not detected", issueLogFileName))
            End If

            If userchoice = DialogResult.Cancel Then
                ' 1602 signals user cancellation to Windows Installer; any other dialog result
                ' returns 0 for success.
                Return 1602
            Else
                Return 0
            End If
        Catch ex As Exception
            msi.Log(ex.ToString)
            Return 1603
        End Try
    End Function

End Class
End Namespace
