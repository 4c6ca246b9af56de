' Stand-in for ManagedPipes (a managed wrapper of Win32 named pipes), on System.IO.Pipes. Under Mono
' on Unix a pipe server is a listening socket file "CoreFxPipe_<name>" in the temp folder, which
' queues each client until the server accepts it.
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Pipes

''' <summary>Every type is a two-way pipe; OpenClient or OpenServer picks the end.</summary>
Public Enum ManagedPipeType
    INBOUND_OUTBOUND
    Client
    Server
End Enum

''' <summary>Reads, writes and waits block until they are done.</summary>
Public Enum BlockingMode
    Blocking
End Enum

''' <summary>
''' One end of a named pipe. A server serves one client at a time: WaitForClientToConnect, then
''' Stream, then Disconnect frees it for the next client.
''' </summary>
Public Class ManagedPipe
    Implements IDisposable

    ' Win32's PIPE_UNLIMITED_INSTANCES and ERROR_FILE_NOT_FOUND.
    Private Const UnlimitedInstances As Byte = 255
    Private Const ErrorFileNotFound As Integer = 2

    Private ReadOnly _name As String
    Private ReadOnly _maxInstances As Byte
    Private ReadOnly _inBufferSize As Integer
    Private ReadOnly _outBufferSize As Integer
    Private _server As NamedPipeServerStream
    Private _client As NamedPipeClientStream

    Public Sub New(name As String, type As ManagedPipeType, mode As BlockingMode, inBufferSize As UInteger, outBufferSize As UInteger)
        Me.New(name, type, mode, 1, inBufferSize, outBufferSize)
    End Sub

    Public Sub New(name As String, type As ManagedPipeType, mode As BlockingMode, maxInstances As Byte, inBufferSize As UInteger, outBufferSize As UInteger)
        If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException(NameOf(name))
        _name = name
        _maxInstances = maxInstances
        _inBufferSize = CInt(inBufferSize)
        _outBufferSize = CInt(outBufferSize)
    End Sub

    ''' <summary>
    ''' Connects to the server of this name. No server throws Win32Exception 2 (file not found) at
    ''' once; a server that does not accept within <paramref name="timeoutMs"/> throws TimeoutException.
    ''' On Unix a listening socket takes the client at once and a socket file left behind by a server
    ''' that died refuses it: one try tells them apart, and a refusal is no server (error 2) too.
    ''' </summary>
    Public Sub OpenClient(timeoutMs As Integer)
        Dim onUnix = Path.DirectorySeparatorChar = "/"c
        If onUnix AndAlso Not File.Exists(Path.Combine(Path.GetTempPath(), "CoreFxPipe_" & _name)) Then
            Throw New Win32Exception(ErrorFileNotFound)
        End If
        Dim client As New NamedPipeClientStream(".", _name, PipeDirection.InOut, PipeOptions.None)
        Try
            client.Connect(If(onUnix, 0, timeoutMs))
        Catch ex As TimeoutException When onUnix
            client.Dispose()
            Throw New Win32Exception(ErrorFileNotFound)
        Catch
            client.Dispose()
            Throw
        End Try
        _client = client
    End Sub

    ''' <summary>Creates the server end; clients can connect from now on.</summary>
    Public Sub OpenServer()
        _server = New NamedPipeServerStream(_name, PipeDirection.InOut,
            If(_maxInstances = UnlimitedInstances, NamedPipeServerStream.MaxAllowedServerInstances, _maxInstances),
            PipeTransmissionMode.Byte, PipeOptions.None, _inBufferSize, _outBufferSize)
    End Sub

    Public Sub WaitForClientToConnect()
        _server.WaitForConnection()
    End Sub

    ''' <summary>Ends the server's connection to its client, so the next client can be served.</summary>
    Public Sub Disconnect()
        _server.Disconnect()
    End Sub

    ''' <summary>The open end: the server's connection or the client's.</summary>
    Public ReadOnly Property Stream As Stream
        Get
            If _server IsNot Nothing Then Return _server
            Return _client
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        _server?.Dispose()
        _client?.Dispose()
        _server = Nothing
        _client = Nothing
    End Sub

End Class
