Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports evtera.lib
Imports GMap.NET
Imports Microsoft.VisualBasic.Logging
Imports Xunit

Public Class MiscJobsTests
    Inherits InTempFolders

    <Fact>
    Public Sub AJokerIsInPlayForItsDurationAndSurvivesFileAndWire()
        ' A fresh folder has no saved joker, so nothing is in play.
        Assert.False(Joker.FromFile().InPlay)
        Dim pinned = Joker.Play(TimeSpan.FromMinutes(10))
        Assert.True(pinned.InPlay)
        pinned.Save()
        ' Save followed by FromFile round-trips to the same string.
        Assert.Equal(pinned.ToString(), Joker.FromFile().ToString())
        ' The relative form keeps WhenPlayed to within a second either side and keeps the Duration
        ' exactly.
        Dim relayed = Joker.FromRelativeString(pinned.ToRelativeString())
        Assert.InRange(relayed.WhenPlayed, pinned.WhenPlayed.AddSeconds(-1), pinned.WhenPlayed.AddSeconds(1))
        Assert.Equal(pinned.Duration, relayed.Duration)

        ' The start is given in local time as yyyyMMddHHmmss. The test pairs a start 11 minutes
        ' back with a duration of 600, which must no longer be in play.
        Dim lapsed = Joker.FromString("A+" & Date.Now.AddMinutes(-11).ToString("yyyyMMddHHmmss") & "+600")
        Assert.False(lapsed.InPlay)
        Assert.True(pinned.Trumps(lapsed))
        Assert.True(lapsed.TrumpedBy(pinned))
        ' A string starting "R+" is refused by FromString, and a relative string with only two
        ' fields is refused too.
        Assert.Throws(Of FormatException)(Function() Joker.FromString("R+1+600"))
        Assert.Throws(Of FormatException)(Function() Joker.FromRelativeString("R+1"))
    End Sub

    <Fact>
    Public Sub JustTestingTurnsForRealWhenItsFiveMinutesRunOut()
        Dim mode As New ModeController(Misc.Classifications.JustTesting)
        ' JustTesting with no end defaults to lasting until about five minutes from now, checked
        ' between 4.9 and 5 minutes.
        Assert.InRange(mode.LastsUntil.Value, Date.UtcNow.AddMinutes(4.9), Date.UtcNow.AddMinutes(5))
        ' An end that has already passed turns the mode into ForReal and clears LastsUntil.
        Dim lapsed As New ModeController(Misc.Classifications.JustTesting, Date.UtcNow.AddSeconds(-1))
        Assert.Equal(Misc.Classifications.ForReal, lapsed.Classification)
        Assert.Null(lapsed.LastsUntil)
        ' ForReal with an end date and JustTesting without one both throw ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() New ModeController(Misc.Classifications.ForReal, Date.UtcNow))
        Assert.Throws(Of ArgumentException)(Function() New ModeController(Misc.Classifications.JustTesting, Nothing))
    End Sub

    <Fact>
    Public Sub LocationNamesMatchIgnoringCaseAndSpacesAndHashAlike()
        Dim made As New LocationName("Reception")
        ' Matching trims spaces and ignores case, whether against another LocationName or a plain
        ' string.
        Dim typed As New LocationName(Nothing) With {.Value = " reception "}
        Assert.True(made.Equals(typed))
        Assert.True(made.Equals("RECEPTION"))
        Dim names As New LocationNameList From {{made, Nothing}}
        ' The dictionary lookup succeeds, so the hash code follows the same trimmed, case-free
        ' rule as Equals.
        Assert.True(names.ContainsKey(typed))
        ' HashedIntoGUID is the MD5 of the name's UTF-16 bytes. The 16-byte digest exactly fills a
        ' Guid.
        Assert.Equal(New Guid(MD5.Create().ComputeHash(Encoding.Unicode.GetBytes("Reception"))), made.HashedIntoGUID)
        ' '¬' is refused, the same character that IPM messages use to split fields. A name already
        ' in the given list is refused too.
        Assert.False(LocationName.Valid("a¬b"))
        Assert.False(LocationName.Valid("Kitchen", {"Kitchen"}))
    End Sub

    <Fact>
    Public Sub GeoCodingConvertsPointsAndReportsAFailedLookup()
        Dim p = GeoCoding.LatAndLongAndZToSQLGeography(51.50808, -0.12805, 12.3456)
        ' WKT puts longitude first, then latitude, then Z.
        Assert.Equal("POINT (-0.12805 51.50808 12.3456)", p.ToString())
        Dim rounded = GeoCoding.SqlGeographyPointRounded(p, 2)
        ' Rounding to 2 places: 51.50808 becomes 51.51, -0.12805 becomes -0.13, and 12.3456
        ' becomes 12.35.
        Assert.Equal({51.51, -0.13, 12.35}, {rounded.Lat.Value, rounded.Long.Value, rounded.Z.Value})
        ' A point built from a PointLatLng has no Z, and rounding keeps Z null.
        Assert.True(GeoCoding.SqlGeographyPointRounded(GeoCoding.PointLatLngToSQLGeography(New PointLatLng(1.234, 5.678)), 1).Z.IsNull)
        Dim ll = GeoCoding.SQLGeographyToPointLatLng(p)
        Assert.Equal({51.50808, -0.12805}, {ll.Lat, ll.Lng})
        Assert.True(GeoCoding.PointLatLngToSQLGeography(PointLatLng.Empty).IsNull)

        ' The failed lookup comes back as a GeoCodingException whose ToString is that fixed text.
        Dim ex = Assert.Throws(Of GeoCodingException)(Function() GeoCoding.ByGoogle().FromPostalCode("WC2N 5DN", "UK"))
        Assert.Equal("ERROR from GoogleMapProvider", ex.ToString())
    End Sub

    <Fact>
    Public Sub SharedFileListenersWriteIntoTheLogsFolder()
        Dim source As New TraceSource("evteralib.Tests", SourceLevels.All)
        Dim listener As New FileLogTraceListener("evtera-trace")
        source.Listeners.Add(listener)
        ' The listener is redirected into the logs folders before the trace is written. Close then
        ' flushes it before the files are read.
        Traces.finishSetupOfSharedListeners(source.Listeners)
        source.TraceEvent(TraceEventType.Warning, 7, "seen by the test")
        listener.Close()
        Dim logs = Directory.GetFiles(MyFolders.ApplicationLogs).Concat(Directory.GetFiles(MyFolders.UserLogs))
        ' The file may land in either logs folder. Its name ends with today's date, as
        ' -yyyy-MM-dd.log.
        Assert.Contains(logs, Function(f) f.EndsWith(Date.Today.ToString("-yyyy-MM-dd") & ".log") AndAlso File.ReadAllText(f).Contains("seen by the test"))
        ' 52428800 is 50 × 1024 × 1024, so the cap is 50 MiB.
        Assert.Equal(52428800L, listener.MaxFileSize)
    End Sub

    <Fact>
    Public Sub EventRecordsLandInTheEVTERALog()
        ' The event log is pointed into this test's Root, so it starts empty and holds exactly the
        ' two records written below.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & Path.Combine(Root, "eventlog"))
        Dim log As New MyEventLog
        Dim id = Guid.NewGuid()
        log.RecordServiceStart("belvotia")
        log.RecordEmergencyResponseReceived(id, "Reception", "Kitchen")
        Using el As New EventLog(MyEventLog.LOGNAME)
            Dim entries = el.Entries.Cast(Of EventLogEntry).ToList()
            Assert.Equal(2, entries.Count)
            Assert.Equal({1L, 5L}, {entries(0).InstanceId, entries(1).InstanceId})
            Assert.Equal({"belvotia"}, entries(0).ReplacementStrings)
            ' The record lists its replacement strings in the reverse order of the call:
            ' ("Reception", "Kitchen") is stored as {"Kitchen", "Reception"}. Data is the Guid's
            ' 16 bytes.
            Assert.Equal({"Kitchen", "Reception"}, entries(1).ReplacementStrings)
            Assert.Equal(id.ToByteArray(), entries(1).Data)
        End Using
    End Sub
End Class
