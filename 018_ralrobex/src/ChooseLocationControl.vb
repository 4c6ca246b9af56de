Imports System.ComponentModel
Imports evtera.lib

''' <summary>
''' Picks this station's location from its history, or a new or renamed one (LocationNameForm),
''' with the location's telephone number and position, as far as Permissions allow.
''' </summary>
Public Class ChooseLocationControl

    ''' <summary>
    ''' The flags combine with Or, and the Appearance setter tests each bit on its own, so None
    ''' hides both the short description label and the don't-ask-again checkbox.
    ''' </summary>
    <Flags()> Public Enum Options
        None = 0
        ShowShortDescriptionLabel = 1
        ShowDontAskAgainField = 2
    End Enum

    ''' <summary>
    ''' TelephoneField_Validating refuses trimmed text longer than this, so a 33-character number is
    ''' rejected before its characters are checked.
    ''' </summary>
    Private Const MAX_TELEPHONE_LENGTH As Integer = 32
    Private _history As evtera.data.Schema.locationHistoryItemDataTable
    Private _permissions As evtera.lib.Misc.LocationNamePermissions
    ''' <summary>
    ''' Only the Appearance setter changes the label's and checkbox's Visible, so this default does
    ''' not by itself show them; they keep their designer visibility until Appearance is assigned.
    ''' </summary>
    Private _appearance As Options = Options.ShowShortDescriptionLabel Or Options.ShowDontAskAgainField

    ''' <summary>
    ''' Raised from NameField_TextChanged after ShowDetails, so it follows every name change:
    ''' typing, a history pick, a new or renamed location, or the LocationName setter.
    ''' </summary>
    Public Event LocationNameChanged(sender As Object, e As EventArgs)

    Public Property Appearance As Options
        Get
            Return _appearance
        End Get
        Set(value As Options)
            _appearance = value
            ' Example: value = ShowDontAskAgainField (2) gives 2 And 1 = 0, hiding the label, and
            ' 2 And 2 = 2, showing the checkbox.
            ShortDescriptionLabel.Visible = (value And Options.ShowShortDescriptionLabel) <> 0
            DontAskAgainField.Visible = (value And Options.ShowDontAskAgainField) <> 0
        End Set
    End Property

    Public Property ShortDescription As String
        Get
            Return ShortDescriptionLabel.Text
        End Get
        Set(value As String)
            ShortDescriptionLabel.Text = value
        End Set
    End Property

    Public Property DontAskAgain As Boolean
        Get
            Return DontAskAgainField.Checked
        End Get
        Set(value As Boolean)
            DontAskAgainField.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the designer and never serialised; assigning a table refills HistoryList, and
    ''' Nothing leaves the list empty.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property History As evtera.data.Schema.locationHistoryItemDataTable
        Get
            Return _history
        End Get
        Set(value As evtera.data.Schema.locationHistoryItemDataTable)
            _history = value
            FillHistoryList()
        End Set
    End Property

    Public Property LocationName As String
        Get
            Return NameField.Text
        End Get
        Set(value As String)
            NameField.Text = value
        End Set
    End Property

    ''' <summary>
    ''' SelectFromList lets the user pick from the history; ModifyList lets them type, add and
    ''' rename locations and change a location's telephone number and position.
    ''' </summary>
    Public Property Permissions As evtera.lib.Misc.LocationNamePermissions
        Get
            Return _permissions
        End Get
        Set(value As evtera.lib.Misc.LocationNamePermissions)
            _permissions = value
            ' ModifyList governs every editing control together, while SelectFromList governs only
            ' the history list, so a user may pick from history yet be unable to type or change
            ' details.
            Dim mayModify = (value And evtera.lib.Misc.LocationNamePermissions.ModifyList) <> 0
            HistoryList.Enabled = (value And evtera.lib.Misc.LocationNamePermissions.SelectFromList) <> 0
            NameField.ReadOnly = Not mayModify
            NewLocationButton.Enabled = mayModify
            RenameLocationButton.Enabled = mayModify
            TelephoneField.ReadOnly = Not mayModify
            LatitudeField.ReadOnly = Not mayModify
            LongitudeField.ReadOnly = Not mayModify
            ' ShowDetails reads NameField.ReadOnly to choose between the localised "unknown" text
            ' and an empty field, so it has to run after ReadOnly is set above.
            ShowDetails()
        End Set
    End Property

    Public ReadOnly Property IsValid As Boolean
        Get
            ' CurrentRow depends on this check, so no history row is ever created for a name that
            ' fails it.
            Return evtera.lib.LocationName.Valid(NameField.Text, New String() {My.Resources.localisable.ChooseLocationForm_UnknownLocation})
        End Get
    End Property

    ''' <summary>
    ''' Keeps only the row whose name matches the current name according to LocationName.AreSame;
    ''' every other row is deleted. With no table this does nothing.
    ''' </summary>
    Public Sub ClearLocationHistory()
        If _history Is Nothing Then Return
        ' Select() returns an array of the rows, so deleting rows inside the loop does not disturb
        ' the enumeration.
        For Each aRow In _history.Select().Cast(Of evtera.data.Schema.locationHistoryItemRow)()
            If Not evtera.lib.LocationName.AreSame(aRow.name, NameField.Text) Then aRow.Delete()
        Next
        ' AcceptChanges makes the deletions final, so the rows leave the table instead of
        ' remaining marked Deleted.
        _history.AcceptChanges()
        FillHistoryList()
    End Sub

    Private Sub FillHistoryList()
        ' Cleared first, so repeated calls rebuild the list rather than add duplicates; items
        ' follow the table's row order.
        HistoryList.Items.Clear()
        If _history Is Nothing Then Return
        For Each aRow In _history.Select().Cast(Of evtera.data.Schema.locationHistoryItemRow)()
            HistoryList.Items.Add(aRow.name)
        Next
    End Sub

    ''' <summary>
    ''' The history row of the chosen location, added when the location is new.
    ''' </summary>
    Private Function CurrentRow() As evtera.data.Schema.locationHistoryItemRow
        ' Returns Nothing when there is no table or when the name is invalid. The lookup key is
        ' the trimmed text, so " Ward 3 " finds or creates the row "Ward 3".
        If _history Is Nothing OrElse Not IsValid Then Return Nothing
        Dim theRow = _history.FindByname(NameField.Text.Trim)
        If theRow Is Nothing Then
            theRow = CType(_history.NewRow, evtera.data.Schema.locationHistoryItemRow)
            theRow.name = NameField.Text.Trim
            theRow.lastseen = Date.Now
            _history.Rows.Add(theRow)
            ' The new name is appended directly to HistoryList instead of refilling it, which
            ' keeps the list's current selection.
            HistoryList.Items.Add(theRow.name)
        End If
        Return theRow
    End Function

    Private Sub ShowDetails()
        ' With no row, or with null columns, an editable control shows empty fields for the user
        ' to fill in, and a read-only control shows the "unknown" texts.
        Dim theRow = If(_history Is Nothing, Nothing, _history.FindByname(NameField.Text.Trim))
        Dim unknownText = NameField.ReadOnly
        If theRow Is Nothing OrElse theRow.IstelephonenumberNull Then
            TelephoneField.Text = If(unknownText, My.Resources.localisable.ChooseLocationControl_TelephoneNumber_Unknown_Text, String.Empty)
        Else
            TelephoneField.Text = theRow.telephonenumber
        End If
        If theRow Is Nothing OrElse theRow.IspositionlatitudeNull OrElse theRow.IspositionlongitudeNull Then
            LatitudeField.Text = If(unknownText, My.Resources.localisable.ChooseLocationControl_Position_Unknown_Text, String.Empty)
            ' Only the latitude box carries the "unknown position" text, so longitude is emptied.
            LongitudeField.Text = String.Empty
        Else
            ' Formatted in the current culture, the same culture PositionField_Validating parses
            ' with.
            LatitudeField.Text = theRow.positionlatitude.ToString(Globalization.CultureInfo.CurrentCulture)
            LongitudeField.Text = theRow.positionlongitude.ToString(Globalization.CultureInfo.CurrentCulture)
        End If
    End Sub

    Private Function AskForName(windowText As String, startingName As String) As String
        Using theForm As New LocationNameForm
            theForm.Text = windowText
            theForm.NameField.Text = startingName
            ' A cancelled dialog returns Nothing. An OK gives trimmed text, which may be empty;
            ' CurrentRow then rejects it through IsValid.
            If theForm.ShowDialog(Me) <> DialogResult.OK Then Return Nothing
            Return theForm.NameField.Text.Trim
        End Using
    End Function

    Private Sub ChooseLocationControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The checkbox wording depends on whether the session is a remote desktop session or the
        ' console.
        If SystemInformation.TerminalServerSession Then
            DontAskAgainField.Text = My.Resources.localisable.ChooseLocationControl_DontAskAgainRDP_Text
        Else
            DontAskAgainField.Text = My.Resources.localisable.ChooseLocationControl_DontAskAgainConsole_Text
        End If
        ToolTip1.SetToolTip(TelephoneField, My.Resources.localisable.ChooseLocationControl_TelephoneField_Watermark)
        ToolTip1.SetToolTip(LatitudeField, My.Resources.localisable.ChooseLocationControl_LatitudeField_Watermark)
        ToolTip1.SetToolTip(LongitudeField, My.Resources.localisable.ChooseLocationControl_LongitudeField_Watermark)
        ' Fills the detail fields for any name that was set before the control loaded.
        ShowDetails()
    End Sub

    Private Sub NameField_TextChanged(sender As Object, e As EventArgs) Handles NameField.TextChanged
        ShowDetails()
        RaiseEvent LocationNameChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub HistoryList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles HistoryList.SelectedIndexChanged
        ' Assigning the text raises NameField_TextChanged, which refreshes the details and raises
        ' LocationNameChanged.
        If HistoryList.SelectedItem IsNot Nothing Then NameField.Text = HistoryList.SelectedItem
    End Sub

    Private Sub NewLocationButton_Click(sender As Object, e As EventArgs) Handles NewLocationButton.Click
        Dim newName = AskForName(My.Resources.localisable.ChooseLocationControl_NewLocationWindow_Text, String.Empty)
        If newName Is Nothing Then Return
        NameField.Text = newName
        ' Adds a row only for a valid name that is not already in history; an existing name is
        ' simply selected.
        CurrentRow()
    End Sub

    Private Sub RenameLocationButton_Click(sender As Object, e As EventArgs) Handles RenameLocationButton.Click
        ' Needs a row to rename, so CurrentRow first adds the typed name to history if it is valid
        ' and new.
        Dim theRow = CurrentRow()
        If theRow Is Nothing Then Return
        Dim newName = AskForName(My.Resources.localisable.ChooseLocationControl_RenameLocationWindow_Text, theRow.name)
        ' A cancel leaves everything unchanged. So does a name already in history, including the
        ' row's own unchanged name, which FindByname finds.
        If newName Is Nothing OrElse _history.FindByname(newName) IsNot Nothing Then Return
        theRow.name = newName
        ' The list is refilled to show the new name. NameField is set afterwards, so ShowDetails
        ' looks up the renamed row.
        FillHistoryList()
        NameField.Text = newName
    End Sub

    Private Sub TelephoneField_Validating(sender As Object, e As CancelEventArgs) Handles TelephoneField.Validating
        If TelephoneField.ReadOnly Then Return
        Dim theText = TelephoneField.Text.Trim
        Dim theError = String.Empty
        If theText.Length > MAX_TELEPHONE_LENGTH Then
            theError = My.Resources.localisable.ChooseLocationControl_TelephoneField_TooLong
        ElseIf theText.Any(Function(c) Not (Char.IsDigit(c) OrElse " +-()./x".Contains(c))) Then
            theError = My.Resources.localisable.ChooseLocationControl_TelephoneField_ValidationError
        End If
        ' Cancelling keeps focus in the field until the error is fixed; an empty error string
        ' clears the ErrorProvider icon.
        e.Cancel = theError.Length > 0
        ErrorProvider1.SetError(TelephoneField, theError)
    End Sub

    Private Sub TelephoneField_Validated(sender As Object, e As EventArgs) Handles TelephoneField.Validated
        ' Validated runs only after Validating passed. Saving a number for a name not yet in
        ' history creates its row through CurrentRow.
        Dim theRow = If(TelephoneField.ReadOnly, Nothing, CurrentRow())
        If theRow Is Nothing Then Return
        If TelephoneField.Text.Trim.Length = 0 Then
            ' A blank entry stores DBNull, so IstelephonenumberNull becomes True and ShowDetails
            ' shows the placeholder or an empty field.
            theRow("telephonenumber") = DBNull.Value
        Else
            theRow.telephonenumber = TelephoneField.Text.Trim
        End If
    End Sub

    Private Sub PositionField_Validating(sender As Object, e As CancelEventArgs) Handles LatitudeField.Validating, LongitudeField.Validating
        ' Both position fields share one ReadOnly state, set by Permissions, so the latitude field
        ' stands for both.
        If LatitudeField.ReadOnly Then Return
        Dim theField = CType(sender, TextBox)
        Dim theValue As Double
        ' Example: -91 fails as a latitude (limit 90) but passes as a longitude (limit 180).
        Dim limit = If(theField Is LatitudeField, 90, 180)
        ' A blank field is accepted, so a position can be cleared.
        Dim ok = theField.Text.Trim.Length = 0 OrElse
            (Double.TryParse(theField.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, theValue) AndAlso Math.Abs(theValue) <= limit)
        e.Cancel = Not ok
        ErrorProvider1.SetError(theField, If(ok, String.Empty, My.Resources.localisable.ChooseLocationControl_PositionField_FormatError))
    End Sub

    Private Sub PositionField_Validated(sender As Object, e As EventArgs) Handles LatitudeField.Validated, LongitudeField.Validated
        Dim theRow = If(LatitudeField.ReadOnly, Nothing, CurrentRow())
        If theRow Is Nothing Then Return
        Dim latitude, longitude As Double
        ' The row's position changes only when both fields parse, and srid is then recorded as
        ' GPS. Two blanks clear both columns; one filled field with one blank leaves the row as it
        ' was.
        If Double.TryParse(LatitudeField.Text, latitude) AndAlso Double.TryParse(LongitudeField.Text, longitude) Then
            theRow.positionlatitude = latitude
            theRow.positionlongitude = longitude
            theRow.srid = SpatialReferenceId.GPS.ToString
        ElseIf LatitudeField.Text.Trim.Length = 0 AndAlso LongitudeField.Text.Trim.Length = 0 Then
            theRow("positionlatitude") = DBNull.Value
            theRow("positionlongitude") = DBNull.Value
        End If
    End Sub

End Class
