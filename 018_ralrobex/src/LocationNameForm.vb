' Runs a dialog that asks for a location name and keeps focus in the name box until the text
' passes the library's validity check. An error icon explains the rule and lists the reserved
' characters. OK and Cancel set the dialog result and close.
Option Strict On
Option Explicit On

Public Class LocationNameForm

    Private ReadOnly Property IsValid As Boolean
        Get
            ' The localized unknown-location label is passed as a name to reject, so it cannot be
            ' chosen as a real name.
            Return evtera.lib.LocationName.Valid(NameField.Text, New String() {My.Resources.localisable.ChooseLocationForm_UnknownLocation})
        End Get
    End Property

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles OK_Button.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles Cancel_Button.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub LocationNameForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load

        Me.NameField.Select()

    End Sub

    Private Sub NameField_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles NameField.Validated

        ' Validated fires only when Validating was not cancelled, so this clears any earlier
        ' error.
        Me.ErrorProvider1.SetError(Me.NameField, String.Empty)

    End Sub

    Private Sub NameField_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel. _
        CancelEventArgs) Handles NameField.Validating

        If Me.IsValid = False Then
            ' Cancelling keeps focus in the box, and selecting its text lets the user retype at
            ' once.
            e.Cancel = True
            Me.NameField.SelectAll()
            Me.ErrorProvider1.SetError(Me.NameField, String.Format(My.Resources.localisable.ChooseLocationForm_ShortDescriptionRequired,
             String.Join(" ", evtera.lib.Misc.ReservedChars())))
            Exit Sub
        End If

    End Sub

End Class
