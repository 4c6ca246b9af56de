''' <summary>Container for arguments for <see cref="IRCBridge.IRCBridgeCountChanged"/></summary>
Public Class IRCBridgeCountChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The values are stored as given with no range check, so negative counts are accepted.
    ''' </summary>
    Private _windowsStations As Integer
    Private _mobileStations As Integer


    ''' <summary>Number of Windows stations</summary>
    ''' <remarks>This has to match <see cref="IRCBridge.VirtualStationCountW"/></remarks>
    Public Property WindowsStations() As Integer
        Get
            Return _windowsStations
        End Get
        Set(ByVal value As Integer)
            _windowsStations = value
        End Set
    End Property


    ''' <summary>Number of mobile phone stations</summary>
    ''' <remarks>This has to match <see cref="IRCBridge.VirtualStationCountM"/></remarks>
    Public Property MobileStations() As Integer
        Get
            Return _mobileStations
        End Get
        Set(ByVal value As Integer)
            _mobileStations = value
        End Set
    End Property


    ''' <param name="WindowsStations">Number of Windows stations</param>
    ''' <param name="MobileStations">Number of mobile phone stations</param>
    Public Sub New(ByVal WindowsStations As Integer, ByVal MobileStations As Integer)
        ' The properties stay writable after construction, so a handler can change the counts it
        ' receives.
        _windowsStations = WindowsStations
        _mobileStations = MobileStations
    End Sub
End Class
