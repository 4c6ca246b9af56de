' Raises EvidenceDetected when the system comes back from sleep or hibernation. The constructor
' registers OnPowerEvent for native suspend/resume callbacks, and WndProc watches
' WM_POWERBROADCAST messages. Both paths end in SystemResumed, which raises through the shared
' debouncer unless Pause has set _paused. Suspends are recorded but raise nothing, and Teardown
' unregisters the native callback before disposing.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports evtera.lib.LocationSense
Imports obrenix.lib

Namespace LocationSense
Public Class SystemHasResumed
    Inherits AbstractSensorUsingMessageLoop
    Implements ISensor

    Private ReadOnly _debouncer As New DebounceHelper(1000)
    Private _paused As Boolean = False

    Private _notifyHandle As IntPtr = IntPtr.Zero
    'Power event type constants
    Private Const PBT_APMSUSPEND = 4
    Private Const PBT_APMRESUMEAUTOMATIC = 18
    Private Const PBT_APMRESUMESUSPEND = 7
    'C code from MS https://learn.microsoft.com/en-us/windows/win32/power/registering-for-power-setting-notifications
    'typedef ULONG(CALLBACK* DEVICE_NOTIFY_CALLBACK_ROUTINE)(PVOID Context, ULONG Type, PVOID Setting);

    ' Callback delegate definition
    Private callbackDelegate As WinAPI.DeviceNotifyCallbackRoutine
    ''' <summary>
    ''' Passed as the flags argument so Windows calls the delegate held in the subscribe parameters
    ''' instead of posting to a window.
    ''' </summary>
    Private Const DEVICE_NOTIFY_CALLBACK As UInt32 = 2
    Private ReadOnly _myTraceSource As New TraceSource([GetType].Namespace)
    Public ReadOnly Property Name As String Implements ISensor.Name
        Get
            Return [GetType].Name
        End Get
    End Property
    Private _incrementEvidenceBy As Integer = 1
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

    Public Sub New()
        MyBase.New(Nothing)
        ' Kept in a field, not only in the local structure, so the delegate stays referenced while
        ' native code holds a pointer to it.
        callbackDelegate = AddressOf OnPowerEvent
        ' Allocate and initialize the DEVICE_NOTIFY_SUBSCRIBE_PARAMETERS structure
        Dim params As New WinAPI.DEVICE_NOTIFY_SUBSCRIBE_PARAMETERS With {
            .Callback = callbackDelegate,
            .Context = IntPtr.Zero
       }
        ' On success _notifyHandle receives the handle that Teardown later passes to
        ' PowerUnregisterSuspendResumeNotification; a non-zero result means registration failed.
        Dim result As UInteger = WinAPI.PowerRegisterSuspendResumeNotification(DEVICE_NOTIFY_CALLBACK, params, _notifyHandle)
        If result <> 0 Then
            Throw New InvalidOperationException($"Failed to register suspend/resume notification. Error: {Marshal.GetLastWin32Error()}")
        End If
    End Sub
    ''' <summary>
    ''' Takes no settings, so any dictionary, including Nothing, is ignored.
    ''' </summary>
    Public Sub Setup(params As Dictionary(Of String, String)) Implements ISensor.Setup

    End Sub
    Private Sub Trace(message As String, ParamArray args() As Object)
        _myTraceSource.TraceEvent(TraceEventType.Verbose, 0, $"{Name} {message}", args)
    End Sub
    ''' <summary>
    ''' Every message, handled or not, still reaches MyBase.WndProc.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WinAPI.WM_POWERBROADCAST Then
            'Once hibernated or slept: WM_POWERBROADCAST sent with wParam = PBT_APMSUSPEND
            'Once woken:               WM_POWERBROADCAST sent with wParam = PBT_APMRESUMEAUTOMATIC
            Select Case m.WParam.ToInt32
                Case PBT_APMSUSPEND
                    Trace("WndProc WM_POWERBROADCAST detected System Suspended")
                    _wasSuspended = True
                    SystemSuspended()
                Case PBT_APMRESUMEAUTOMATIC, PBT_APMRESUMESUSPEND
                    ' A resume raises only if this path saw a suspend first; a resume with no
                    ' earlier PBT_APMSUSPEND message is ignored.
                    If _wasSuspended Then
                        Trace("WndProc WM_POWERBROADCAST detected System Resumed")
                        _wasSuspended = False
                        SystemResumed()
                    Else
                        'just a wake up from sleep. Do nothing
                    End If
            End Select
        End If
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Unlike WndProc, this path does not check _wasSuspended; returning 0 reports success.
    ''' </summary>
    Private Function OnPowerEvent(ByVal context As IntPtr, ByVal type As UInt32, setting As IntPtr) As UInt32
        Select Case type
            Case PBT_APMSUSPEND
                Trace("OnPowerEvent detected System Suspended")
                SystemSuspended()
            Case PBT_APMRESUMEAUTOMATIC, PBT_APMRESUMESUSPEND
                Trace("OnPowerEvent detected System Resumed")
                SystemResumed()
        End Select
        Return 0 ' Indicate success
    End Function

    ''' <summary>
    ''' Used only by WndProc: set on suspend and cleared on the next resume, so one sleep gives one
    ''' raise from that path.
    ''' </summary>
    Private _wasSuspended As Boolean = False
    Private Sub SystemResumed()
        If _paused Then Exit Sub
        _debouncer.Debounce(Sub()
                                RaiseEvent EvidenceDetected(Me, EventArgs.Empty)
                            End Sub)
    End Sub
    Private Sub SystemSuspended()
        'startups pick up the same evidence so nothing required here
    End Sub


    ''' <summary>
    ''' Only stops raising; resumes during the pause are not replayed by Resume.
    ''' </summary>
    Public Sub Pause() Implements ISensor.Pause
        _paused = True
    End Sub
    Public Sub [Resume]() Implements ISensor.Resume
        _paused = False
    End Sub
    Public Sub Teardown() Implements ISensor.Teardown
        ' Zeroing the handle makes a second Teardown skip the unregister call.
        If _notifyHandle <> IntPtr.Zero Then
            WinAPI.PowerUnregisterSuspendResumeNotification(_notifyHandle)
            _notifyHandle = IntPtr.Zero
        End If
        Dispose()
    End Sub


End Class
End Namespace
