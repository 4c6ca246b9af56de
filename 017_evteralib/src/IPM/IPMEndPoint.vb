Imports System.IO
Imports System.Text
Imports System.ComponentModel
Imports ManagedPipes

Namespace IPM
Public Class InterProcessMessageErrorEventArgs
    Inherits System.EventArgs
    Private _exception As System.Exception
    Public ReadOnly Property Exception() As System.Exception
        Get
            Return _exception
        End Get
    End Property
    Public Sub New(ex As System.Exception)
        _exception = ex
    End Sub
End Class

''' <summary>
''' Holds the incoming message and a slot for a reply. MsgOut stays Nothing until something sets it.
''' </summary>
Public Class InterProcessMessageReceivedEventArgs
    Inherits System.EventArgs
    '
    ' IPM container, mesage-in and possibly reply-message-out
    '

    Private _msgIn As IInterProcessMessage
    Private _msgOut As IInterProcessMessage

    Public Property MsgIn() As IInterProcessMessage
        Get
            Return _msgIn
        End Get
        Set(ByVal value As IInterProcessMessage)
            _msgIn = value
        End Set
    End Property

    Public Property MsgOut() As IInterProcessMessage
        Get
            Return _msgOut
        End Get
        Set(ByVal value As IInterProcessMessage)
            _msgOut = value
        End Set
    End Property

End Class


''' <summary>
''' Base class for ipm communication. Provides low level read/write functions to
''' and from a pipe stream
'''
''' Uses
''' System.IO
''' System.Threading
''' </summary>
Public Class IPMEndPoint
    '
    ' Internals.
    '
    Protected Const MaxMessageSize As UInteger = 2 ^ 24 '16MB
    '
    ' Provide local access to logging.
    '
    Protected ReadOnly Property myTraceSource As New TraceSource(Me.GetType.FullName)
    '
    ' Timeout in ms.
    '
    Public Property ConnectTimeout As Integer = 5000
    '
    ' Name when instantiating the pipe.
    '
    Private _pipeName As String
    Protected ReadOnly Property PipeName As String
        Get
            Return _pipeName
        End Get
    End Property

    Public Sub New(pipeName As String)
        _pipeName = pipeName
    End Sub

    ''' <summary>
    ''' Utility function: Read string from pipe stream
    ''' </summary>
    ''' <remarks>Assumption is that we read all answer in this cycle.
    ''' Return empty string if pipe input is empty.</remarks>
    Protected Function Read(pipe As Stream) As String
        If pipe Is Nothing Then
            Throw New System.ArgumentNullException(NameOf(pipe))
        End If

        Dim i As UInteger

        ' Read the length pre-pend.
        '
        Dim pre(3) As Byte
        Dim preOff As Integer = 0
        Do
            i = pipe.Read(pre, preOff, pre.Length - preOff)
            If i = 0 Then Exit Do
            preOff += i
        Loop Until preOff = pre.Length
        If preOff > 0 AndAlso preOff < pre.Length Then
            Throw New EndOfStreamException("Pipe closed while reading the length prefix")
        End If

        ' A frame is a 4-byte length in machine byte order, little-endian on Windows, followed by
        ' that many UTF-8 bytes. The limit is 2^24 = 16,777,216 bytes.
        Dim len As UInteger = BitConverter.ToUInt32(pre, 0)
        If len > MaxMessageSize Then
            Throw New InterProcessMessageTooLongException("Received a message that is too large to handle", len)
        End If

        ' The bound is len - 1, so the array holds len bytes. For len = 0 the array is empty, the
        ' loop ends after one zero-byte read, and "" is returned.
        Dim buf(len - 1) As Byte
        Dim off As Integer = 0
        Dim remaining As Integer = len
        ' A pipe read can return fewer bytes than requested, so reading repeats until all len
        ' bytes have arrived.
        Do
            i = pipe.Read(buf, off, remaining)
            If i = 0 AndAlso remaining > 0 Then
                Throw New EndOfStreamException("Pipe closed before the whole message arrived")
            End If
            off += i
            remaining = buf.Length - off
        Loop Until remaining = 0

        Dim enc As New UTF8Encoding
        Return enc.GetString(buf, 0, len)
    End Function

    ''' <summary>
    ''' Utility function: Write string to pipestream, onto one line
    ''' </summary>
    Protected Sub Write(pipe As Stream, message As String)
        If pipe Is Nothing Then
            Throw New System.ArgumentNullException(NameOf(pipe))
        ElseIf String.IsNullOrEmpty(message) Then
            Throw New System.ArgumentNullException(NameOf(message))
        ElseIf message.Length > MaxMessageSize Then
            Throw New InterProcessMessageTooLongException("Too long to send", message.Length)
        End If

        Dim enc As New UTF8Encoding
        Dim b() As Byte = enc.GetBytes(message)

        ' The prefix counts UTF-8 bytes, not characters. For example, "é" is one character but two
        ' bytes, so the prefix is 2.
        Dim pre As Byte() = BitConverter.GetBytes(CUInt(b.Length))
        pipe.Write(pre, 0, pre.Length)
        pipe.Write(b, 0, b.Length)

        ' The flush pushes the request out before the caller blocks waiting for the reply.
        pipe.Flush()
    End Sub

End Class

''' <summary>
''' Container for a message send to evtera service in ipm protocol
'''
''' Uses
''' Evtera.lib.exceptions
''' System.Threading
''' </summary>
Public Class IPMClient
    Inherits IPMEndPoint

    Public Sub New(pipeName As String)
        MyBase.New(pipeName)
    End Sub

    ''' <summary>
    ''' Send a message to the evtera service, synchronously.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Send(msgToSend As IInterProcessMessage) As IInterProcessMessage

        ' Returns Nothing on connect timeout, missing pipe, write or read failure, empty reply, or
        ' a reply that cannot be parsed. Only a null argument or another Win32 open error is
        ' thrown.
        If msgToSend Is Nothing Then
            Throw New System.ArgumentNullException(NameOf(msgToSend))
        End If

        ' A new pipe is opened for each call and disposed when the call returns, with 4096-byte
        ' buffers in each direction.
        Using connectionToService As New ManagedPipes.ManagedPipe(PipeName, ManagedPipes.ManagedPipeType.INBOUND_OUTBOUND, ManagedPipes.BlockingMode.BLOCKING, 4096, 4096)
            Try
                connectionToService.OpenClient(ConnectTimeout)
            Catch ex As System.ComponentModel.Win32Exception
                myTraceSource.TraceEvent(TraceEventType.Error, 0, "IPMC OUT > Error opening pipe: {0}", ex)
                If ex.NativeErrorCode = 2 Then
                    '
                    ' The file does not exist: there is no evtera service running
                    ' 
                    ' This enables an installer to continue ... and not throw error in this scenario.
                    '
                    Return Nothing
                Else
                    '
                    ' Another error, make it known to the caller.
                    '
                    Throw
                End If
            Catch ex As System.TimeoutException
                ' The connect wait is ConnectTimeout milliseconds, 5000 by default.
                myTraceSource.TraceEvent(TraceEventType.Error, 0, "IPMC OUT > Error opening pipe: {0}", ex)
                Return Nothing
            End Try
            '
            ' Ok, connected
            '
            myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "IPMC OUT > Opened pipe {0}", PipeName)

            '
            ' Send our request over.
            '
            Dim s As String = IPMHelper.Generate(msgToSend)
            myTraceSource.TraceEvent(TraceEventType.Information, 0, "IPMC OUT > {0}", s)

            Try
                Write(connectionToService.Stream, s)
            Catch ex As System.Exception
                myTraceSource.TraceEvent(TraceEventType.Error, 0, "IPMC OUT > Error writing to pipe: {0}", ex)
                Return Nothing
            End Try
            '
            ' Read a reply.
            '
            Dim r As String
            Try
                r = Read(connectionToService.Stream)
            Catch ex As System.Exception
                myTraceSource.TraceEvent(TraceEventType.Error, 0, "IPMC IN >> Error reading response from pipe: {0}", ex)
                Return Nothing
            End Try

            ' A zero-length reply frame is treated the same as no reply.
            If String.IsNullOrEmpty(r) Then
                myTraceSource.TraceEvent(TraceEventType.Error, 0, "IPMC IN >> [Empty]")
                Return Nothing
            End If

            myTraceSource.TraceEvent(TraceEventType.Information, 0, "IPMC IN >> {0}", r)
            Dim msgIn As IInterProcessMessage
            Try
                msgIn = IPMHelper.Parse(r)
            Catch ex As System.Exception
                myTraceSource.TraceEvent(TraceEventType.Warning, 0, "IPMC IN >> Response ({0}) could not be parsed: {1}", r, ex)
                Return Nothing
            End Try
            Return msgIn
        End Using
    End Function
End Class
End Namespace
