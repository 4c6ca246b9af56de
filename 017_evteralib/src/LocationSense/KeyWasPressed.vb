' Raises evidence when a configured hotkey is pressed. Setup reads the key from the parameters and
' registers it as a hotkey on the base class's hidden window under a fixed id. WndProc raises the
' event when a message carrying that id arrives, unless the sensor is paused. Dispose unregisters
' the hotkey before the base window is released, so Teardown must be called to free the key.
Imports obrenix.lib

Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace LocationSense
    ' Can be triggered by pressing a hotkey within the app.
    Public Class KeyWasPressed
        Inherits AbstractSensorUsingMessageLoop
        Implements ISensor

        ''' <summary>
        ''' Used by both RegisterHotKey and UnregisterHotKey, and matched against WParam in WndProc.
        ''' </summary>
        Private Const theHotkeyId As Integer = 1973 ' arbitrary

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

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub Setup(params As Dictionary(Of String, String)) Implements ISensor.Setup
            If params Is Nothing Then Throw New ArgumentNullException("params")

            If Not params.ContainsKey("key") Then
                Throw New ArgumentException("Parameter 'key' is required")
            End If

            Dim key As Keys
            ' The value must be a Keys member name (case-sensitive with this overload) or a
            ' number; because Keys is a flags enum, comma-joined names such as "Control, F12" also
            ' parse.
            If Not [Enum].TryParse(params("key"), key) Then
                Throw New ArgumentException("Could not parse 'key'")
            End If

            Dim theHotKey As New HotkeyAndModifiers(key)

            ' RegisterHotKey returns zero on failure, for instance when the same combination is
            ' already registered elsewhere.
            If WinAPI.RegisterHotKey(Handle, theHotkeyId, theHotKey.Modifiers, theHotKey.KeyOnly) = 0 Then
                Throw New Win32Exception(Marshal.GetLastWin32Error(), "Could not register hotkey")
            End If
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = &H312 AndAlso m.WParam.ToInt32 = theHotkeyId Then
                ' The hotkey has been pressed
                If Not _paused Then
                    RaiseEvent EvidenceDetected(Me, EventArgs.Empty)
                End If
            End If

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

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                ' Dispose only those managed things that we ourselves create as Disposable
            End If

            ' Runs on both dispose paths while the handle still exists, because the base call
            ' comes afterwards; if Setup never registered the key, the ignored return value is the
            ' only effect.
            WinAPI.UnregisterHotKey(Handle, theHotkeyId)

            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
