' Raises evidence when the computer's AC line status changes, for example when the power cord is
' plugged in or pulled. The hidden window from the base class receives power broadcast messages in
' WndProc. WndProc re-reads the status and compares it with the value stored at construction or at
' the last change. Pause and Resume only gate the event, and Teardown disposes the window.
Imports System.Windows.Forms
Imports obrenix.lib


Namespace LocationSense
    ' Can be triggered by connecting or disconnecting the power cord.
    ' Note: Does not work in a VM (obviously)
    Public Class ACPowerConnectedOrDisconnected
        Inherits AbstractSensorUsingMessageLoop
        Implements ISensor

        Private Const PBT_APMPOWERSTATUSCHANGE As Integer = &HA

        ''' <summary>
        ''' Starts as unknown but is overwritten in the constructor; a failed read also yields
        ''' unknown, so a switch between unknown and a real status counts as a change.
        ''' </summary>
        Private _lastKnownStatus As Byte = WinAPI.AC_LINE_UNKNOWN
        Private _paused As Boolean = False
        Private _incrementEvidenceBy As Integer = 1

        Public ReadOnly Property Name As String Implements ISensor.Name
            Get
                Return Me.GetType.Name
            End Get
        End Property

        Public Property IncrementEvidenceBy As Integer Implements ISensor.IncrementEvidenceBy
            Get
                Return _incrementEvidenceBy
            End Get
            Set(value As Integer)
                If value <= 0 Then
                    Throw New ArgumentOutOfRangeException("IncrementEvidenceBy must be positive")
                End If

                _incrementEvidenceBy = value
            End Set
        End Property

        Public Event EvidenceDetected(sender As Object, e As EventArgs) Implements ISensor.EvidenceDetected

        Private Shared Function GetCurrentStatus() As Byte
            Dim status As WinAPI.SYSTEM_POWER_STATUS
            If Not WinAPI.GetSystemPowerStatus(status) Then
                Return WinAPI.AC_LINE_UNKNOWN
            End If

            Return status.ACLineStatus
        End Function

        Public Sub New()
            MyBase.New()

            ' Runs after the base constructor has created the window, giving the baseline that the
            ' first broadcast is compared with.
            _lastKnownStatus = GetCurrentStatus()
        End Sub

        Public Sub Setup(params As Dictionary(Of String, String)) Implements ISensor.Setup
            ' Do nothing
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = WinAPI.WM_POWERBROADCAST Then
                If m.WParam.ToInt32() = ACPowerConnectedOrDisconnected.PBT_APMPOWERSTATUSCHANGE Then
                    ' The power state has changed
                    Dim currentStatus = GetCurrentStatus()

                    If currentStatus <> _lastKnownStatus Then
                        ' Updated even while paused, so a change that happens during a pause does
                        ' not fire after Resume.
                        _lastKnownStatus = currentStatus

                        If Not _paused Then
                            RaiseEvent EvidenceDetected(Me, EventArgs.Empty)
                        End If
                    End If
                End If
            End If

            ' Every message, handled or not, is passed on for default processing.
            MyBase.WndProc(m)
        End Sub

        Public Sub Pause() Implements ISensor.Pause
            _paused = True
        End Sub

        Public Sub [Resume]() Implements ISensor.Resume
            _paused = False
        End Sub

        Public Sub Teardown() Implements ISensor.Teardown
            Dispose()
        End Sub
    End Class
End Namespace
