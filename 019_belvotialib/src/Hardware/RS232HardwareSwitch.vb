' Opens a serial port with RTS enabled and treats the CTS line as the switch: CTS held means Down,
' otherwise Up. Changes arrive through PinChanged, or on Mono through a 50 ms poll. Both paths
' call SwitchDown or SwitchUp, which ignore repeats, raise SwitchPositionChanged, then let
' CheckForPress raise SwitchPressed directly or through the filter, subject to a lockout after
' each press. An IO error while reading CTS closes the port and raises NonOpDetected, after which
' neither path reports anything.
Imports System.Collections.Specialized
Imports System.IO.Ports
Imports obrenix.lib

Namespace Hardware
    Public Class RS232HardwareSwitch
        Implements IDisposable, IHardwareSwitch

        Private _myTraceSource As New System.Diagnostics.TraceSource(Me.GetType.Namespace)
        Private _port As ExtSerialPort
        Private _portName As String
        ''' <summary>
        ''' Presses are suppressed until this local time. RaiseSwitchPressedEvent sets it after each
        ''' SwitchPressed.
        ''' </summary>
        Private _disabledUntil As DateTime
        Private _locationName As String
        Private _shadowsConsole As Boolean
        Private _position As IHardwareSwitch.Positions
        Private _filter As IHardwareSwitchFilter
        Private _disabledPeriodBetweenPresses As TimeSpan
        Private _customAlertKey As String
        Private disposedValue As Boolean = False
        ''' <summary>Mono never raises SerialPort.PinChanged: there CTS is polled instead, and a
        ''' change acts as PinChanged would.</summary>
        Private _ctsPoll As Threading.Timer
        ''' <summary>
        ''' The last CTS state seen by PollCts. It is Nothing until the first poll, so the first
        ''' reading only sets a baseline and raises nothing.
        ''' </summary>
        Private _lastCts As Boolean?

        Public Event SwitchPositionChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IHardwareSwitch.SwitchPositionChanged
        Public Event SwitchPressed(ByVal sender As Object, ByVal e As EventArgs) Implements IHardwareSwitch.SwitchPressed
        Public Event NonOpDetected(ByVal sender As Object, ByVal e As EventArgs) Implements IHardwareSwitch.NonOpDetected

        Public Property LocationName() As String Implements IHardwareSwitch.LocationName
            Get
                Return _locationName
            End Get
            Set(ByVal value As String)
                _locationName = value
            End Set
        End Property

        Public Property ShadowsConsole() As Boolean Implements IHardwareSwitch.ShadowsConsole
            Get
                Return _shadowsConsole
            End Get
            Set(ByVal value As Boolean)
                _shadowsConsole = value
            End Set
        End Property

        Public ReadOnly Property Position() As IHardwareSwitch.Positions Implements IHardwareSwitch.Position
            Get
                Return _position
            End Get
        End Property

        Public Property Filter() As IHardwareSwitchFilter Implements IHardwareSwitch.Filter
            Set(ByVal value As IHardwareSwitchFilter)
                ' Subscribing routes the filter's PressDetected through RaiseSwitchPressedEvent,
                ' so the lockout applies to filtered presses too. Setting Nothing makes
                ' CheckForPress report each Down directly.
                _filter = value
                If _filter IsNot Nothing Then
                    AddHandler _filter.PressDetected, AddressOf Filter_PressDetected
                End If
            End Set
            Get
                Return _filter
            End Get
        End Property

        Public Property DisabledPeriodBetweenPresses() As TimeSpan Implements IHardwareSwitch.DisabledPeriodBetweenPresses
            Set(ByVal value As TimeSpan)
                ' Zero turns the lockout off; any negative span, such as -1 ms, is rejected.
                If value.TotalMilliseconds < 0 Then
                    Throw New ArgumentOutOfRangeException("DisabledPeriodBetweenPresses", "Value >=0 required")
                Else
                    _disabledPeriodBetweenPresses = value
                End If
            End Set
            Get
                Return _disabledPeriodBetweenPresses
            End Get
        End Property

        Public Property CustomAlertKey() As String Implements IHardwareSwitch.CustomAlertKey
            Get
                Return _customAlertKey
            End Get
            Set(ByVal value As String)
                _customAlertKey = value
            End Set
        End Property

        Private Sub Filter_PressDetected(ByVal sender As Object, ByVal e As EventArgs)
            RaiseSwitchPressedEvent()
        End Sub

        Private Sub PinChanged(ByVal sender As Object, ByVal e As SerialPinChangedEventArgs)
            Try
                _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "HardwareSwitch.PinChanged: EventType={0}", e.EventType)
                ' An event arriving after NonOp or Dispose closed the port is dropped here.
                If _port Is Nothing Then
                    Return
                End If
                ' Only CTS carries the switch state; other pin events are ignored.
                If e.EventType <> SerialPinChange.CtsChanged Then
                    Return
                End If

                Dim CTSHolding As Boolean
                Try
                    CTSHolding = _port.CtsHolding
                Catch exIO As IO.IOException
                    NonOp(exIO)
                    Return
                End Try

                _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "HardwareSwitch.PinChanged: CTSHolding={0}", CTSHolding)
                If CTSHolding Then
                    SwitchDown()
                Else
                    SwitchUp()
                End If
            Catch ex As Exception
                ' Exceptions from this handler and from the events it raises end here and are only
                ' traced.
                _myTraceSource.TraceEvent(TraceEventType.Error, 0, "HardwareSwitch.PinChanged: {0}", ex)
            End Try
        End Sub

        Public Shared Function From(ByVal parameters As StringDictionary) As RS232HardwareSwitch
            If parameters Is Nothing Then
                Throw New ArgumentNullException("parameters")
            End If
            ' StringDictionary keys are case-insensitive, so "Port" also matches; a missing key
            ' gives Nothing.
            Dim portname As String = parameters.Item("port")
            If portname Is Nothing Then
                Throw New ArgumentException("port setting missing from connectionParams")
            End If
            Return New RS232HardwareSwitch(portname)
        End Function

        Private Sub New(ByVal portName As String)
            ' Both Nothing and an empty name are rejected with ArgumentNullException.
            If String.IsNullOrEmpty(portName) Then
                Throw New ArgumentNullException("portName")
            End If

            _portName = portName
            _port = New ExtSerialPort(portName)
            ' The handler and RTS are set before Open, so both apply from the moment the port
            ' opens.
            AddHandler _port.PinChanged, AddressOf PinChanged
            _port.RtsEnable = True
            Try
                _port.Open()
            Catch exAny As Exception
                ' A failed Open still unhooks the handler and disposes the port before the
                ' exception reaches From's caller.
                Close()
                Throw
            End Try
            ' Only on Mono is CTS polled, every 50 ms after a 50 ms first delay; elsewhere
            ' PinChanged alone drives the state.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then _ctsPoll = New Threading.Timer(AddressOf PollCts, Nothing, 50, 50)
        End Sub

        Private Sub PollCts(ByVal state As Object)
            ' Locking the timer object keeps overlapping callbacks from interleaving their reads
            ' and writes of _lastCts.
            SyncLock _ctsPoll
                ' Reading _port once means Close cannot set it to Nothing between the check and
                ' the read.
                Dim port As ExtSerialPort = _port
                If port Is Nothing Then Return
                Try
                    Dim cts As Boolean = port.CtsHolding
                    ' For example, readings False, False, True give one SwitchDown on the third
                    ' tick; the first tick only stores False.
                    Dim changed As Boolean = _lastCts.HasValue AndAlso _lastCts.Value <> cts
                    _lastCts = cts
                    If Not changed Then Return
                    If cts Then SwitchDown() Else SwitchUp()
                Catch exIO As IO.IOException
                    NonOp(exIO)
                End Try
            End SyncLock
        End Sub

        Private Sub Close()
            If _ctsPoll IsNot Nothing Then _ctsPoll.Dispose()
            ' Close can run from a failed Open, from NonOp and from Dispose; once _port is Nothing
            ' it returns here.
            If _port Is Nothing Then Return
            RemoveHandler _port.PinChanged, AddressOf PinChanged
            _port.Dispose()
            _port = Nothing
        End Sub

        Private Sub NonOp(ByVal ex As Exception)
            _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "HardwareSwitch.NonOp: Caused by exception {0}", ex)
            Close()
            ' The event is raised after Close, so handlers see a switch that reports no further
            ' changes.
            RaiseEvent NonOpDetected(Me, EventArgs.Empty)
        End Sub

        Private Sub RaiseSwitchPressedEvent()
            RaiseEvent SwitchPressed(Me, EventArgs.Empty)
            ' RaiseEvent runs handlers synchronously, so the lockout is measured from when they
            ' return: with a 2 s period, a press at t=0 blocks presses until about t=2 s plus
            ' handler time.
            _disabledUntil = Now.Add(_disabledPeriodBetweenPresses)
        End Sub

        Private Sub CheckForPress()
            ' While locked out, changes are not even passed to the filter, so a multi-press filter
            ' does not count them.
            If Now < _disabledUntil Then
                Return
            End If
            If Filter Is Nothing Then
                ' Without a filter only the Up-to-Down transition is a press; releasing raises
                ' nothing.
                If Position = IHardwareSwitch.Positions.Down Then
                    RaiseSwitchPressedEvent()
                End If
            Else
                ' A filter sees each change that passes the lockout, Up and Down alike, and
                ' decides itself when to raise PressDetected.
                _filter.PositionHasChanged(_position)
            End If
        End Sub

        Private Sub SwitchDown()
            'This is the ONLY place that alters position to down
            If _position = IHardwareSwitch.Positions.Down Then
                Return
            End If
            _position = IHardwareSwitch.Positions.Down
            ' Position is already updated when SwitchPositionChanged handlers run, and they run
            ' before any press check.
            RaiseEvent SwitchPositionChanged(Me, EventArgs.Empty)
            CheckForPress()
        End Sub

        Private Sub SwitchUp()
            'This is the ONLY place that alters position to up
            If _position = IHardwareSwitch.Positions.Up Then
                Return
            End If
            _position = IHardwareSwitch.Positions.Up
            RaiseEvent SwitchPositionChanged(Me, EventArgs.Empty)
            CheckForPress()
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Close runs only for the first call with disposing True; later calls do
                    ' nothing.
                    Close()
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public ReadOnly Property Id() As String Implements IHardwareSwitch.Id
            Get
                ' For example, port COM3 gives Id RS232\COM3.
                Return String.Format("RS232\{0}", _portName)
            End Get
        End Property

        Private _state As evtera.lib.Misc.HardwareSwitchAppearances
        Public Property Appearance As evtera.lib.Misc.HardwareSwitchAppearances Implements IHardwareSwitch.Appearance
            Get
                Return _state
            End Get
            Set(value As evtera.lib.Misc.HardwareSwitchAppearances)
                _state = value
            End Set
        End Property
    End Class
End Namespace
