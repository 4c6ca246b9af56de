Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports obrenix.extension
Imports obrenix.lib
Imports Xunit

Public Class HelperTests

    <Fact>
    Public Sub CompressedDataRoundTrips()
        ' 10000 repeats of one letter compress well below 200 bytes. The trailing ü checks that
        ' non-ASCII text survives the round trip.
        Dim text = New String("x"c, 10000) & "ü"
        Dim c = CompressedData.FromString(text)
        Assert.True(c.Bytes.Length < 200)
        Assert.Equal(text, New CompressedData(c.Bytes).ToUnZippedString())
        Assert.Equal(New Byte() {1, 2, 3}, CompressedData.FromBytes(New Byte() {1, 2, 3}).ToUnZippedBytes())
        ' Bytes that were never compressed cannot be unzipped and must throw.
        Assert.ThrowsAny(Of Exception)(Function() New CompressedData(New Byte() {1, 2, 3}).ToUnZippedBytes())
    End Sub

    <Fact>
    Public Sub HexStringParsesAndRejectsMalformedText()
        ' Parsing ignores letter case. Odd-length text ("abc") and non-hex digits ("zz") raise
        ' FormatException.
        Assert.Equal(New Byte() {0, 255, 16}, New HexString("00fF10").Value)
        Assert.Equal("00FF10", New HexString(New Byte() {0, 255, 16}).ToString().ToUpperInvariant())
        Assert.Throws(Of FormatException)(Function() New HexString("abc"))
        Assert.Throws(Of FormatException)(Function() New HexString("zz"))
    End Sub

    <Fact>
    Public Sub CommandLineSplitsOnUnquotedSpaces()
        ' The double space yields no empty token. The quoted path stays whole with its quotes
        ' removed, and an unclosed quote is refused.
        Assert.Equal({"rule", "C:\Program Files\x.exe", "desc"}, ParseLikeACommandLine("rule  ""C:\Program Files\x.exe"" desc"))
        Assert.Throws(Of ArgumentException)(Function() ParseLikeACommandLine("a ""b"))
    End Sub

    <Fact>
    Public Sub EllipsizeShortensByTheDifference()
        ' Shortening 20 characters by 8 gives 12, with "..." inside. A string too short to
        ' shorten, like "abc" by 2, comes back unchanged.
        Dim s = EllipsizeByDiff("abcdefghijklmnopqrst", 8)
        Assert.Equal(12, s.Length)
        Assert.Contains("...", s)
        Assert.Equal("abc", EllipsizeByDiff("abc", 2))
        ' In UTF-8, "aü" is 3 bytes and "a" is 1, so the difference is 2.
        Assert.Equal(2, DifferenceInBytes("aü", "a"))
        Assert.Equal(0, NumDecimalPlaces("12"))
        Assert.Throws(Of ArgumentException)(Function() NumDecimalPlaces("twelve"))
    End Sub

    <Fact>
    Public Sub DateHelperBorrowsMonthsAndYears()
        Dim y, m, d As Integer
        ' The end day (10) is below the start day (20), so a month is borrowed: 10 + 29 (the month
        ' before the end) - 20 = 19 days. The end month (3) minus 1, less 5, is -3; borrowing a
        ' year gives 9 months and drops the years from 24 to 23.
        DateHelper.Age(#5/20/2000#, #3/10/2024#, y, m, d)
        Assert.Equal({23, 9, 19}, {y, m, d})
        Dim t As New DateTime(2024, 1, 2, 3, 4, 5, DateTimeKind.Local)
        ' A Local-kind time at whole seconds survives the trip through Unix time unchanged.
        Assert.Equal(t, DateHelper.UNIXTimeToDateTime(DateHelper.DateTimeToUNIXTime(t)))
        Assert.Throws(Of ArgumentNullException)(Function() DateHelper.JavascriptDateObjectToDotNetDateTime(Nothing))
    End Sub

    <Fact>
    Public Sub CopyDirectoryCopiesRecursivelyAndRaisesAnEventPerFile()
        ' A GUID-named folder keeps runs apart. The "sub" folder checks that copying recurses.
        Dim src = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Dim dst = src & "-copy"
        Directory.CreateDirectory(Path.Combine(src, "sub"))
        File.WriteAllText(Path.Combine(src, "a.txt"), "a")
        File.WriteAllText(Path.Combine(src, "sub", "b.txt"), "b")
        Dim copied As New List(Of String)
        ' The delegate is kept in a variable so RemoveHandler detaches exactly this one.
        ' FileCopied is a shared event, so a handler left attached would run in other tests.
        Dim handler As IoHelper.FileCopiedEventHandler = Sub(e) copied.Add(Path.GetFileName(e.DestinationFileName))
        AddHandler IoHelper.FileCopied, handler
        Try
            IoHelper.CopyDirectory(src, dst, True, False)
            Assert.Equal("b", File.ReadAllText(Path.Combine(dst, "sub", "b.txt")))
            ' The event order is not fixed, so names are sorted before comparing.
            Assert.Equal({"a.txt", "b.txt"}, copied.OrderBy(Function(x) x))
            Assert.Throws(Of IOException)(Sub() IoHelper.CopyDirectory(src, dst, False, False))
            Assert.Throws(Of DirectoryNotFoundException)(Sub() IoHelper.CopyDirectory(src & "-missing", dst, False, True))
        Finally
            RemoveHandler IoHelper.FileCopied, handler
            Directory.Delete(src, True)
            Directory.Delete(dst, True)
        End Try
    End Sub

    <Fact>
    Public Sub DebounceRunsOnlyTheLastAction()
        Dim ran As New List(Of Integer)
        ' Two calls within the 100 ms delay: only the last action runs. The 400 ms sleep lets it
        ' fire before Dispose.
        Using d As New DebounceHelper(100)
            d.Debounce(Sub() ran.Add(1))
            d.Debounce(Sub() ran.Add(2))
            Thread.Sleep(400)
        End Using
        Assert.Equal({2}, ran)
        Dim disposed As New DebounceHelper(10)
        disposed.Dispose()
        ' A disposed helper refuses new work.
        Assert.Throws(Of ObjectDisposedException)(Sub() disposed.Debounce(Sub() ran.Add(3)))
    End Sub

    <Fact>
    Public Sub ReaderWriterLockExtUpgradesAndTimesOut()
        ' Waits are capped at 100 ms, so the other thread's writer request below fails quickly
        ' instead of blocking.
        Dim l As New ReaderWriterLockExt With {.WaitTimeout = 100}
        l.AcquireReaderLock()
        ' The upgrade returns a cookie, and passing it back to DowngradeFromWriterLock restores
        ' the reader lock.
        Dim cookie = l.UpgradeToWriterLock()
        Assert.True(l.IsWriterLockHeld())
        l.DowngradeFromWriterLock(cookie)
        Assert.True(l.IsReaderLockHeld())
        Dim failure As Exception = Nothing
        Dim other As New Thread(Sub()
                                    Try
                                        l.AcquireWriterLock()
                                    Catch ex As Exception
                                        failure = ex
                                    End Try
                                End Sub)
        other.Start()
        other.Join()
        ' While this thread holds a reader lock, the other thread's writer request times out, and
        ' the failure must be exactly ApplicationException.
        Assert.IsType(Of ApplicationException)(failure)
        l.ReleaseReaderLock()
    End Sub

    <Fact>
    Public Sub StringDictionaryEqualComparesKeysAndValues()
        ' StringDictionary keys ignore case, so "port" and "PORT" are the same key. Equality then
        ' depends on the values, and Nothing never equals a dictionary.
        Dim a As New StringDictionary From {{"port", "COM1"}}
        Dim b As New StringDictionary From {{"PORT", "COM1"}}
        Assert.True(Misc.StringDictionaryEqual(a, b))
        b("port") = "COM2"
        Assert.False(Misc.StringDictionaryEqual(a, b))
        Assert.False(Misc.StringDictionaryEqual(a, Nothing))
    End Sub

    <Fact>
    Public Sub TcpTraceListenerSendsLinesToConnectedClients()
        ' Binding to port 0 lets the system pick a free port. The listener is stopped so
        ' TcpTraceListener can take that port.
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        Using listener As New TcpTraceListener(port.ToString()), client As New TcpClient()
            client.Connect(IPAddress.Loopback, port)
            ' Gives the listener time to accept the client before writing, so the line has someone
            ' to go to.
            Thread.Sleep(300)
            listener.WriteLine("alarm raised")
            Using r As New StreamReader(client.GetStream())
                Assert.Equal("alarm raised", r.ReadLine())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub IniFileAndAddressExtensionsReadLegacyConfiguration()
        Dim path = IO.Path.GetTempFileName()
        ' Spaces around "=" are trimmed, and the comment line is skipped.
        File.WriteAllLines(path, {"[config]", "ClientVer = 2.1", "; a comment", "[Networks]", "Broadcast1=10.0.0.255"})
        Dim ini As New IniFile(path)
        ' Section and key names ignore case. A key looked up in the wrong section falls back to
        ' the default.
        Assert.Equal("2.1", ini.GetString("CONFIG", "clientver", ""))
        Assert.Equal("none", ini.GetString("Networks", "ClientVer", "none"))
        File.Delete(path)
        Assert.True(IPAddress.Parse("127.0.0.1").IsLoopback())
        Assert.True(IPAddress.Parse("169.254.3.4").IsLinkLocal())
        Assert.True(IPAddress.Broadcast.IsBroadcastToCurrentNetwork())
        Assert.False(IPAddress.Parse("10.0.0.255").IsBroadcastToCurrentNetwork())
    End Sub

    <Fact>
    Public Sub BrowserFeaturesWritesThePerUserSwitch()
        Dim f As New BrowserFeatures()
        ' The value is written under the current user's FeatureControl key, named by the running
        ' process's file name, which is where the test then reads it back.
        f.Set(BrowserFeatures.FEATURE_BROWSER_EMULATION, 11000)
        Dim exe = Path.GetFileName(Process.GetCurrentProcess().MainModule.FileName)
        Using k = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Internet Explorer\Main\FeatureControl\" & BrowserFeatures.FEATURE_BROWSER_EMULATION)
            Assert.Equal(11000, k.GetValue(exe))
        End Using
        ' An empty feature name is refused with ArgumentNullException.
        Assert.Throws(Of ArgumentNullException)(Sub() f.Set("", 1))
    End Sub
End Class
