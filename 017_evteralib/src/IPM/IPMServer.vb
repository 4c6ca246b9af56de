' Serves requests on a named pipe from a thread-pool worker started by the constructor. For each
' client connection the worker reads one string and parses it with IPMHelper.Parse. It then raises
' OnMessageReceivedEvent so a handler can supply a reply, writes the generated reply if there is
' one, disconnects, and waits for the next client. _wantToClose is shared between Dispose and the
' worker: Close sets it, then connects as a client so the blocked wait returns and the worker
' exits. Other failures go to OnErrorEvent, which stays silent once closing has begun.
Namespace IPM
    Public Class IPMServer
        Inherits IPMEndPoint
        Implements IDisposable

        ''' <summary>
        ''' Stored as a Byte and given to the server pipe as its listener count, so the value must
        ''' fit in 0 to 255.
        ''' </summary>
        Private _TotalNumberOfListeners As Byte

        ' delegate
        Public Delegate Sub OnErrorEventEventHandler(ByVal sender As Object, ByVal e As InterProcessMessageErrorEventArgs)

        ' event
        Public Event OnErrorEvent As OnErrorEventEventHandler

        ' delegate
        Public Delegate Sub OnMessageReceivedEventEventHandler(ByVal sender As Object, ByVal e As InterProcessMessageReceivedEventArgs)

        ' event
        Public Event OnMessageReceivedEvent As OnMessageReceivedEventEventHandler

        ''' <summary>
        ''' Set by Close and by the abort handler; read by the worker after each blocking step and
        ''' by RaiseErrorEvent.
        ''' </summary>
        Private _wantToClose As Boolean = False

        Private Sub RaiseErrorEvent(ex As Exception)
            ' Once disposed nothing is reported: a process that ends just after Dispose aborts the
            ' listener before Close's connection has woken it.
            If _wantToClose Then Return
            ' An exception thrown by an error handler is swallowed so it cannot end the worker
            ' loop.
            Try
                RaiseEvent OnErrorEvent(Me, New InterProcessMessageErrorEventArgs(ex))
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Every handler gets the same event args, so the reply is whatever MsgOut holds after all
        ''' handlers have run. With no handler, or none that assigns it, the reply is Nothing and
        ''' nothing is written back.
        ''' </summary>
        Private Sub RaiseMessageReceivedEvent(msg As IInterProcessMessage, ByRef MsgOut As IInterProcessMessage)
            Dim ea As New InterProcessMessageReceivedEventArgs
            ea.MsgIn = msg
            RaiseEvent OnMessageReceivedEvent(Me, ea)
            MsgOut = ea.MsgOut
        End Sub


        Public Sub New(pipeName As String, numberOfListeners As Integer)
            MyBase.New(pipeName)
            _TotalNumberOfListeners = numberOfListeners
            ' Listening begins as soon as the object is built; no separate start call is needed.
            Threading.ThreadPool.QueueUserWorkItem(AddressOf DoWork, Me)

        End Sub

        Private Sub Close()
            ' to get out of blocking call or any call in general
            ' we connect as a client
            ' and then disconnect
            ' that way we get out of any blocking and safely exit
            _wantToClose = True

            ' Connecting is enough to release WaitForClientToConnect in DoWork, which then sees
            ' the flag and returns. Connection failures are ignored because the server pipe may
            ' not be open yet or may already be gone.
            Using mp As New ManagedPipes.ManagedPipe(Me.PipeName, ManagedPipes.ManagedPipeType.Client, ManagedPipes.BlockingMode.Blocking, 4096UI, 4096UI)
                Try
                    mp.OpenClient(ConnectTimeout)
                Catch ex As Exception
                    ' do nowt
                End Try
            End Using

        End Sub

        Public Sub DoWork(ByVal stateInfo As Object)
            Try
                Using pipeServer As New ManagedPipes.ManagedPipe(Me.PipeName, ManagedPipes.ManagedPipeType.Server, ManagedPipes.BlockingMode.Blocking, _TotalNumberOfListeners, 4096UI, 4096UI)
                    pipeServer.OpenServer()
                    ' Disposed before the pipe was open: Close found no pipe to connect to.
                    If _wantToClose Then Return
                    myTraceSource.TraceEvent(TraceEventType.Verbose, 0, "IPMS RECV > Opened pipe {0}", PipeName)

                    Dim bError As Boolean = False

                    ' Handles one connection per pass. An IOException ends only that connection. A
                    ' ThreadAbortException sets the flag, is rethrown by the runtime at the end of
                    ' its Catch, and reaches the outer Catch, where RaiseErrorEvent stays silent.
                    ' Any other exception is reported and sets bError, which ends the loop and
                    ' disposes the pipe, so the server stops listening.
                    Do
                        Try
                            pipeServer.WaitForClientToConnect()

                            ' The connection that woke the wait may be Close's own, so the flag is
                            ' checked before anything is read.
                            If _wantToClose Then
                                Return
                            End If

                            Dim received As String = Read(pipeServer.Stream)
                            myTraceSource.TraceEvent(TraceEventType.Information, 0, "IPMS RECV > {0}", received)

                            Dim requestObject As IInterProcessMessage = Nothing
                            Try
                                ' A bad message is reported through OnErrorEvent but does not end
                                ' the loop; requestObject stays Nothing and the client gets no
                                ' reply.
                                requestObject = IPMHelper.Parse(received)
                            Catch ex As Exception
                                RaiseErrorEvent(ex)
                            End Try

                            If requestObject Is Nothing Then
                                myTraceSource.TraceEvent(TraceEventType.Warning, 0, "IPMS RECV > Unrecognised (or invalid) message ignored")
                            Else
                                Dim responseObject As IInterProcessMessage = Nothing
                                RaiseMessageReceivedEvent(requestObject, responseObject)

                                If responseObject IsNot Nothing Then
                                    Dim respStr As String = IPMHelper.Generate(responseObject)
                                    myTraceSource.TraceEvent(TraceEventType.Information, 0, "IPMS RESP > {0}", respStr)
                                    Write(pipeServer.Stream, respStr)
                                Else
                                    myTraceSource.TraceEvent(TraceEventType.Information, 0, "IPMS RESP > Nothing")
                                End If
                            End If

                        Catch EIO As IO.IOException
                            ' maybe means that client closed connection
                        Catch ex As Threading.ThreadAbortException
                            ' Mono aborts the listener when the process ends: like a close, not an error.
                            _wantToClose = True
                        Catch ex As Exception
                            bError = True
                            RaiseErrorEvent(ex)
                        Finally
                            Try
                                ' Runs after every pass, including the Return taken when closing,
                                ' so the pipe instance is freed for the next client.
                                pipeServer.Disconnect()
                            Catch ex As Exception
                                RaiseErrorEvent(ex)
                            End Try
                        End Try
                    Loop Until bError
                End Using

            Catch ex As Exception
                RaiseErrorEvent(ex)
            End Try

        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Close runs only on the first Dispose call; later calls just set disposedValue again.
            If Not disposedValue Then
                If disposing Then
                    ' stimulate connection and close
                    Me.Close()
                End If

            End If
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose

            Dispose(True)
            GC.SuppressFinalize(Me)

        End Sub
        Private disposedValue As Boolean = False
    End Class

End Namespace
