<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FirewallIssueForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        LinkLabel1 = New LinkLabel()
        CancelBtn = New Button()
        ContinueBtn = New Button()
        PictureBox1 = New PictureBox()
        CType(PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' LinkLabel1
        ' 
        LinkLabel1.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
        LinkLabel1.CausesValidation = False
        LinkLabel1.LinkArea = New LinkArea(107, 24)
        LinkLabel1.Location = New Point(100, 12)
        LinkLabel1.Margin = New Padding(5, 0, 5, 0)
        LinkLabel1.Name = "LinkLabel1"
        LinkLabel1.Size = New Size(482, 50)
        LinkLabel1.TabIndex = 0
        LinkLabel1.TabStop = True
        LinkLabel1.Text = "There was a problem amending Windows Firewall which will prevent TelviVex operating correctly.  Click here to learn more."
        LinkLabel1.UseCompatibleTextRendering = True
        ' 
        ' CancelBtn
        ' 
        CancelBtn.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        CancelBtn.DialogResult = DialogResult.Cancel
        CancelBtn.Location = New Point(369, 108)
        CancelBtn.Margin = New Padding(5, 3, 5, 3)
        CancelBtn.Name = "CancelBtn"
        CancelBtn.Size = New Size(103, 31)
        CancelBtn.TabIndex = 3
        CancelBtn.Text = "Cancel"
        CancelBtn.UseVisualStyleBackColor = True
        ' 
        ' ContinueBtn
        ' 
        ContinueBtn.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        ContinueBtn.DialogResult = DialogResult.OK
        ContinueBtn.Location = New Point(479, 108)
        ContinueBtn.Margin = New Padding(5, 3, 5, 3)
        ContinueBtn.Name = "ContinueBtn"
        ContinueBtn.Size = New Size(103, 31)
        ContinueBtn.TabIndex = 4
        ContinueBtn.Text = "Continue"
        ContinueBtn.UseVisualStyleBackColor = True
        ' 
        ' PictureBox1
        ' 
        PictureBox1.Location = New Point(12, 12)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(80, 80)
        PictureBox1.TabIndex = 5
        PictureBox1.TabStop = False
        ' 
        ' FirewallIssueForm
        ' 
        AutoScaleDimensions = New SizeF(8F, 20F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = CancelBtn
        CausesValidation = False
        ClientSize = New Size(622, 154)
        ControlBox = False
        Controls.Add(PictureBox1)
        Controls.Add(ContinueBtn)
        Controls.Add(CancelBtn)
        Controls.Add(LinkLabel1)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Margin = New Padding(5, 3, 5, 3)
        Name = "FirewallIssueForm"
        Text = "TelviVex - Important"
        TopMost = True
        CType(PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub
    Friend WithEvents CancelBtn As Button
    Friend WithEvents ContinueBtn As Button
    Private WithEvents LinkLabel1 As LinkLabel
    Friend WithEvents PictureBox1 As PictureBox

End Class
