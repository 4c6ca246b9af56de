''' <summary>
''' The About box: the program, its version, this station's location and the alert type the
''' button raises (or that the location only receives alerts).
''' </summary>
Public Class AboutForm
    Inherits Form

    ''' <summary>
    ''' Positions and sizes are fixed pixels that fit the 402 by 165 ClientSize set in New: the
    ''' picture on the left, the details beside it and OK below.
    ''' </summary>
    Private ReadOnly Picture As New PictureBox With {.Location = New Drawing.Point(12, 12), .Size = New Drawing.Size(64, 64), .SizeMode = PictureBoxSizeMode.Zoom}
    ''' <summary>
    ''' Friend, so other code in this program can change the text after construction.
    ''' </summary>
    Friend ReadOnly DetailsLabel As New Label With {.Location = New Drawing.Point(90, 12), .Size = New Drawing.Size(300, 110)}
    Private ReadOnly OK_Button As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Drawing.Point(315, 130)}

    Public Sub New(locationName As String, alertType As evtera.lib.Configuration.custom_alert)
        ' Name and version come from the assembly that holds AboutForm.
        Dim theProgram = GetType(AboutForm).Assembly.GetName
        Text = "About " & theProgram.Name
        ClientSize = New Drawing.Size(402, 165)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Picture.Image = My.Resources.nonlocalisable.aboutboxicon
        ' With no alert type, the label says the location only receives alerts.
        Dim alertText = If(alertType Is Nothing, My.Resources.localisable.AboutForm_AlertTypeLabel_ReceiveOnly, alertType.DisplayName)
        DetailsLabel.Text = String.Format("{0}{1}Version {2}{1}{1}Location: {3}{1}Alert type: {4}", theProgram.Name, vbCrLf, theProgram.Version, locationName, alertText)
        Controls.AddRange(New Control() {Picture, DetailsLabel, OK_Button})
        ' Since OK_Button has DialogResult OK, clicking it or pressing Enter closes a form shown
        ' with ShowDialog.
        AcceptButton = OK_Button
    End Sub

End Class
