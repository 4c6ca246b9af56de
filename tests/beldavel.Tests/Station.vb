Imports System.IO
Imports System.Text

''' <summary>
''' One station of its own for a test, laid out as the installer leaves it: the data, user and pipe
''' folders (XDG_DATA_HOME, XDG_CONFIG_HOME, TMPDIR) under a fresh folder, with the site.xml that
''' ships with the service (on a port of its own), and global.xml pointing the licence and site
''' configuration servers at this machine (the refusing stand-in, and a folder).
''' The programs it starts run with mono from the test's output folder.
''' </summary>
Public Class Station
    Implements IDisposable

    ' Short: the pipes are Unix sockets, whose paths may be no longer than 107 bytes.
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath, "station-" & Guid.NewGuid.ToString("N").Substring(0, 12))

    Public ReadOnly Property Data As String
        Get
            Return Path.Combine(Root, "data", "Obrenix-Amps", "EVTERA3")
        End Get
    End Property

    Public Overridable ReadOnly Property Pipes As String
        Get
            Return Path.Combine(Root, "tmp")
        End Get
    End Property

    Public Sub New()
        For Each folder In {"Logs", "Dumps"}
            Directory.CreateDirectory(Path.Combine(Data, folder))
        Next
        Directory.CreateDirectory(Pipes)
        ' A port of its own, so that no other station on this machine hears it.
        Dim port = New Random().Next(20000, 60000)
        File.WriteAllText(Path.Combine(Data, "site.xml"), File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "site.xml")).
            Replace("<site_settings>", $"<site_settings><udp_port>{port}</udp_port><tcp_port>{port}</tcp_port>"))
        File.WriteAllText(Path.Combine(Data, "global.xml"), "<global_settings><download_licence_from>" &
            New Uri(Path.Combine(AppContext.BaseDirectory, "refusal.txt")).AbsoluteUri & "</download_licence_from><download_site_configuration_from>" &
            New Uri(Path.Combine(Root, "sites")).AbsoluteUri & "/{siteid}/site.xml</download_site_configuration_from></global_settings>")
    End Sub

    ''' <summary>Starts a program of the output folder with mono in this station.</summary>
    Public Function Start(program As String, ParamArray args As String()) As Running
        Return Launch("mono", {Path.Combine(AppContext.BaseDirectory, program)}.Concat(args))
    End Function

    ''' <summary>Starts a host (mono, mono-service) in this station.</summary>
    Public Function Launch(host As String, args As IEnumerable(Of String)) As Running
        Dim psi As New ProcessStartInfo(host, String.Join(" ", args.Select(Function(a) If(a.Contains(" "), """" & a & """", a)))) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True,
            .WorkingDirectory = AppContext.BaseDirectory}
        psi.EnvironmentVariables("XDG_DATA_HOME") = Path.Combine(Root, "data")
        psi.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(Root, "config")
        psi.EnvironmentVariables("TMPDIR") = Pipes
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return New Running(Process.Start(psi))
    End Function

    ''' <summary>Runs a program with one command on its command line and no input; returns all it wrote.</summary>
    Public Function Run(program As String, ParamArray args As String()) As String
        Using p = Start(program, args)
            Return p.Finish()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Root, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

''' <summary>A running console program: lines typed into it, and all it writes (output and errors).</summary>
Public Class Running
    Implements IDisposable

    Public ReadOnly Process As Process
    Private ReadOnly _output As New StringBuilder
    Private _seen As Integer

    Public Sub New(p As Process)
        Process = p
        For Each reader In {p.StandardOutput, p.StandardError}
            Dim r = reader
            Dim t As New Threading.Thread(
                Sub()
                    Dim c = r.Read()
                    While c >= 0
                        SyncLock _output
                            _output.Append(ChrW(c))
                        End SyncLock
                        c = r.Read()
                    End While
                End Sub) With {.IsBackground = True}
            t.Start()
        Next
    End Sub

    Public ReadOnly Property Output As String
        Get
            SyncLock _output
                Return _output.ToString
            End SyncLock
        End Get
    End Property

    Public Sub Type(line As String)
        Process.StandardInput.WriteLine(line)
        Process.StandardInput.Flush()
    End Sub

    ''' <summary>
    ''' Waits until the output written since the last wait holds the text; returns that output.
    ''' </summary>
    Public Function WaitFor(text As String, Optional timeoutMs As Integer = 30000) As String
        Dim stopAt = Date.Now.AddMilliseconds(timeoutMs)
        Do
            Dim all = Output
            Dim at = all.IndexOf(text, _seen, StringComparison.Ordinal)
            If at >= 0 Then
                Dim since = all.Substring(_seen, at + text.Length - _seen)
                _seen = at + text.Length
                Return since
            End If
            If Date.Now > stopAt Then Throw New TimeoutException($"'{text}' not seen in:{vbLf}{all.Substring(_seen)}")
            Threading.Thread.Sleep(50)
        Loop
    End Function

    ''' <summary>Types the line and waits for the next prompt; returns what the command wrote.</summary>
    Public Function Command(line As String, Optional prompt As String = "> ") As String
        Type(line)
        Return WaitFor(prompt)
    End Function

    ''' <summary>Repeats a command until what it writes holds text.</summary>
    Public Function CommandUntil(line As String, text As String, Optional timeoutMs As Integer = 60000) As String
        Dim stopAt = Date.Now.AddMilliseconds(timeoutMs)
        Do
            Dim result = Command(line)
            If result.Contains(text) Then Return result
            If Date.Now > stopAt Then Throw New TimeoutException($"'{text}' not seen in:{vbLf}{result}")
            Threading.Thread.Sleep(500)
        Loop
    End Function

    ''' <summary>Ends the input, waits for the program to end and returns all it wrote.</summary>
    Public Function Finish(Optional timeoutMs As Integer = 30000) As String
        Process.StandardInput.Close()
        If Not Process.WaitForExit(timeoutMs) Then Throw New TimeoutException("still running:" & vbLf & Output)
        Process.WaitForExit()
        Return Output
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Process.HasExited Then Process.Kill()
        Process.Dispose()
    End Sub
End Class
