Imports System.Globalization
Imports System.Security.Principal
Imports belvotia.lib
Imports belvotia.lib.ISM
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Microsoft.SqlServer.Types
Imports obrenix.lib
Imports Xunit
Imports ISMMessage = belvotia.lib.ISM.Message

''' <summary>
''' The text form that messages take on the bridge (GetPayloadParts as text, read back by
''' Create(String())), and the shrinking that makes alerts and attends fit an IRC line.
''' </summary>
Public Class TextFormTests
    Inherits WithAHub

    ''' <summary>
    ''' The two SIDs are distinct, so the test can tell which one shrinking replaced and that the
    ''' original message kept its own.
    ''' </summary>
    Private Shared ReadOnly Raiser As New SecurityIdentifier("S-1-5-21-1111111111-2222222222-3333333333-1001")
    Private Shared ReadOnly Responder As New SecurityIdentifier("S-1-5-21-1111111111-2222222222-3333333333-1002")

    Private Shared Function Emergency() As ISMMessage.Emergency
        Return ISMMessage.Emergency.Prepare(Guid.NewGuid, "customalert.default", Raiser, "Reception", 2, AssistanceGroupIdList.Parse("1,3"), "alice",
                                            SpatialReferenceId.GPS, SqlGeography.Parse("POINT (-0.1276 51.5072)"), "+44 20 7946 0000", evtera.lib.Misc.Platforms.Windows)
    End Function

    ''' <summary>
    ''' The responder has no position (SpatialReferenceId.Null and SqlGeography.Null). The round
    ''' trip therefore also covers a null geography beside a real one.
    ''' </summary>
    Private Shared Function Attending() As ISMMessage.AttendingEmergency
        Return ISMMessage.AttendingEmergency.Prepare(Guid.NewGuid, "customalert.default", station_settings.Fetch.DeviceId, Raiser, "Reception", 2,
                                                     AssistanceGroupIdList.Parse("1,3"), Responder, "Back office", "alice", "bob",
                                                     SpatialReferenceId.GPS, SqlGeography.Parse("POINT (-0.1276 51.5072)"), SpatialReferenceId.Null, SqlGeography.Null,
                                                     "+44 20 7946 0000", "+44 20 7946 0001", evtera.lib.Misc.Platforms.Windows, evtera.lib.Misc.Platforms.Android)
    End Function

    Private Shared Function Texts(msg As IInterStationMessage) As String()
        ' Each payload part is converted with the invariant culture, so numbers and dates read the
        ' same under any thread culture. The cast throws if GetPayloadParts returns anything other
        ' than an Object array.
        Return CType(msg.GetPayloadParts, Object()).Select(Function(p) Convert.ToString(p, CultureInfo.InvariantCulture)).ToArray
    End Function

    Public Shared ReadOnly Property Messages As IEnumerable(Of Object())
        Get
            ' MemberData needs one Object array per case, so each of the six message names is
            ' wrapped in a one-element array.
            Return {"Emergency", "AttendingEmergency", "EmergencyOver", "Count", "ARCount", "Refresh"}.Select(Function(n) New Object() {n})
        End Get
    End Property

    <Theory>
    <MemberData(NameOf(Messages))>
    Public Sub EachMessageComesBackFromItsTextForm(name As String)
        Dim msg As IInterStationMessage
        Select Case name
            Case "Emergency" : msg = Emergency()
            Case "AttendingEmergency" : msg = Attending()
            Case "EmergencyOver" : msg = ISMMessage.EmergencyOver.Prepare(Guid.NewGuid, "Reception")
            Case "Count" : msg = ISMMessage.Count.Prepare(4, 2)
            Case "ARCount" : msg = ISMMessage.AvailableResponderCount.Prepare("#site10001", 7)
            Case Else
                Dim r = ISMMessage.Refresh.Prepare(evtera.lib.Misc.RefreshOptions.SiteSettings)
                ' The settings text holds CRLF line breaks and a non-ASCII character, which the
                ' text form must carry without any raw line break in a part.
                r.SiteConfigurationSettings = "<site_settings>" & vbCrLf & "  <name>Héllo</name>" & vbCrLf & "</site_settings>"
                r.SiteConfigurationLastModified = New Date(2024, 5, 6, 7, 8, 9)
                msg = r
        End Select
        Dim parts = Texts(msg)
        ' No part may contain CR, LF or ¬. The offending part is given as the assertion message.
        Assert.All(parts, Sub(p) Assert.False(p.Contains(vbCr) OrElse p.Contains(vbLf) OrElse p.Contains("¬"), p))

        ' A fresh instance made by the parameterless constructor is filled from the text parts.
        ' The comparison is then between the two text forms, not between the objects.
        Dim back = CType(Activator.CreateInstance(msg.GetType), IInterStationMessage)
        back.Create(parts)
        Assert.Equal(parts, Texts(back))
    End Sub

    <Fact>
    Public Sub ShrinkingCutsTheFieldsInTheirOrderOnACopy()
        ' nothing to save: the message itself, not marked
        Dim e = Emergency()
        ' Asking to save 0 returns the very same instance, and it is not marked as shrunk.
        Assert.Same(e, CType(e, IShrinkableMessage).Shrink(0))

        ' the SID goes first; when that saves enough, nothing else is cut
        Dim small = CType(CType(e, IShrinkableMessage).Shrink(10), ISMMessage.Emergency)
        Assert.NotSame(e, small)
        Assert.True(small.HasBeenShrunken)
        Assert.False(e.HasBeenShrunken)
        Assert.Equal(Raiser, e.RaisedBySessionId)
        Assert.Equal(WellKnownSID.Nobody, small.RaisedBySessionId)
        Assert.Equal({e.ContactTelephoneNumber, e.Username}, {small.ContactTelephoneNumber, small.Username})

        ' then the telephone number, then the user name; never the location
        e.Username = New String("u"c, 40)
        ' Saving 70 needs more than the SID, so both the phone number and the user name end up cut
        ' with "...".
        Dim large = CType(CType(e, IShrinkableMessage).Shrink(70), ISMMessage.Emergency)
        Assert.Contains("...", large.ContactTelephoneNumber)
        Assert.Contains("...", large.Username)
        Assert.Equal("Reception", large.AtLocationName)
        ' The test expects the last text part to read Y for a shrunken message, so the mark
        ' travels in the text form.
        Assert.Equal("Y", Texts(large).Last)

        ' an attend: both SIDs, then the raiser's phone and name, the responder's phone, name and location
        Dim a = Attending()
        ' A 60-character responder location lets a saving of 120 reach the last field in the
        ' attend's order.
        a.ResponseFromLocationName = New String("l"c, 60)
        Dim cut = CType(CType(a, IShrinkableMessage).Shrink(120), ISMMessage.AttendingEmergency)
        Assert.Equal({WellKnownSID.Nobody, WellKnownSID.Nobody}, {cut.RaisedBySessionId, cut.ResponseFromSessionSID})
        Assert.Contains("...", cut.RaisedByPhoneNumber)
        Assert.Contains("...", cut.RespondersPhoneNumber)
        Assert.Contains("...", cut.ResponseFromLocationName)
        ' User names, the raiser's location and the category are never cut, even when the
        ' responder's location is.
        Assert.Equal({"alice", "bob", "Reception", "customalert.default"}, {cut.RaisedByUserName, cut.ResponseFromUserName, cut.RaisedByLocationName, cut.CategoryName})
        Assert.True(cut.HasBeenShrunken)
        ' The original attend keeps its responder SID, so shrinking worked on a copy.
        Assert.Equal(Responder, a.ResponseFromSessionSID)
    End Sub
End Class
