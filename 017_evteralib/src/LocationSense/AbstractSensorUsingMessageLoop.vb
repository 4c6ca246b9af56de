' Creates a hidden native window so subclasses can override WndProc and receive system messages.
' Each instance gets its own caption, which defaults to the class name plus a fresh Guid, and
' Dispose runs the Dispose(True) path without finalization.
Imports System.Windows.Forms

Namespace LocationSense
    ' Base class for sensors that need a (hidden) window to receive messages.
    Partial Public Class AbstractSensorUsingMessageLoop
        Inherits NativeWindow
        Implements IDisposable

        Private disposed As Boolean = False

        Public Sub New(Optional ByVal caption As String = Nothing)
            Dim cp As New CreateParams()
            With cp
                .Caption = If(Not String.IsNullOrEmpty(caption), caption, String.Format("AbstractSensorUsingMessageLoop {0}", Guid.NewGuid().ToString()))
            End With
            cp.ClassName = Nothing
            cp.Style = &H800000

            CreateHandle(cp)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
