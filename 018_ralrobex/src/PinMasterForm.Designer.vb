<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PinMasterForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.StatusField = New System.Windows.Forms.Label()
        Me.UnPin_RadioButton = New System.Windows.Forms.RadioButton()
        Me.ShortExplanationLabel = New System.Windows.Forms.Label()
        Me.Pin10_RadioButton = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 55)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(42, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Status:"
        '
        'StatusField
        '
        Me.StatusField.AutoSize = True
        Me.StatusField.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusField.Location = New System.Drawing.Point(62, 55)
        Me.StatusField.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.StatusField.Name = "StatusField"
        Me.StatusField.Size = New System.Drawing.Size(68, 15)
        Me.StatusField.TabIndex = 1
        Me.StatusField.Text = "StatusField"
        '
        'UnPin_RadioButton
        '
        Me.UnPin_RadioButton.AutoSize = True
        Me.UnPin_RadioButton.Location = New System.Drawing.Point(12, 85)
        Me.UnPin_RadioButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.UnPin_RadioButton.Name = "UnPin_RadioButton"
        Me.UnPin_RadioButton.Size = New System.Drawing.Size(291, 19)
        Me.UnPin_RadioButton.TabIndex = 2
        Me.UnPin_RadioButton.TabStop = True
        Me.UnPin_RadioButton.Tag = "0"
        Me.UnPin_RadioButton.Text = "Unpin (allow any workstation to be subnet master)"
        Me.UnPin_RadioButton.UseVisualStyleBackColor = True
        '
        'ShortExplanationLabel
        '
        Me.ShortExplanationLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShortExplanationLabel.Location = New System.Drawing.Point(8, 10)
        Me.ShortExplanationLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ShortExplanationLabel.Name = "ShortExplanationLabel"
        Me.ShortExplanationLabel.Size = New System.Drawing.Size(463, 44)
        Me.ShortExplanationLabel.TabIndex = 3
        Me.ShortExplanationLabel.Text = "The subnet master role is performed by one of the workstations within the network" &
    ".  Use the pin options to temporarily retain the role at this workstation."
        '
        'Pin10_RadioButton
        '
        Me.Pin10_RadioButton.AutoSize = True
        Me.Pin10_RadioButton.Location = New System.Drawing.Point(28, 141)
        Me.Pin10_RadioButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Pin10_RadioButton.Name = "Pin10_RadioButton"
        Me.Pin10_RadioButton.Size = New System.Drawing.Size(159, 19)
        Me.Pin10_RadioButton.TabIndex = 4
        Me.Pin10_RadioButton.TabStop = True
        Me.Pin10_RadioButton.Tag = "10"
        Me.Pin10_RadioButton.Text = "... for the next 10 minutes"
        Me.Pin10_RadioButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Pin10_RadioButton.UseVisualStyleBackColor = True
        '
        'RadioButton3
        '
        Me.RadioButton3.AutoSize = True
        Me.RadioButton3.Location = New System.Drawing.Point(28, 167)
        Me.RadioButton3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(126, 19)
        Me.RadioButton3.TabIndex = 5
        Me.RadioButton3.TabStop = True
        Me.RadioButton3.Tag = "60"
        Me.RadioButton3.Text = "... for the next hour"
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'RadioButton4
        '
        Me.RadioButton4.AutoSize = True
        Me.RadioButton4.Location = New System.Drawing.Point(28, 194)
        Me.RadioButton4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(83, 19)
        Me.RadioButton4.TabIndex = 6
        Me.RadioButton4.TabStop = True
        Me.RadioButton4.Tag = "1440"
        Me.RadioButton4.Text = "... for 1 day"
        Me.RadioButton4.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OKButton.Location = New System.Drawing.Point(289, 197)
        Me.OKButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(88, 27)
        Me.OKButton.TabIndex = 7
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(384, 197)
        Me.CancelButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(88, 27)
        Me.CancelButton.TabIndex = 8
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 122)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(214, 15)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Pin subnet master at this workstation ..."
        '
        'PinMasterForm
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(485, 238)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.RadioButton4)
        Me.Controls.Add(Me.RadioButton3)
        Me.Controls.Add(Me.Pin10_RadioButton)
        Me.Controls.Add(Me.ShortExplanationLabel)
        Me.Controls.Add(Me.UnPin_RadioButton)
        Me.Controls.Add(Me.StatusField)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "PinMasterForm"
        Me.Text = "Subnet Master Pin"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents StatusField As Label
    Friend WithEvents UnPin_RadioButton As RadioButton
    Friend WithEvents ShortExplanationLabel As Label
    Friend WithEvents Pin10_RadioButton As RadioButton
    Friend WithEvents RadioButton3 As RadioButton
    Friend WithEvents RadioButton4 As RadioButton
    Friend WithEvents OKButton As Button
    Friend WithEvents CancelButton As Button
    Friend WithEvents Label2 As Label
End Class
