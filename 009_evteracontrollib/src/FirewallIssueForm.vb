''' <summary>
''' Modal warning dialog shown when firewall issues are detected during install. Closing it with any
''' result other than OK asks the user to confirm cancelling, and answering No keeps the form open.
''' On load it shows the system hand icon and keeps the window above others. The link label opens a
''' help article through the shell.
''' </summary>
Public Class FirewallIssueForm

    Private Const HelpArticle As String = "www.support-site.example/external/installerfwrules"

    Private Sub MainForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult = DialogResult.OK Then
            Return
        End If

        Const fmt As String = "Are you sure you want to cancel?"
        Const delimeter As String = vbCrLf

        If MessageBox.Show(String.Format(fmt, delimeter), "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
            e.Cancel = True
        End If
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        PictureBox1.Image = System.Drawing.Icon.FromHandle(System.Drawing.SystemIcons.Hand.Handle).ToBitmap
        obrenix.lib.Misc.SetTopMost(Me.Handle)
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim psi As New ProcessStartInfo(HelpArticle)
        psi.UseShellExecute = True
        Process.Start(psi)
    End Sub

End Class
