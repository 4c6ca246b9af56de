<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ChooseLocationControl
    Inherits System.Windows.Forms.UserControl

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
        Me.ShortDescriptionLabel = New System.Windows.Forms.Label()
        Me.NameField = New System.Windows.Forms.TextBox()
        Me.HistoryList = New System.Windows.Forms.ListBox()
        Me.NewLocationButton = New System.Windows.Forms.Button()
        Me.RenameLocationButton = New System.Windows.Forms.Button()
        Me.TelephoneLabel = New System.Windows.Forms.Label()
        Me.TelephoneField = New System.Windows.Forms.TextBox()
        Me.PositionLabel = New System.Windows.Forms.Label()
        Me.LatitudeField = New System.Windows.Forms.TextBox()
        Me.LongitudeField = New System.Windows.Forms.TextBox()
        Me.DontAskAgainField = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.ShortDescriptionLabel.AutoSize = True
        Me.ShortDescriptionLabel.Location = New System.Drawing.Point(3, 6)
        Me.ShortDescriptionLabel.Name = "ShortDescriptionLabel"
        Me.NameField.Location = New System.Drawing.Point(6, 24)
        Me.NameField.Name = "NameField"
        Me.NameField.Size = New System.Drawing.Size(300, 20)
        Me.NameField.TabIndex = 1
        Me.HistoryList.Location = New System.Drawing.Point(6, 50)
        Me.HistoryList.Name = "HistoryList"
        Me.HistoryList.Size = New System.Drawing.Size(300, 121)
        Me.HistoryList.TabIndex = 2
        Me.NewLocationButton.Location = New System.Drawing.Point(312, 50)
        Me.NewLocationButton.Name = "NewLocationButton"
        Me.NewLocationButton.Size = New System.Drawing.Size(90, 23)
        Me.NewLocationButton.TabIndex = 3
        Me.NewLocationButton.Text = "&New..."
        Me.NewLocationButton.AutoSize = True
        Me.RenameLocationButton.Location = New System.Drawing.Point(312, 79)
        Me.RenameLocationButton.Name = "RenameLocationButton"
        Me.RenameLocationButton.Size = New System.Drawing.Size(90, 23)
        Me.RenameLocationButton.TabIndex = 4
        Me.RenameLocationButton.Text = "&Rename..."
        Me.RenameLocationButton.AutoSize = True
        Me.TelephoneLabel.AutoSize = True
        Me.TelephoneLabel.Location = New System.Drawing.Point(3, 183)
        Me.TelephoneLabel.Name = "TelephoneLabel"
        Me.TelephoneLabel.Text = "&Telephone:"
        Me.TelephoneField.Location = New System.Drawing.Point(80, 180)
        Me.TelephoneField.Name = "TelephoneField"
        Me.TelephoneField.Size = New System.Drawing.Size(226, 20)
        Me.TelephoneField.TabIndex = 6
        Me.PositionLabel.AutoSize = True
        Me.PositionLabel.Location = New System.Drawing.Point(3, 209)
        Me.PositionLabel.Name = "PositionLabel"
        Me.PositionLabel.Text = "&Position:"
        Me.LatitudeField.Location = New System.Drawing.Point(80, 206)
        Me.LatitudeField.Name = "LatitudeField"
        Me.LatitudeField.Size = New System.Drawing.Size(110, 20)
        Me.LatitudeField.TabIndex = 8
        Me.LongitudeField.Location = New System.Drawing.Point(196, 206)
        Me.LongitudeField.Name = "LongitudeField"
        Me.LongitudeField.Size = New System.Drawing.Size(110, 20)
        Me.LongitudeField.TabIndex = 9
        Me.DontAskAgainField.AutoSize = True
        Me.DontAskAgainField.Location = New System.Drawing.Point(6, 236)
        Me.DontAskAgainField.Name = "DontAskAgainField"
        Me.DontAskAgainField.TabIndex = 10
        Me.ErrorProvider1.ContainerControl = Me
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.ShortDescriptionLabel, Me.NameField, Me.HistoryList, Me.NewLocationButton, Me.RenameLocationButton, Me.TelephoneLabel, Me.TelephoneField, Me.PositionLabel, Me.LatitudeField, Me.LongitudeField, Me.DontAskAgainField})
        Me.Name = "ChooseLocationControl"
        Me.Size = New System.Drawing.Size(480, 283)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents ShortDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents NameField As System.Windows.Forms.TextBox
    Friend WithEvents HistoryList As System.Windows.Forms.ListBox
    Friend WithEvents NewLocationButton As System.Windows.Forms.Button
    Friend WithEvents RenameLocationButton As System.Windows.Forms.Button
    Friend WithEvents TelephoneLabel As System.Windows.Forms.Label
    Friend WithEvents TelephoneField As System.Windows.Forms.TextBox
    Friend WithEvents PositionLabel As System.Windows.Forms.Label
    Friend WithEvents LatitudeField As System.Windows.Forms.TextBox
    Friend WithEvents LongitudeField As System.Windows.Forms.TextBox
    Friend WithEvents DontAskAgainField As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
