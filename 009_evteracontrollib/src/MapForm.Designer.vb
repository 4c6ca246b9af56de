<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MapForm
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
        Me.myMap = New GMap.NET.WindowsForms.GMapControl()
        Me.Loading_Label = New System.Windows.Forms.Label()
        Me.Cache_label = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'myMap
        '
        Me.myMap.Bearing = 0.0!
        Me.myMap.CanDragMap = True
        Me.myMap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.myMap.EmptyTileColor = System.Drawing.Color.Navy
        Me.myMap.GrayScaleMode = False
        Me.myMap.HelperLineOption = GMap.NET.WindowsForms.HelperLineOptions.DontShow
        Me.myMap.LevelsKeepInMemory = 5
        Me.myMap.Location = New System.Drawing.Point(0, 0)
        Me.myMap.MarkersEnabled = True
        Me.myMap.MaxZoom = 18
        Me.myMap.MinZoom = 0
        Me.myMap.MouseWheelZoomType = GMap.NET.MouseWheelZoomType.MousePositionAndCenter
        Me.myMap.Name = "myMap"
        Me.myMap.NegativeMode = False
        Me.myMap.PolygonsEnabled = True
        Me.myMap.RetryLoadTile = 0
        Me.myMap.RoutesEnabled = True
        Me.myMap.ScaleMode = GMap.NET.WindowsForms.ScaleModes.[Integer]
        Me.myMap.SelectedAreaFillColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.myMap.ShowTileGridLines = False
        Me.myMap.Size = New System.Drawing.Size(478, 326)
        Me.myMap.TabIndex = 1
        Me.myMap.Zoom = 5.0R
        '
        'Loading_Label
        '
        Me.Loading_Label.AutoSize = True
        Me.Loading_Label.BackColor = System.Drawing.Color.Red
        Me.Loading_Label.ForeColor = System.Drawing.Color.White
        Me.Loading_Label.Location = New System.Drawing.Point(0, 0)
        Me.Loading_Label.Name = "Loading_Label"
        Me.Loading_Label.Size = New System.Drawing.Size(57, 13)
        Me.Loading_Label.TabIndex = 2
        Me.Loading_Label.Text = "Loading ..."
        Me.Loading_Label.Visible = False
        '
        'Cache_label
        '
        Me.Cache_label.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cache_label.BackColor = System.Drawing.SystemColors.Control
        Me.Cache_label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Cache_label.Location = New System.Drawing.Point(411, 0)
        Me.Cache_label.Name = "Cache_label"
        Me.Cache_label.Size = New System.Drawing.Size(67, 13)
        Me.Cache_label.TabIndex = 3
        Me.Cache_label.Text = "Caching ..."
        Me.Cache_label.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.Cache_label.Visible = False
        '
        'MapForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(478, 326)
        Me.Controls.Add(Me.Cache_label)
        Me.Controls.Add(Me.Loading_Label)
        Me.Controls.Add(Me.myMap)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "MapForm"
        Me.Text = "Panic Alarm - Map"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents myMap As GMap.NET.WindowsForms.GMapControl
    Friend WithEvents Loading_Label As Label
    Friend WithEvents Cache_label As Label
End Class
