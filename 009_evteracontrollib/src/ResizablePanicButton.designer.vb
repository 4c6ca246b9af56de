<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ResizablePanicButton
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
      If disposing Then _animationTimer.Dispose()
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
    Me.components = New System.ComponentModel.Container()
    Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.ResizeHandle = New PictureButton.TransparentPicture()
    Me.PictureButton1 = New PictureButton.BiStatePictureButton()
    CType(Me.PictureButton1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'Timer1
    '
    Me.Timer1.Interval = 5000
    '
    'ResizeHandle
    '
    Me.ResizeHandle.Anchor = CType(0, System.Windows.Forms.AnchorStyles)
    Me.ResizeHandle.Image = My.Resources.nonlocalisable.resize_handle
    Me.ResizeHandle.Location = New System.Drawing.Point(110, 110)
    Me.ResizeHandle.Name = "ResizeHandle"
    Me.ResizeHandle.Size = New System.Drawing.Size(18, 18)
    Me.ResizeHandle.TabIndex = 8
    Me.ResizeHandle.TabStop = False
    Me.ToolTip1.SetToolTip(Me.ResizeHandle, "Drag here to resize")
    '
    'PictureButton1
    '
    Me.PictureButton1.BackColor = System.Drawing.Color.Transparent
    Me.PictureButton1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.PictureButton1.DoubleClickEnabled = False
    Me.PictureButton1.DownImage = My.Resources.nonlocalisable.red
    Me.PictureButton1.DragMeToMoveForm = True
    Me.PictureButton1.ImeMode = System.Windows.Forms.ImeMode.NoControl
    Me.PictureButton1.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
    Me.PictureButton1.Location = New System.Drawing.Point(0, 0)
    Me.PictureButton1.Name = "PictureButton1"
    Me.PictureButton1.Size = New System.Drawing.Size(128, 128)
    Me.PictureButton1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
    Me.PictureButton1.State = PictureButton.PushStateModule.PushState.Up
    Me.PictureButton1.TabIndex = 5
    Me.PictureButton1.TabStop = False
    Me.PictureButton1.UpImage = My.Resources.nonlocalisable.green
    '
    'ResizablePanicButton
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.ResizeHandle)
    Me.Controls.Add(Me.PictureButton1)
    Me.Name = "ResizablePanicButton"
    Me.Size = New System.Drawing.Size(128, 128)
    CType(Me.PictureButton1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents PictureButton1 As PictureButton.BiStatePictureButton
  Friend WithEvents Timer1 As System.Windows.Forms.Timer
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
  Friend WithEvents ResizeHandle As PictureButton.TransparentPicture
End Class
