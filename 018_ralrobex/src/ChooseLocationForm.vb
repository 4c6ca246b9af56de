''' <summary>
''' The Switch location dialog: a ChooseLocationControl with OK and Cancel, allowed what the host
''' grants users.
''' </summary>
Public Class ChooseLocationForm
    Inherits Form

    Friend WithEvents ChooseLocationControl1 As New ChooseLocationControl With {.Dock = DockStyle.Top}
    ''' <summary>
    ''' Its DialogResult closes the form on click, and FormClosing then decides whether the close
    ''' goes ahead.
    ''' </summary>
    Private WithEvents OK_Button As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    ''' <summary>
    ''' CausesValidation is False, so Cancel can close the dialog while a field of the control is
    ''' failing validation.
    ''' </summary>
    Private ReadOnly Cancel_Button As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .CausesValidation = False, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}

    ''' <summary>
    ''' Load and FormClosing use Host without a Nothing check, so it must be set before the form is
    ''' shown.
    ''' </summary>
    Public Property Host As evtera.lib.Configuration.host

    Public Property LocationName As String
        Get
            ' The getter trims the name, but the setter passes the value to the control unchanged.
            Return ChooseLocationControl1.LocationName.Trim
        End Get
        Set(value As String)
            ChooseLocationControl1.LocationName = value
        End Set
    End Property

    Public Sub New()
        Text = "Switch Location"
        ClientSize = New Drawing.Size(490, 325)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        OK_Button.Location = New Drawing.Point(320, 292)
        Cancel_Button.Location = New Drawing.Point(405, 292)
        Controls.AddRange(New Control() {ChooseLocationControl1, OK_Button, Cancel_Button})
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
    End Sub

    Private Sub ChooseLocationForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Icon = evtera.control.lib.PublicResource.ralrobex
        With ChooseLocationControl1
            ' Only the don't-ask-again checkbox is shown; the short description label is hidden.
            .Appearance = ChooseLocationControl.Options.ShowDontAskAgainField
            ' The checkbox starts checked exactly when the host is Fixed, and FormClosing writes
            ' its state back as Fixed or Movable.
            .DontAskAgain = (Host.Portability = evtera.lib.Misc.PortabilityModes.Fixed)
            .Permissions = Host.LocationNameUserPermissions
            Dim theHistory = New evtera.data.Schema.locationHistoryItemDataTable
            ' The history is built from this host's name together with the site and station
            ' settings.
            theHistory.Populate(Host.Name, evtera.lib.Configuration.site_settings.Fetch, evtera.lib.Configuration.station_settings.Fetch)
            .History = theHistory
        End With
    End Sub

    Private Sub ChooseLocationForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only an OK close is checked and saved; Cancel or any other close simply ends the dialog.
        If DialogResult <> DialogResult.OK Then Return
        If Not ChooseLocationControl1.IsValid Then
            ' The message lists the reserved characters separated by spaces.
            MessageBox.Show(Me, String.Format(My.Resources.localisable.ChooseLocationForm_FormClosing_ShortDescriptionRequired_Message_Text, String.Join(" ", evtera.lib.Misc.ReservedChars())),
                            My.Resources.localisable.ChooseLocationForm_FormClosing_ShortDescriptionRequired_Message_Caption,
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Cancelling the close keeps the dialog open with the user's choices intact.
            e.Cancel = True
        ElseIf Host.LocationNameUserPermissions = evtera.lib.Misc.LocationNamePermissions.None AndAlso Not ChooseLocationControl1.DontAskAgain Then
            ' Users who may not change the location would be asked for it at every start.
            MessageBox.Show(Me, My.Resources.localisable.ChooseLocationForm_InvalidCombinationOfSettings_Text,
                            My.Resources.localisable.ChooseLocationForm_InvalidCombinationOfSettings_Caption,
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            e.Cancel = True
        Else
            ' Both the portability and the history go into the station settings before Persist
            ' writes them, so Persist has to come last.
            Host.Portability = If(ChooseLocationControl1.DontAskAgain, evtera.lib.Misc.PortabilityModes.Fixed, evtera.lib.Misc.PortabilityModes.Movable)
            Dim theStationSettings = evtera.lib.Configuration.station_settings.Fetch
            ChooseLocationControl1.History.Persist(theStationSettings, Host.Name)
            theStationSettings.HostUpdated(Host)
            theStationSettings.Persist()
        End If
    End Sub

End Class
