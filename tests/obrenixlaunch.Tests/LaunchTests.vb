Imports Xunit

Public Class LaunchTests
    ' Runs obrenixlaunch.dll (copied beside the tests) with dotnet; returns its exit code and all output,
    ' including that of the program it launched.
    Private Shared Function Run(ParamArray args As String()) As (Code As Integer, Output As String)
        ' Only standard output is redirected. The launched program inherits that stream, so its
        ' output arrives in the same text.
        Dim psi As New ProcessStartInfo("dotnet") With {.RedirectStandardOutput = True}
        ' ArgumentList passes each argument separately, so "a b" reaches the launcher as one
        ' argument without manual quoting.
        psi.ArgumentList.Add(IO.Path.Combine(AppContext.BaseDirectory, "obrenixlaunch.dll"))
        For Each a In args : psi.ArgumentList.Add(a) : Next
        Using p = Process.Start(psi)
            ' Reading to the end before WaitForExit keeps the child from blocking on a full output
            ' pipe.
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return (p.ExitCode, output)
        End Using
    End Function

    <Fact>
    Public Sub WaitsForThePidThenLaunchesWithArgumentsIntact()
        ' The launcher must wait for this two-second sleep to end before launching, which is why
        ' HasExited is True once Run returns.
        Using sleeper = Process.Start("sleep", "2")
            ' "sh" fills $0, so "$@" is "a b" and "c". The output [a b][c] proves the spaced
            ' argument was not split.
            Dim r = Run("-waitfor=" & sleeper.Id, "/bin/sh", "-c", "printf '[%s]' ""$@""", "sh", "a b", "c")
            Assert.Equal(0, r.Code)
            Assert.True(sleeper.HasExited)
            Assert.Contains("[a b][c]", r.Output)
        End Using
    End Sub

    <Fact>
    Public Sub RulesAndErrorPaths()
        Dim syntax = "[-waitfor=pid] filename [args] [-help]"
        ' With no arguments the launcher exits with 1, prints the reason and then the syntax line.
        Dim r = Run()
        Assert.Equal(1, r.Code) : Assert.Contains("filename is required", r.Output) : Assert.Contains(syntax, r.Output)
        r = Run("-waitfor=abc", "/bin/true")
        Assert.Equal(1, r.Code) : Assert.Contains("must be numeric", r.Output) : Assert.Contains(syntax, r.Output)
        ' Both help switches print the syntax and exit with 0.
        For Each h In {"-help", "-?"}
            r = Run(h)
            Assert.Equal(0, r.Code) : Assert.Contains(syntax, r.Output)
        Next
        ' Integer.MaxValue serves as a pid with no process behind it. The launcher reports this
        ' and still launches, so echo's output, newline included, follows.
        r = Run("-waitfor=" & Integer.MaxValue, "/bin/echo", "launched")
        Assert.Equal(0, r.Code) : Assert.Contains("is not running", r.Output) : Assert.Contains("launched" & vbLf, r.Output)
    End Sub
End Class
