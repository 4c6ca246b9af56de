Imports System.Net
Imports System.Net.NetworkInformation
Imports belvotia.lib.ISM
Imports evtera.lib
Imports Xunit

Public Class IsmTests

    ''' <summary>
    ''' A Count with fixed values, used to check a round trip through the wire format.
    ''' </summary>
    Private Shared Function Counted() As Message.Count
        Return New Message.Count With {.WindowsStations = 3, .MobileStations = 1,
            .StationId = PhysicalAddress.Parse("00155D012345"), .StationIP = IPAddress.Parse("192.0.2.7")}
    End Function

    <Fact>
    Public Sub TheHeaderCarriesTheSenderItsFlagsAndItsSite()
        Dim msg = Counted()
        ' Setting the relayed header flag is what makes Relayed true.
        msg.HeaderFlags = ISM.Options.RelayedFromSubnet
        Assert.True(msg.Relayed)
        ' Without a site, the message decodes for the listener of site 10002 as well.
        msg.SiteSpecific = False
        Dim data = Wire.ToBytes(msg)
        ' The encoded Count is 31 bytes; the six bytes from offset 15 hold the header's site, as
        ' overwritten below.
        Assert.Equal(23 + 8, data.Length)

        Dim back = Assert.IsType(Of Message.Count)(Wire.FromBytes(data, New SiteId("10002")))
        Assert.Equal({3, 1}, {back.WindowsStations, back.MobileStations})
        Assert.Equal(msg.StationId, back.StationId)
        Assert.Equal(msg.StationIP, back.StationIP)
        Assert.True(back.Relayed)

        ' a site in the header: only that site's listeners, and those of all sites, take it
        Array.Copy(Wire.SiteToBytes(New SiteId("10001")), 0, data, 15, 6)
        Assert.Null(Wire.FromBytes(data, New SiteId("10002")))
        ' "010001" and "10001" name the same site here, so the leading zero still matches.
        Assert.NotNull(Wire.FromBytes(data, New SiteId("010001")))
        Assert.NotNull(Wire.FromBytes(data, SiteId.AllSites))

        ' a type with no class, and a cut payload
        data(0) = ISM.MessageType.CheckSiteSettings
        Assert.Null(Wire.FromBytes(data, SiteId.AllSites))
        ' Cut to 25 of the 31 bytes, the payload is incomplete and decoding throws.
        Assert.Throws(Of IO.InvalidDataException)(Function() Wire.FromBytes(data.Take(25).ToArray, SiteId.AllSites))
    End Sub

    <Fact>
    Public Sub RepeatedDatagramsAreDuplicatesOnlyFromTheSameSenderWithinThePeriod()
        Using filter As New FilterByEP
            Dim ep As New IPEndPoint(IPAddress.Parse("192.0.2.7"), 999)
            Dim hash = {1, 2, 3}.Select(Function(i) CByte(i)).ToArray
            Dim t = Date.Now
            ' Same hash from the same endpoint: a duplicate 250 ms later, but not after 3 s. A
            ' different hash or port is never a duplicate, so the period lies between 250 ms and 3
            ' s.
            Assert.False(filter.IsDuplicate(ep, hash, t))
            Assert.True(filter.IsDuplicate(ep, hash, t.AddMilliseconds(250)))
            Assert.False(filter.IsDuplicate(ep, {CByte(9)}, t.AddMilliseconds(500)))
            Assert.False(filter.IsDuplicate(New IPEndPoint(ep.Address, 1000), hash, t.AddMilliseconds(500)))
            Assert.False(filter.IsDuplicate(ep, hash, t.AddSeconds(3)))
        End Using
    End Sub
End Class
