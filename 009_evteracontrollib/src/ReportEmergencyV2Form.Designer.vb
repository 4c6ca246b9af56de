<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ReportEmergencyV2Form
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportEmergencyV2Form))
        Me.RefreshColleagueListTimer = New System.Windows.Forms.Timer(Me.components)
        Me.GrabUsersAttentionTimer = New System.Windows.Forms.Timer(Me.components)
        Me.IDLabel = New System.Windows.Forms.Label()
        Me.IWillAttendButton = New System.Windows.Forms.Button()
        Me.DismissButton = New System.Windows.Forms.Button()
        Me.ColleagueCountField = New System.Windows.Forms.LinkLabel()
        Me.TimelineField = New System.Windows.Forms.ListBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.HiContrastPanel = New System.Windows.Forms.Panel()
        Me.LocationNameField = New System.Windows.Forms.Label()
        Me.ContactDetailsField = New System.Windows.Forms.Label()
        Me.HeadlineField = New System.Windows.Forms.Label()
        Me.MapButton = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HiContrastPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'RefreshColleagueListTimer
        '
        '
        'GrabUsersAttentionTimer
        '
        '
        'IDLabel
        '
        Me.IDLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IDLabel.Location = New System.Drawing.Point(408, 340)
        Me.IDLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.IDLabel.Name = "IDLabel"
        Me.IDLabel.Size = New System.Drawing.Size(324, 20)
        Me.IDLabel.TabIndex = 0
        Me.IDLabel.Text = "IDLabel"
        Me.IDLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.IDLabel.Visible = False
        '
        'IWillAttendButton
        '
        Me.IWillAttendButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IWillAttendButton.BackColor = System.Drawing.SystemColors.Control
        Me.IWillAttendButton.ForeColor = System.Drawing.Color.Black
        Me.IWillAttendButton.Image = CType(resources.GetObject("IWillAttendButton.Image"), System.Drawing.Image)
        Me.IWillAttendButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.IWillAttendButton.Location = New System.Drawing.Point(533, 14)
        Me.IWillAttendButton.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.IWillAttendButton.Name = "IWillAttendButton"
        Me.IWillAttendButton.Size = New System.Drawing.Size(199, 138)
        Me.IWillAttendButton.TabIndex = 0
        Me.IWillAttendButton.TabStop = False
        Me.IWillAttendButton.Text = "Click to &respond"
        Me.IWillAttendButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.IWillAttendButton.UseVisualStyleBackColor = False
        '
        'DismissButton
        '
        Me.DismissButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DismissButton.BackColor = System.Drawing.SystemColors.Control
        Me.DismissButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.DismissButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DismissButton.Image = CType(resources.GetObject("DismissButton.Image"), System.Drawing.Image)
        Me.DismissButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.DismissButton.Location = New System.Drawing.Point(533, 208)
        Me.DismissButton.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.DismissButton.Name = "DismissButton"
        Me.DismissButton.Size = New System.Drawing.Size(199, 39)
        Me.DismissButton.TabIndex = 0
        Me.DismissButton.TabStop = False
        Me.DismissButton.Text = "Dismiss"
        Me.DismissButton.UseVisualStyleBackColor = False
        Me.DismissButton.Visible = False
        '
        'ColleagueCountField
        '
        Me.ColleagueCountField.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ColleagueCountField.AutoSize = True
        Me.ColleagueCountField.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.ColleagueCountField.Location = New System.Drawing.Point(5, 340)
        Me.ColleagueCountField.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ColleagueCountField.Name = "ColleagueCountField"
        Me.ColleagueCountField.Size = New System.Drawing.Size(147, 20)
        Me.ColleagueCountField.TabIndex = 0
        Me.ColleagueCountField.Text = "ColleagueCountField"
        '
        'TimelineField
        '
        Me.TimelineField.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TimelineField.BackColor = System.Drawing.SystemColors.Control
        Me.TimelineField.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TimelineField.ForeColor = System.Drawing.Color.Black
        Me.TimelineField.FormattingEnabled = True
        Me.TimelineField.Location = New System.Drawing.Point(9, 255)
        Me.TimelineField.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TimelineField.Name = "TimelineField"
        Me.TimelineField.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.TimelineField.Size = New System.Drawing.Size(516, 80)
        Me.TimelineField.TabIndex = 25
        Me.TimelineField.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(9, 14)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(143, 143)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 27
        Me.PictureBox1.TabStop = False
        '
        'HiContrastPanel
        '
        Me.HiContrastPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HiContrastPanel.BackColor = System.Drawing.Color.White
        Me.HiContrastPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HiContrastPanel.Controls.Add(Me.LocationNameField)
        Me.HiContrastPanel.Controls.Add(Me.ContactDetailsField)
        Me.HiContrastPanel.Controls.Add(Me.HeadlineField)
        Me.HiContrastPanel.Location = New System.Drawing.Point(160, 14)
        Me.HiContrastPanel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.HiContrastPanel.Name = "HiContrastPanel"
        Me.HiContrastPanel.Size = New System.Drawing.Size(365, 231)
        Me.HiContrastPanel.TabIndex = 28
        '
        'LocationNameField
        '
        Me.LocationNameField.BackColor = System.Drawing.Color.White
        Me.LocationNameField.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LocationNameField.Font = New System.Drawing.Font("Segoe UI", 13.8!)
        Me.LocationNameField.ForeColor = System.Drawing.Color.Black
        Me.LocationNameField.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.LocationNameField.Location = New System.Drawing.Point(0, 49)
        Me.LocationNameField.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LocationNameField.Name = "LocationNameField"
        Me.LocationNameField.Size = New System.Drawing.Size(363, 149)
        Me.LocationNameField.TabIndex = 25
        Me.LocationNameField.Text = "LocationNameField" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "LocationNameField" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "LocationNameField" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "LocationNameField"
        Me.LocationNameField.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.LocationNameField.UseMnemonic = False
        '
        'ContactDetailsField
        '
        Me.ContactDetailsField.BackColor = System.Drawing.Color.White
        Me.ContactDetailsField.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ContactDetailsField.Font = New System.Drawing.Font("Segoe UI", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContactDetailsField.ForeColor = System.Drawing.Color.Black
        Me.ContactDetailsField.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ContactDetailsField.Location = New System.Drawing.Point(0, 198)
        Me.ContactDetailsField.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ContactDetailsField.Name = "ContactDetailsField"
        Me.ContactDetailsField.Size = New System.Drawing.Size(363, 31)
        Me.ContactDetailsField.TabIndex = 31
        Me.ContactDetailsField.Text = "ContactDetailsField"
        Me.ContactDetailsField.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ContactDetailsField.UseMnemonic = False
        '
        'HeadlineField
        '
        Me.HeadlineField.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeadlineField.Font = New System.Drawing.Font("Segoe UI", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeadlineField.ForeColor = System.Drawing.Color.Black
        Me.HeadlineField.Location = New System.Drawing.Point(0, 0)
        Me.HeadlineField.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.HeadlineField.Name = "HeadlineField"
        Me.HeadlineField.Size = New System.Drawing.Size(363, 49)
        Me.HeadlineField.TabIndex = 27
        Me.HeadlineField.Text = "Headline"
        Me.HeadlineField.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'MapButton
        '
        Me.MapButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MapButton.BackColor = System.Drawing.SystemColors.Control
        Me.MapButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MapButton.Image = CType(resources.GetObject("MapButton.Image"), System.Drawing.Image)
        Me.MapButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.MapButton.Location = New System.Drawing.Point(533, 160)
        Me.MapButton.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MapButton.Name = "MapButton"
        Me.MapButton.Size = New System.Drawing.Size(199, 39)
        Me.MapButton.TabIndex = 29
        Me.MapButton.TabStop = False
        Me.MapButton.Text = "&Map"
        Me.MapButton.UseVisualStyleBackColor = False
        '
        'ReportEmergencyV2Form
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.DismissButton
        Me.ClientSize = New System.Drawing.Size(748, 371)
        Me.Controls.Add(Me.MapButton)
        Me.Controls.Add(Me.HiContrastPanel)
        Me.Controls.Add(Me.IDLabel)
        Me.Controls.Add(Me.IWillAttendButton)
        Me.Controls.Add(Me.DismissButton)
        Me.Controls.Add(Me.ColleagueCountField)
        Me.Controls.Add(Me.TimelineField)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MinimumSize = New System.Drawing.Size(753, 352)
        Me.Name = "ReportEmergencyV2Form"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HiContrastPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RefreshColleagueListTimer As Timer
    Friend WithEvents GrabUsersAttentionTimer As Timer
    Friend WithEvents IDLabel As Label
    Friend WithEvents IWillAttendButton As Button
    Friend WithEvents DismissButton As Button
    Friend WithEvents ColleagueCountField As LinkLabel
    Friend WithEvents TimelineField As ListBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents HiContrastPanel As Panel
    Friend WithEvents LocationNameField As Label
    Friend WithEvents HeadlineField As Label
    Friend WithEvents MapButton As Button
    Friend WithEvents ContactDetailsField As Label
End Class
