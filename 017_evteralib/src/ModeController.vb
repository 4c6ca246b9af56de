''' <summary>
''' The stored classification never changes on its own. A JustTesting window that has run out is
''' reported as ForReal by the getters below.
''' </summary>
Public Class ModeController
    Private _classification As Misc.Classifications = Misc.Classifications.Unknown
    Private _testModeDuration As TimeSpan = New TimeSpan(0, 5, 0)
    Private _lastsUntil As Date?
    Public Property Classification As Misc.Classifications
        'if LastsUntil has elapsed  report as ForReal: Service::RefreshAndLoadSettings will change the classification
        'from JustTesting to ForReal independently
        Get
            ' A null _lastsUntil makes the comparison Nothing, which counts as False, so the
            ' stored value is returned.
            Return If(_classification = Misc.Classifications.JustTesting AndAlso _lastsUntil < Date.UtcNow, Misc.Classifications.ForReal, _classification)
        End Get
        Set
            _classification = Value
            If Value = Misc.Classifications.JustTesting Then
                ' The window starts when the value is set, and setting JustTesting again restarts
                ' it. With the default 5 minutes, a set at t is reported as ForReal once UtcNow
                ' passes t+5 min.
                _lastsUntil = Date.UtcNow.Add(_testModeDuration)
            Else
                _lastsUntil = Nothing
            End If
        End Set
    End Property
    Public Property TestModeDuration As System.TimeSpan
        Get
            Return _testModeDuration
        End Get
        Set(value As System.TimeSpan)
            ' Zero passes this check. A zero duration makes JustTesting read as ForReal as soon as
            ' the clock moves. A changed duration applies only to later sets, not to the window
            ' already running.
            If value.TotalMilliseconds < 0.0 Then
                Throw New ArgumentOutOfRangeException(NameOf(TestModeDuration), "Must be a positive TimeSpan, i.e. > 0")
            End If
            _testModeDuration = value
        End Set
    End Property
    ''' <summary>
    ''' Nulling-out if has elapsed covers during-and-after period between elapsing and RefreshAndLoadSettings
    ''' just in case that
    ''' has a delay between its operations (e.g. waiting for a lot of people to finish their emergencies) 
    ''' (in fact _lastsUntil must be also nulled-out, in RefreshAndLoadSettings, so its value is irrelevant to correct 
    ''' operation, but it is left in for readability)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LastsUntil As Date?
        Get
            ' JustTesting with no expiry stored still returns the null _lastsUntil.
            Return If(_classification = Misc.Classifications.JustTesting AndAlso _lastsUntil < Date.UtcNow, Nothing, _lastsUntil)
        End Get
    End Property
    Public ReadOnly Property IsForReal
        Get
            Return Classification = Misc.Classifications.ForReal
        End Get
    End Property
    Public ReadOnly Property IsJustTesting
        Get
            Return Classification = Misc.Classifications.JustTesting
        End Get
    End Property
    'ctor with Value Init - avoids inconsistency
    Public Sub New(classification As Misc.Classifications, lastsUntil As Date?)
        ' Unknown passes unchecked, and any lastsUntil given with it is stored.
        Select Case classification
            Case Misc.Classifications.ForReal
                If lastsUntil.HasValue Then Throw New ArgumentException("Can't set lastsUntil for ForReal")
            Case Misc.Classifications.JustTesting
                If lastsUntil Is Nothing Then Throw New ArgumentException("Must set lastsUntil for JustTesting")
        End Select
        _classification = classification
        _lastsUntil = lastsUntil
    End Sub
    Public Sub New(classification As Misc.Classifications)
        ' Goes through the property setter, so JustTesting gets an expiry from the default
        ' duration.
        Me.Classification = classification
    End Sub
    Public Sub New()
        '_classification = Misc.Classifications.Unknown by default
    End Sub
    Public Overrides Function ToString() As String
        ' The expiry shown is the UTC time in long time format, without the date.
        Return If(Classification = Misc.Classifications.JustTesting, $"{Misc.Classifications.JustTesting} until {_lastsUntil:T}", $"{Classification}")
    End Function
End Class
