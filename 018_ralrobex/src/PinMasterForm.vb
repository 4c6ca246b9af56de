' Shows whether the Joker read from file is pinned and until when, and turns the radio button the
' user picks into a pin duration exposed through ForDuration.
Imports evtera.lib

Public Class PinMasterForm

    ''' <summary>
    ''' Stays Nothing until a radio button raises CheckedChanged.
    ''' </summary>
    Private _forDuration As TimeSpan?

#Region "Properties"
    Public ReadOnly Property ForDuration As TimeSpan?
        Get
            Return _forDuration
        End Get
    End Property
#End Region

    Private Sub PopulateFields()
        Dim theJoker As Joker = Joker.FromFile
        If theJoker.InPlay Then
            ' An expiry later today shows only the time of day; any other expiry shows the full
            ' date and time.
            If (theJoker.Expiry.Date = DateTime.Today) Then
                StatusField.Text = String.Format("Pinned until {0}", theJoker.Expiry.TimeOfDay)
            Else
                StatusField.Text = String.Format("Pinned until {0}", theJoker.Expiry)
            End If
        Else
            StatusField.Text = "Unpinned"
        End If
    End Sub

    Private Sub PinMasterForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '' the form icon
        Me.Icon() = Me.Owner.Icon()
        PopulateFields()
    End Sub

    Private Sub UnPin_RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles UnPin_RadioButton.CheckedChanged, Pin10_RadioButton.CheckedChanged, RadioButton3.CheckedChanged, RadioButton4.CheckedChanged
        Dim cb As RadioButton = DirectCast(sender, RadioButton)
        ' Tag must hold integer text: a Tag of "10" gives a ten-minute TimeSpan, while non-numeric
        ' text makes Parse throw.
        Dim minutes As Integer = Integer.Parse(cb.Tag)
        _forDuration = TimeSpan.FromMinutes(minutes)
    End Sub

End Class
