<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class HardwareSwitchSettingsForm
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PortnameLabel = New System.Windows.Forms.Label()
        Me.PortnameField = New System.Windows.Forms.ComboBox()
        Me.ShadowConsoleField = New System.Windows.Forms.CheckBox()
        Me.LocationNameLabel = New System.Windows.Forms.Label()
        Me.LocationNameField = New System.Windows.Forms.ComboBox()
        Me.CustomAlertLabel = New System.Windows.Forms.Label()
        Me.CustomAlertPicker = New System.Windows.Forms.ComboBox()
        Me.EnabledField = New System.Windows.Forms.CheckBox()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.PortnameLabel.AutoSize = True
        Me.PortnameLabel.Location = New System.Drawing.Point(12, 15)
        Me.PortnameLabel.Name = "PortnameLabel"
        Me.PortnameLabel.Text = "&Port:"
        Me.PortnameField.Location = New System.Drawing.Point(110, 12)
        Me.PortnameField.Name = "PortnameField"
        Me.PortnameField.Size = New System.Drawing.Size(200, 21)
        Me.PortnameField.TabIndex = 1
        Me.ShadowConsoleField.AutoSize = True
        Me.ShadowConsoleField.Location = New System.Drawing.Point(110, 40)
        Me.ShadowConsoleField.Name = "ShadowConsoleField"
        Me.ShadowConsoleField.TabIndex = 2
        Me.ShadowConsoleField.Text = "&Wherever this computer is"
        Me.LocationNameLabel.AutoSize = True
        Me.LocationNameLabel.Location = New System.Drawing.Point(12, 67)
        Me.LocationNameLabel.Name = "LocationNameLabel"
        Me.LocationNameLabel.Text = "&Location:"
        Me.LocationNameField.Location = New System.Drawing.Point(110, 64)
        Me.LocationNameField.Name = "LocationNameField"
        Me.LocationNameField.Size = New System.Drawing.Size(200, 21)
        Me.LocationNameField.TabIndex = 4
        Me.CustomAlertLabel.AutoSize = True
        Me.CustomAlertLabel.Location = New System.Drawing.Point(12, 94)
        Me.CustomAlertLabel.Name = "CustomAlertLabel"
        Me.CustomAlertLabel.Text = "&Alert type:"
        Me.CustomAlertPicker.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CustomAlertPicker.Location = New System.Drawing.Point(110, 91)
        Me.CustomAlertPicker.Name = "CustomAlertPicker"
        Me.CustomAlertPicker.Size = New System.Drawing.Size(200, 21)
        Me.CustomAlertPicker.TabIndex = 6
        Me.EnabledField.AutoSize = True
        Me.EnabledField.Location = New System.Drawing.Point(110, 118)
        Me.EnabledField.Name = "EnabledField"
        Me.EnabledField.TabIndex = 7
        Me.EnabledField.Text = "&Enabled"
        Me.OK_Button.Location = New System.Drawing.Point(154, 150)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.TabIndex = 8
        Me.OK_Button.Text = "OK"
        Me.Cancel_Button.CausesValidation = False
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(235, 150)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 9
        Me.Cancel_Button.Text = "Cancel"
        Me.ErrorProvider1.ContainerControl = Me
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(330, 185)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.PortnameLabel, Me.PortnameField, Me.ShadowConsoleField, Me.LocationNameLabel, Me.LocationNameField, Me.CustomAlertLabel, Me.CustomAlertPicker, Me.EnabledField, Me.OK_Button, Me.Cancel_Button})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HardwareSwitchSettingsForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Physical Switch"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PortnameLabel As System.Windows.Forms.Label
    Friend WithEvents PortnameField As System.Windows.Forms.ComboBox
    Friend WithEvents ShadowConsoleField As System.Windows.Forms.CheckBox
    Friend WithEvents LocationNameLabel As System.Windows.Forms.Label
    Friend WithEvents LocationNameField As System.Windows.Forms.ComboBox
    Friend WithEvents CustomAlertLabel As System.Windows.Forms.Label
    Friend WithEvents CustomAlertPicker As System.Windows.Forms.ComboBox
    Friend WithEvents EnabledField As System.Windows.Forms.CheckBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
