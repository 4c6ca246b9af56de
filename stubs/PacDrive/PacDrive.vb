''' <summary>
''' Stand-in for the PacDrive SDK, the USB LED controller board's managed wrapper. There is no board
''' and no native DLL here: Initialize finds the boards in AttachedBoards (none, unless a test plugs
''' some in); the LEDs light nothing.
''' </summary>
Public Class PacDrive
    ''' <summary>Boards plugged in: none here; only a test sets it.</summary>
    Public Shared Property AttachedBoards As Integer = 0

    ''' <summary>Told when a board is plugged in or out (never, here).</summary>
    Public Delegate Sub DeviceChangedCallback(deviceId As Integer, attached As Boolean)

    Private ReadOnly _callback As DeviceChangedCallback
    Private _deviceCount As Integer

    Public Sub New(callback As DeviceChangedCallback)
        _callback = callback
    End Sub

    ''' <summary>Looks for boards and returns how many there are.</summary>
    Public Function Initialize() As Integer
        _deviceCount = AttachedBoards
        Return _deviceCount
    End Function

    Public ReadOnly Property DeviceCount As Integer
        Get
            Return _deviceCount
        End Get
    End Property

    ''' <summary>Sets the 16 LEDs of one board, one bit each; False when there is no such board.</summary>
    Public Function SetLEDStates(deviceId As Integer, states As UShort) As Boolean
        Return deviceId >= 0 AndAlso deviceId < _deviceCount
    End Function
End Class
