Imports System.ComponentModel
Imports evtera.lib

''' <summary>
''' Edits one serial emergency switch in place: its port, its location (or wherever this computer
''' is), its alert type and whether it is enabled. ReservedPorts are the ports of the switches
''' already listed.
''' </summary>
Public Class HardwareSwitchSettingsForm

    ''' <summary>
    ''' The switch is edited in place, but it is only written in OK_Button_Click after every check
    ''' passes, so a cancel leaves it unchanged.
    ''' </summary>
    Public Property Switch As evtera.lib.Configuration.hardware_switch
    ''' <summary>
    ''' Optional: without a host, the location list stays empty and a name must be typed.
    ''' </summary>
    Public Property Host As evtera.lib.Configuration.host
    Public Property ReservedPorts As String() = New String() {}

    Private Sub HardwareSwitchSettingsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Icon = evtera.control.lib.PublicResource.ralrobex
        ' OK later requires the typed port to be one of these names.
        PortnameField.Items.AddRange(IO.Ports.SerialPort.GetPortNames())
        PortnameField.Text = Switch.ConnectionParameters("port")
        If Host IsNot Nothing Then LocationNameField.Items.AddRange(Host.AtLocations.Keys.ToArray)
        ShadowConsoleField.Checked = Switch.ShadowsConsole
        ' A switch that shadows the console leaves the location box empty.
        If Not Switch.ShadowsConsole Then LocationNameField.Text = Switch.LocationName
        CustomAlertPicker.DisplayMember = NameOf(evtera.lib.Configuration.custom_alert.DisplayName)
        CustomAlertPicker.ValueMember = NameOf(evtera.lib.Configuration.custom_alert.Key)
        ' SelectedValue is set after DataSource, so the switch's key is matched against each
        ' alert's Key.
        CustomAlertPicker.DataSource = New BindingSource(evtera.lib.Configuration.site_settings.Fetch.customAlertsList.ArraySequencedForDisplay, Nothing)
        CustomAlertPicker.SelectedValue = Switch.CustomAlertKey
        EnabledField.Checked = Switch.Enabled
    End Sub

    Private Sub ShadowConsoleField_CheckedChanged(sender As Object, e As EventArgs) Handles ShadowConsoleField.CheckedChanged
        ' Runs whenever Checked changes, including when Load sets it, so the location box is
        ' disabled while the switch follows the console.
        LocationNameField.Enabled = Not ShadowConsoleField.Checked
    End Sub

    Private Sub PortnameField_Validating(sender As Object, e As CancelEventArgs) Handles PortnameField.Validating
        ' A blank port keeps focus in the field.
        e.Cancel = PortnameField.Text.Trim.Length = 0
        ErrorProvider1.SetError(PortnameField, If(e.Cancel, My.Resources.localisable.HardwareSwitchSettingsForm_PortnameField_ValueRequired, String.Empty))
    End Sub

    Private Sub LocationNameField_Validating(sender As Object, e As CancelEventArgs) Handles LocationNameField.Validating
        ' A location name is required only when the switch does not shadow the console.
        e.Cancel = Not ShadowConsoleField.Checked AndAlso Not LocationName.Valid(LocationNameField.Text)
        ErrorProvider1.SetError(LocationNameField, If(e.Cancel, String.Format(My.Resources.localisable.HardwareSwitchSettingsForm_ShortDescriptionRequired, String.Join(" ", evtera.lib.Misc.ReservedChars())), String.Empty))
    End Sub

    Private Sub CustomAlertPicker_Validating(sender As Object, e As CancelEventArgs) Handles CustomAlertPicker.Validating
        ' With no alerts listed the picker passes empty; once alerts exist, one must be selected.
        e.Cancel = CustomAlertPicker.Items.Count > 0 AndAlso CustomAlertPicker.SelectedValue Is Nothing
        ErrorProvider1.SetError(CustomAlertPicker, If(e.Cancel, My.Resources.localisable.HardwareSwitchSettingsForm_CustomAlertPicker_ValueRequired, String.Empty))
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' ValidateChildren runs every Validating handler above, and any cancelled one stops the
        ' OK.
        If Not ValidateChildren() Then Return
        Dim thePort = PortnameField.Text.Trim
        ' The switch's own port is among the reserved ones when it is being edited.
        If Not String.Equals(thePort, Switch.ConnectionParameters("port"), StringComparison.OrdinalIgnoreCase) AndAlso
           ReservedPorts.Contains(thePort, StringComparer.OrdinalIgnoreCase) Then
            MessageBox.Show(Me, String.Format(My.Resources.localisable.HardwareSwitchSettingsForm_PortnameInUse_Message_Text, thePort),
                            My.Resources.localisable.HardwareSwitchSettingsForm_PortnameInUse_Message_Caption,
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Items.Contains compares strings case-sensitively, so "com3" is refused even when "COM3"
        ' is listed, although the reserved-port check above ignores case.
        If Not PortnameField.Items.Contains(thePort) Then
            MessageBox.Show(Me, String.Format(My.Resources.localisable.HardwareSwitchSettingsForm_PortnameInvalid_Message_Text, thePort),
                            My.Resources.localisable.HardwareSwitchSettingsForm_PortnameInvalid_Message_Caption,
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Switch.ConnectionParameters("port") = thePort
        If ShadowConsoleField.Checked Then
            ' Shadowing replaces any location name; otherwise the trimmed name is stored.
            Switch.ShadowConsole()
        Else
            Switch.LocationName = LocationNameField.Text.Trim
        End If
        ' With nothing selected, the switch keeps its earlier alert key.
        If CustomAlertPicker.SelectedValue IsNot Nothing Then Switch.CustomAlertKey = CustomAlertPicker.SelectedValue
        Switch.Enabled = EnabledField.Checked
        ' Setting DialogResult closes the modal form; each earlier Return leaves it open for
        ' correction.
        DialogResult = DialogResult.OK
    End Sub

End Class
