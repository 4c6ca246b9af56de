' Entry point of a launcher that reads its switches, optionally blocks until a given process
' exits, then starts the requested file with the remaining arguments. Argument errors print the
' message plus the usage text and exit with code 1; any other exception is printed and also exits
' with 1.
Imports System.Diagnostics

Module main

    Private Sub WaitFor(pid As Integer)
        Console.WriteLine("Waiting for process {0} to terminate ...", pid)
        Try
            Dim p As Process = Process.GetProcessById(pid)
            p.WaitForExit()
        Catch ex As ArgumentException
            Console.WriteLine("Process {0} is not running!", pid)
        End Try
    End Sub

    Private Sub Launch(filename As String, arguments() As String)
        Dim startInfo As New ProcessStartInfo()
        startInfo.FileName = filename
        ' Each argument is added to ArgumentList on its own, so the runtime does the quoting; the
        ' quoted join printed below is only for display.
        If arguments.Length > 0 Then
            For Each argument As String In arguments
                startInfo.ArgumentList.Add(argument)
            Next
        End If


        Console.Write("Launching ")
        Console.Write(startInfo.FileName)
        If startInfo.ArgumentList.Count > 0 Then
            Console.Write(" ")
            Console.Write("""" & String.Join(""" """, arguments) & """")
        End If
        Console.WriteLine()


        Process.Start(startInfo)
    End Sub

    Public Sub Main()
        Try
            Dim switches As cmdLineSwitches
            Try

                switches = cmdLineSwitches.FromCommandLine()
            Catch ex As ArgumentException
                Console.WriteLine(ex.Message)
                Console.WriteLine(cmdLineSwitches.ExpectedSyntax())
                Environment.Exit(1)
            End Try

            If switches.ShowSyntax Then
                Console.WriteLine(cmdLineSwitches.ExpectedSyntax())
                Environment.Exit(0)
            End If

            If switches.WaitFor > 0 Then
                WaitFor(switches.WaitFor)
            End If

            Launch(switches.Filename, switches.Arguments.ToArray())

        Catch ex As Exception
            Console.WriteLine(ex)
            Environment.Exit(1)
        End Try

    End Sub

End Module
