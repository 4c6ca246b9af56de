Namespace LocationSense
    Partial Public Class AbstractSensorUsingMessageLoop

        ''' <summary>
        ''' Destroys the hidden window once; later calls do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If disposed Then Return
            ' Mono's X11 driver takes every window for a control's and cannot destroy this one
            ' (InvalidCastException): there the window is only let go.
            If Type.GetType("Mono.Runtime") Is Nothing Then DestroyHandle() Else ReleaseHandle()
            disposed = True
        End Sub
    End Class
End Namespace
