Imports System.IO
Imports System.IO.Ports
Imports System.Reflection

''' <summary>
''' A SerialPort subclass to work around a .NET bug on Mono platforms,
''' which dispose the internal stream even if the 
''' MonoIOStream.owner field is set to false. So we manually set it to 
''' false. We will do when disposing
''' </summary>
Public Class ExtSerialPort
    Inherits SerialPort

    Public Sub New()
    End Sub

    Public Sub New(portName As String)
        MyBase.New(portName)
    End Sub

    ''' <summary>
    ''' The internal stream is closed whether disposing is True or False, before the base class
    ''' runs.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' we don't want to dispose the base stream because on Mono it 
        ' doesn't set "owner" to false (when it should) and hence causes ".Net"
        ' to dispose the WinSerialStream

        ' Work around Microsoft's crappy bugfix in .NET 3.5 which now installs garbage about 
        ' disposing the underlying stream.

        Dim t = GetType(SerialPort)
        ' The private field is found by name. If it is absent, f is Nothing and only the base
        ' Dispose runs.
        Dim f = t.GetField("internalSerialStream", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim o = If(f Is Nothing, Nothing, f.GetValue(Me))

        If o IsNot Nothing Then
            ' o is typed Object, so Dispose is late-bound. Any exception is swallowed so the base
            ' Dispose always runs.
            Try
                ' there is a winstream or monostream instance,
                ' so try to dispose it by calling Dispose() if not null
                o.Dispose()
            Catch ex As Exception
            End Try
        End If

        ' now call ancestor's method
        MyBase.Dispose(disposing)
    End Sub
End Class
