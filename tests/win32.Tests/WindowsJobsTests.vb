Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports obrenix.lib
Imports Xunit

''' <summary>
''' The obrenix.lib jobs that call Windows DLLs, run against the stubs/win32 stand-ins.
''' </summary>
Public Class WindowsJobsTests

    <Fact>
    Public Sub LogonSessionSIDIsTheLogonSIDOfTheUnixSession()
        ' The value must be S-1-5-5-0- followed by one decimal number.
        Assert.Matches("^S-1-5-5-0-\d+$", LogonSessionSID.Current.Value)
    End Sub

    <Fact>
    Public Sub SetTopMostAndScreenSaver()
        Misc.SetTopMost(New IntPtr(&H2A))
        ' A nonzero window handle is accepted, and a zero handle raises a Win32Exception with
        ' native code 1400.
        Assert.Equal(1400, Assert.Throws(Of Win32Exception)(Sub() Misc.SetTopMost(IntPtr.Zero)).NativeErrorCode)
        Assert.False(Misc.IsScreenSaverRunning())
    End Sub

    <Fact>
    Public Sub MiniDumpWritesTheProcessDump()
        ' GetTempFileName creates an empty file, which the Finally deletes even when an assertion
        ' fails.
        Dim file = Path.GetTempFileName()
        Try
            MiniDump.MiniDumpToFile(file)
            ' Decoding as ASCII lets text assertions find the MDMP signature and the tab-separated
            ' Pid line for the current process.
            Dim text = Encoding.ASCII.GetString(IO.File.ReadAllBytes(file))
            Assert.StartsWith("MDMP", text)
            Assert.Contains($"Pid:{vbTab}{Process.GetCurrentProcess().Id}{vbLf}", text)
        Finally
            IO.File.Delete(file)
        End Try
        ' An empty path is rejected with ArgumentNullException.
        Assert.Throws(Of ArgumentNullException)(Sub() MiniDump.MiniDumpToFile(""))
    End Sub

    <Fact>
    Public Sub UserAgentIsKept()
        UserAgent.AsString = "evtera/1.0 (test)"
        Assert.Equal("evtera/1.0 (test)", UserAgent.AsString)
        ' An empty agent raises a Win32Exception, while Nothing is refused with
        ' ArgumentNullException.
        Assert.Throws(Of Win32Exception)(Sub() UserAgent.AsString = "")
        Assert.Throws(Of ArgumentNullException)(Sub() UserAgent.AsString = Nothing)
    End Sub

    ''' <summary>
    ''' Linux has no Windows computer SID: the call completes with none.
    ''' </summary>
    <Fact>
    Public Sub ComputerSIDIsNoneHere()
        ' Fetch returns Nothing rather than throwing.
        Assert.Null(ComputerSID.Fetch())
    End Sub

End Class
