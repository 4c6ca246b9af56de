Imports System.Collections.Specialized

Namespace Hardware
    ''' <summary>
    ''' The Big Green Button: a USB button whose lights are driven through the PacDrive LED board
    ''' (board index "device" in connectionParams, 0 by default). Its Appearance lights the LEDs.
    ''' </summary>
    Public Class BigGreenButtonHardwareSwitch
        Implements IHardwareSwitch

        ''' <summary>
        ''' PacDrive board index; it forms the Id and is passed to every SetLEDStates call, so one
        ''' instance drives the LEDs of exactly one board.
        ''' </summary>
        Private ReadOnly _device As Integer
        ''' <summary>
        ''' Last Appearance written; the getter returns this value and never reads the board back,
        ''' so it starts as the enum's zero value until the first set.
        ''' </summary>
        Private _state As evtera.lib.Misc.HardwareSwitchAppearances

        Public Event SwitchPositionChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IHardwareSwitch.SwitchPositionChanged
        Public Event SwitchPressed(ByVal sender As Object, ByVal e As EventArgs) Implements IHardwareSwitch.SwitchPressed
        Public Event NonOpDetected(ByVal sender As Object, ByVal e As EventArgs) Implements IHardwareSwitch.NonOpDetected

        Public Property LocationName As String Implements IHardwareSwitch.LocationName
        Public Property ShadowsConsole As Boolean Implements IHardwareSwitch.ShadowsConsole
        Public Property Filter As IHardwareSwitchFilter Implements IHardwareSwitch.Filter
        Public Property DisabledPeriodBetweenPresses As TimeSpan Implements IHardwareSwitch.DisabledPeriodBetweenPresses
        Public Property CustomAlertKey As String Implements IHardwareSwitch.CustomAlertKey

        Public ReadOnly Property Position As IHardwareSwitch.Positions Implements IHardwareSwitch.Position
            Get
                ' Reports Up whatever happens, since no code here reads a position from the board.
                Return IHardwareSwitch.Positions.Up
            End Get
        End Property

        Public ReadOnly Property Id As String Implements IHardwareSwitch.Id
            Get
                ' Board 2, for example, gives the Id "BGB\2"; the controller logs switches by this
                ' Id.
                Return String.Format("BGB\{0}", _device)
            End Get
        End Property

        ''' <summary>Throws InvalidOperationException when the board is not there.</summary>
        Public Shared Function From(ByVal parameters As StringDictionary) As BigGreenButtonHardwareSwitch
            Dim device As Integer = 0
            ' A missing dictionary or a missing "device" key leaves board 0; Integer.Parse throws
            ' FormatException on a non-numeric value.
            If parameters IsNot Nothing AndAlso parameters.ContainsKey("device") Then device = Integer.Parse(parameters("device"))
            ' Boards count from 0, so with a DeviceCount of 2 only devices 0 and 1 pass, and
            ' device 2 throws here before any instance is made.
            If device >= PacDriveSDK.GetInstance.DeviceCount Then
                Throw New InvalidOperationException(String.Format("No PacDrive board {0}", device))
            End If
            Return New BigGreenButtonHardwareSwitch(device)
        End Function

        Private Sub New(device As Integer)
            _device = device
        End Sub

        ''' <summary>One LED per appearance flag: the flags are the LED bits.</summary>
        Public Property Appearance As evtera.lib.Misc.HardwareSwitchAppearances Implements IHardwareSwitch.Appearance
            Get
                Return _state
            End Get
            Set(value As evtera.lib.Misc.HardwareSwitchAppearances)
                _state = value
                ' The flags value goes to the board as a 16-bit mask, one bit per LED; CUShort
                ' throws OverflowException for a value above 65535, after _state has already
                ' changed.
                PacDriveSDK.GetInstance.SetLEDStates(_device, CUShort(value))
            End Set
        End Property
    End Class
End Namespace
