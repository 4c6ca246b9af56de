<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectLicenceForm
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
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectLicenceForm))
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.NextButton = New System.Windows.Forms.Button()
		Me.PreviousButton = New System.Windows.Forms.Button()
		Me.CancelButton = New System.Windows.Forms.Button()
		Me.FinishButton = New System.Windows.Forms.Button()
		Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
		Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
		Me.ExtendedTabControl1 = New evtera.control.lib.Dotnetrix.Samples.VB.ExtendedTabControl()
		Me.TabPage1 = New System.Windows.Forms.TabPage()
		Me.FindLicenceFileButton = New System.Windows.Forms.Button()
		Me.FromFilenameFld = New System.Windows.Forms.TextBox()
		Me.FromFileRadioButton = New System.Windows.Forms.RadioButton()
		Me.FreeTrialLabel = New System.Windows.Forms.LinkLabel()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.ActivationCodeFld = New System.Windows.Forms.TextBox()
		Me.ShareExistingRadioButton = New System.Windows.Forms.RadioButton()
		Me.EnterActivationCodeRadioButton = New System.Windows.Forms.RadioButton()
		Me.TabPage2 = New System.Windows.Forms.TabPage()
		Me.RefreshButton = New System.Windows.Forms.Button()
		Me.ListView1 = New System.Windows.Forms.ListView()
		Me.SiteIdColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.SiteNameColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.ExpiryDateColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.Label2 = New System.Windows.Forms.Label()
		Me.TabPage3 = New System.Windows.Forms.TabPage()
		Me.SiteNameField = New System.Windows.Forms.TextBox()
		Me.SiteIdField = New System.Windows.Forms.TextBox()
		Me.Label7 = New System.Windows.Forms.Label()
		Me.ExpiryDateField = New System.Windows.Forms.TextBox()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
		Me.Label6 = New System.Windows.Forms.Label()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.Panel1.SuspendLayout()
		Me.ExtendedTabControl1.SuspendLayout()
		Me.TabPage1.SuspendLayout()
		Me.TabPage2.SuspendLayout()
		Me.TabPage3.SuspendLayout()
		Me.SuspendLayout()
		'
		'Panel1
		'
		Me.Panel1.Controls.Add(Me.NextButton)
		Me.Panel1.Controls.Add(Me.PreviousButton)
		Me.Panel1.Controls.Add(Me.CancelButton)
		Me.Panel1.Controls.Add(Me.FinishButton)
		Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Panel1.Location = New System.Drawing.Point(0, 306)
		Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(509, 39)
		Me.Panel1.TabIndex = 1
		'
		'NextButton
		'
		Me.NextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.NextButton.Location = New System.Drawing.Point(407, 3)
		Me.NextButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.NextButton.Name = "NextButton"
		Me.NextButton.Size = New System.Drawing.Size(88, 27)
		Me.NextButton.TabIndex = 2
		Me.NextButton.Text = "Next >"
		Me.NextButton.UseVisualStyleBackColor = True
		'
		'PreviousButton
		'
		Me.PreviousButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.PreviousButton.Location = New System.Drawing.Point(313, 3)
		Me.PreviousButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.PreviousButton.Name = "PreviousButton"
		Me.PreviousButton.Size = New System.Drawing.Size(88, 27)
		Me.PreviousButton.TabIndex = 1
		Me.PreviousButton.Text = "< Previous"
		Me.PreviousButton.UseVisualStyleBackColor = True
		'
		'CancelButton
		'
		Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.CancelButton.Location = New System.Drawing.Point(208, 3)
		Me.CancelButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.CancelButton.Name = "CancelButton"
		Me.CancelButton.Size = New System.Drawing.Size(88, 27)
		Me.CancelButton.TabIndex = 0
		Me.CancelButton.Text = "Cancel"
		Me.CancelButton.UseVisualStyleBackColor = True
		'
		'FinishButton
		'
		Me.FinishButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.FinishButton.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.FinishButton.Location = New System.Drawing.Point(407, 3)
		Me.FinishButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.FinishButton.Name = "FinishButton"
		Me.FinishButton.Size = New System.Drawing.Size(88, 27)
		Me.FinishButton.TabIndex = 3
		Me.FinishButton.Text = "Finish"
		Me.FinishButton.UseVisualStyleBackColor = True
		'
		'ImageList1
		'
		Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
		Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
		Me.ImageList1.Images.SetKeyName(0, "page_key.png")
		'
		'OpenFileDialog1
		'
		Me.OpenFileDialog1.DefaultExt = "lic"
		Me.OpenFileDialog1.FileName = "OpenFileDialog1"
		Me.OpenFileDialog1.Filter = "Licence Files (*.dat)|*.dat|All files (*.*)|*.*"
		Me.OpenFileDialog1.Title = "Open Licence File ..."
		'
		'ExtendedTabControl1
		'
		Me.ExtendedTabControl1.Controls.Add(Me.TabPage1)
		Me.ExtendedTabControl1.Controls.Add(Me.TabPage2)
		Me.ExtendedTabControl1.Controls.Add(Me.TabPage3)
		Me.ExtendedTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ExtendedTabControl1.HideTabs = True
		Me.ExtendedTabControl1.Location = New System.Drawing.Point(0, 0)
		Me.ExtendedTabControl1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.ExtendedTabControl1.Multiline = True
		Me.ExtendedTabControl1.Name = "ExtendedTabControl1"
		Me.ExtendedTabControl1.SelectedIndex = 0
		Me.ExtendedTabControl1.Size = New System.Drawing.Size(509, 345)
		Me.ExtendedTabControl1.TabIndex = 1
		'
		'TabPage1
		'
		Me.TabPage1.Controls.Add(Me.FindLicenceFileButton)
		Me.TabPage1.Controls.Add(Me.FromFilenameFld)
		Me.TabPage1.Controls.Add(Me.FromFileRadioButton)
		Me.TabPage1.Controls.Add(Me.FreeTrialLabel)
		Me.TabPage1.Controls.Add(Me.Label3)
		Me.TabPage1.Controls.Add(Me.Label1)
		Me.TabPage1.Controls.Add(Me.ActivationCodeFld)
		Me.TabPage1.Controls.Add(Me.ShareExistingRadioButton)
		Me.TabPage1.Controls.Add(Me.EnterActivationCodeRadioButton)
		Me.TabPage1.Location = New System.Drawing.Point(0, 0)
		Me.TabPage1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.TabPage1.Name = "TabPage1"
		Me.TabPage1.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.TabPage1.Size = New System.Drawing.Size(509, 345)
		Me.TabPage1.TabIndex = 0
		Me.TabPage1.Text = "TabPage1"
		Me.TabPage1.UseVisualStyleBackColor = True
		'
		'FindLicenceFileButton
		'
		Me.FindLicenceFileButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.FindLicenceFileButton.Image = CType(resources.GetObject("FindLicenceFileButton.Image"), System.Drawing.Image)
		Me.FindLicenceFileButton.Location = New System.Drawing.Point(457, 245)
		Me.FindLicenceFileButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.FindLicenceFileButton.Name = "FindLicenceFileButton"
		Me.FindLicenceFileButton.Size = New System.Drawing.Size(27, 27)
		Me.FindLicenceFileButton.TabIndex = 7
		Me.FindLicenceFileButton.UseVisualStyleBackColor = True
		'
		'FromFilenameFld
		'
		Me.FromFilenameFld.Anchor = CType(((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.FromFilenameFld.Enabled = False
		Me.FromFilenameFld.Location = New System.Drawing.Point(40, 247)
		Me.FromFilenameFld.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.FromFilenameFld.Name = "FromFilenameFld"
		Me.FromFilenameFld.Size = New System.Drawing.Size(410, 23)
		Me.FromFilenameFld.TabIndex = 4
		'
		'FromFileRadioButton
		'
		Me.FromFileRadioButton.AutoSize = True
		Me.FromFileRadioButton.Location = New System.Drawing.Point(16, 220)
		Me.FromFileRadioButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.FromFileRadioButton.Name = "FromFileRadioButton"
		Me.FromFileRadioButton.Size = New System.Drawing.Size(112, 19)
		Me.FromFileRadioButton.TabIndex = 3
		Me.FromFileRadioButton.Text = "Import from &file:"
		Me.FromFileRadioButton.UseVisualStyleBackColor = True
		'
		'FreeTrialLabel
		'
		Me.FreeTrialLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.FreeTrialLabel.LinkArea = New System.Windows.Forms.LinkArea(98, 0)
		Me.FreeTrialLabel.Location = New System.Drawing.Point(40, 113)
		Me.FreeTrialLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.FreeTrialLabel.Name = "FreeTrialLabel"
		Me.FreeTrialLabel.Size = New System.Drawing.Size(411, 40)
		Me.FreeTrialLabel.TabIndex = 6
		Me.FreeTrialLabel.Text = "No activation code?  Existing customers click here to see your activation code."
		Me.FreeTrialLabel.UseCompatibleTextRendering = True
		'
		'Label3
		'
		Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label3.Location = New System.Drawing.Point(7, 10)
		Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(472, 46)
		Me.Label3.TabIndex = 4
		Me.Label3.Text = "A licence is required to use Little Green Button on this workstation. "
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(40, 189)
		Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(215, 15)
		Me.Label1.TabIndex = 3
		Me.Label1.Text = "This workstation will share their licence."
		'
		'ActivationCodeFld
		'
		Me.ActivationCodeFld.Anchor = CType(((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ActivationCodeFld.Enabled = False
		Me.ActivationCodeFld.Location = New System.Drawing.Point(40, 87)
		Me.ActivationCodeFld.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.ActivationCodeFld.Name = "ActivationCodeFld"
		Me.ActivationCodeFld.Size = New System.Drawing.Size(410, 23)
		Me.ActivationCodeFld.TabIndex = 1
		'
		'ShareExistingRadioButton
		'
		Me.ShareExistingRadioButton.AutoSize = True
		Me.ShareExistingRadioButton.Location = New System.Drawing.Point(16, 167)
		Me.ShareExistingRadioButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.ShareExistingRadioButton.Name = "ShareExistingRadioButton"
		Me.ShareExistingRadioButton.Size = New System.Drawing.Size(372, 19)
		Me.ShareExistingRadioButton.TabIndex = 2
		Me.ShareExistingRadioButton.Text = "There are &other Little Green Buttons already in use on my network."
		Me.ShareExistingRadioButton.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.ShareExistingRadioButton.UseVisualStyleBackColor = True
		'
		'EnterActivationCodeRadioButton
		'
		Me.EnterActivationCodeRadioButton.AutoSize = True
		Me.EnterActivationCodeRadioButton.Location = New System.Drawing.Point(16, 60)
		Me.EnterActivationCodeRadioButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.EnterActivationCodeRadioButton.Name = "EnterActivationCodeRadioButton"
		Me.EnterActivationCodeRadioButton.Size = New System.Drawing.Size(182, 19)
		Me.EnterActivationCodeRadioButton.TabIndex = 0
		Me.EnterActivationCodeRadioButton.Text = "I will enter an &activation code:"
		Me.EnterActivationCodeRadioButton.UseVisualStyleBackColor = True
		'
		'TabPage2
		'
		Me.TabPage2.Controls.Add(Me.RefreshButton)
		Me.TabPage2.Controls.Add(Me.ListView1)
		Me.TabPage2.Controls.Add(Me.Label2)
		Me.TabPage2.Location = New System.Drawing.Point(0, 0)
		Me.TabPage2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.TabPage2.Name = "TabPage2"
		Me.TabPage2.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.TabPage2.Size = New System.Drawing.Size(509, 345)
		Me.TabPage2.TabIndex = 1
		Me.TabPage2.Text = "TabPage2"
		Me.TabPage2.UseVisualStyleBackColor = True
		'
		'RefreshButton
		'
		Me.RefreshButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.RefreshButton.Image = CType(resources.GetObject("RefreshButton.Image"), System.Drawing.Image)
		Me.RefreshButton.Location = New System.Drawing.Point(18, 211)
		Me.RefreshButton.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.RefreshButton.Name = "RefreshButton"
		Me.RefreshButton.Size = New System.Drawing.Size(88, 28)
		Me.RefreshButton.TabIndex = 2
		Me.RefreshButton.Text = "Refresh"
		Me.RefreshButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
		Me.RefreshButton.UseVisualStyleBackColor = True
		'
		'ListView1
		'
		Me.ListView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.SiteIdColumnHeader, Me.SiteNameColumnHeader, Me.ExpiryDateColumnHeader})
		Me.ListView1.FullRowSelect = True
		Me.ListView1.Location = New System.Drawing.Point(18, 54)
		Me.ListView1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.ListView1.MultiSelect = False
		Me.ListView1.Name = "ListView1"
		Me.ListView1.Size = New System.Drawing.Size(476, 149)
		Me.ListView1.SmallImageList = Me.ImageList1
		Me.ListView1.TabIndex = 1
		Me.ListView1.UseCompatibleStateImageBehavior = False
		Me.ListView1.View = System.Windows.Forms.View.Details
		'
		'SiteIdColumnHeader
		'
		Me.SiteIdColumnHeader.Text = "Id"
		Me.SiteIdColumnHeader.Width = 80
		'
		'SiteNameColumnHeader
		'
		Me.SiteNameColumnHeader.Text = "Licensed To"
		Me.SiteNameColumnHeader.Width = 305
		'
		'ExpiryDateColumnHeader
		'
		Me.ExpiryDateColumnHeader.Text = "Expiry Date"
		Me.ExpiryDateColumnHeader.Width = 89
		'
		'Label2
		'
		Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.Location = New System.Drawing.Point(7, 10)
		Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(488, 40)
		Me.Label2.TabIndex = 0
		Me.Label2.Text = "Choose one of the licences that are active on your network:"
		'
		'TabPage3
		'
		Me.TabPage3.Controls.Add(Me.SiteNameField)
		Me.TabPage3.Controls.Add(Me.SiteIdField)
		Me.TabPage3.Controls.Add(Me.Label7)
		Me.TabPage3.Controls.Add(Me.ExpiryDateField)
		Me.TabPage3.Controls.Add(Me.Label5)
		Me.TabPage3.Controls.Add(Me.LinkLabel1)
		Me.TabPage3.Controls.Add(Me.Label6)
		Me.TabPage3.Controls.Add(Me.Label4)
		Me.TabPage3.Location = New System.Drawing.Point(0, 0)
		Me.TabPage3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.TabPage3.Name = "TabPage3"
		Me.TabPage3.Size = New System.Drawing.Size(509, 345)
		Me.TabPage3.TabIndex = 2
		Me.TabPage3.Text = "TabPage3"
		Me.TabPage3.UseVisualStyleBackColor = True
		'
		'SiteNameField
		'
		Me.SiteNameField.Anchor = CType(((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.SiteNameField.Location = New System.Drawing.Point(198, 74)
		Me.SiteNameField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.SiteNameField.Name = "SiteNameField"
		Me.SiteNameField.ReadOnly = True
		Me.SiteNameField.Size = New System.Drawing.Size(280, 23)
		Me.SiteNameField.TabIndex = 2
		'
		'SiteIdField
		'
		Me.SiteIdField.Location = New System.Drawing.Point(121, 74)
		Me.SiteIdField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.SiteIdField.Name = "SiteIdField"
		Me.SiteIdField.ReadOnly = True
		Me.SiteIdField.Size = New System.Drawing.Size(69, 23)
		Me.SiteIdField.TabIndex = 1
		'
		'Label7
		'
		Me.Label7.AutoSize = True
		Me.Label7.Location = New System.Drawing.Point(24, 77)
		Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label7.Name = "Label7"
		Me.Label7.Size = New System.Drawing.Size(29, 15)
		Me.Label7.TabIndex = 11
		Me.Label7.Text = "Site:"
		'
		'ExpiryDateField
		'
		Me.ExpiryDateField.Anchor = CType(((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ExpiryDateField.Location = New System.Drawing.Point(121, 104)
		Me.ExpiryDateField.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.ExpiryDateField.Name = "ExpiryDateField"
		Me.ExpiryDateField.ReadOnly = True
		Me.ExpiryDateField.Size = New System.Drawing.Size(358, 23)
		Me.ExpiryDateField.TabIndex = 3
		'
		'Label5
		'
		Me.Label5.AutoSize = True
		Me.Label5.Location = New System.Drawing.Point(24, 107)
		Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(69, 15)
		Me.Label5.TabIndex = 9
		Me.Label5.Text = "Expiry Date:"
		'
		'LinkLabel1
		'
		Me.LinkLabel1.AutoSize = True
		Me.LinkLabel1.Location = New System.Drawing.Point(24, 197)
		Me.LinkLabel1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.LinkLabel1.Name = "LinkLabel1"
		Me.LinkLabel1.Size = New System.Drawing.Size(193, 15)
		Me.LinkLabel1.TabIndex = 8
		Me.LinkLabel1.TabStop = True
		Me.LinkLabel1.Text = "Click here to see full licence details."
		'
		'Label6
		'
		Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label6.Location = New System.Drawing.Point(24, 38)
		Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(455, 39)
		Me.Label6.TabIndex = 4
		Me.Label6.Text = "Little Green Button can now be used on this workstation. "
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label4.Location = New System.Drawing.Point(7, 10)
		Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(59, 13)
		Me.Label4.TabIndex = 1
		Me.Label4.Text = "Complete"
		'
		'SelectLicenceForm
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(509, 345)
		Me.Controls.Add(Me.Panel1)
		Me.Controls.Add(Me.ExtendedTabControl1)
		Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(525, 383)
		Me.Name = "SelectLicenceForm"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Licence Wizard"
		Me.Panel1.ResumeLayout(False)
		Me.ExtendedTabControl1.ResumeLayout(False)
		Me.TabPage1.ResumeLayout(False)
		Me.TabPage1.PerformLayout()
		Me.TabPage2.ResumeLayout(False)
		Me.TabPage3.ResumeLayout(False)
		Me.TabPage3.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ExtendedTabControl1 As evtera.control.lib.Dotnetrix.Samples.VB.ExtendedTabControl
	Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
	Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
	Friend WithEvents NextButton As System.Windows.Forms.Button
	Friend WithEvents PreviousButton As System.Windows.Forms.Button
	Friend WithEvents CancelButton As System.Windows.Forms.Button
	Friend WithEvents FinishButton As System.Windows.Forms.Button
	Friend WithEvents ShareExistingRadioButton As System.Windows.Forms.RadioButton
	Friend WithEvents EnterActivationCodeRadioButton As System.Windows.Forms.RadioButton
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents ActivationCodeFld As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents RefreshButton As System.Windows.Forms.Button
	Friend WithEvents ListView1 As System.Windows.Forms.ListView
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
	Friend WithEvents ExpiryDateField As System.Windows.Forms.TextBox
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents SiteIdColumnHeader As System.Windows.Forms.ColumnHeader
	Friend WithEvents SiteNameColumnHeader As System.Windows.Forms.ColumnHeader
	Friend WithEvents ExpiryDateColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents SiteNameField As System.Windows.Forms.TextBox
    Friend WithEvents SiteIdField As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents FreeTrialLabel As System.Windows.Forms.LinkLabel
	Friend WithEvents FromFileRadioButton As System.Windows.Forms.RadioButton
	Friend WithEvents FromFilenameFld As System.Windows.Forms.TextBox
	Friend WithEvents FindLicenceFileButton As System.Windows.Forms.Button
	Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

End Class
