Imports System.Security.Cryptography
Imports System.Text
Imports obrenix.lib
Imports Xunit

Public Class CryptoTests
    ''' <summary>
    ''' 32 ASCII bytes, which gives a 256-bit key.
    ''' </summary>
    Private ReadOnly _key As Byte() = Encoding.ASCII.GetBytes("0123456789abcdef0123456789abcdef")

    <Fact>
    Public Sub HighlyCompatibleCryptoRoundTripsWithAFreshIvEachTime()
        ' Encrypting the same text twice must give different bytes, because each call draws a new
        ' IV. A five-character text comes out as 32 bytes.
        Dim a = HighlyCompatibleCrypto.Encrypt("hello", _key)
        Dim b = HighlyCompatibleCrypto.Encrypt("hello", _key)
        Assert.Equal(32, a.Length)
        Assert.NotEqual(a, b)
        Assert.Equal("hello", HighlyCompatibleCrypto.Decrypt(a, _key))
        ' Input of 15 bytes is refused on decryption, and an explicit IV of 8 bytes is refused on
        ' encryption.
        Assert.Throws(Of ArgumentException)(Function() HighlyCompatibleCrypto.Decrypt(New Byte(14) {}, _key))
        Assert.Throws(Of ArgumentException)(Function() HighlyCompatibleCrypto.Encrypt("x", New Byte(7) {}, _key))
    End Sub

    <Fact>
    Public Sub AuthenticatedCryptoRoundTripsAndRejectsTampering()
        Dim sealed = HighlyCompatibleAuthenticatedCrypto.Encrypt("licence", _key)
        Assert.Equal("licence", HighlyCompatibleAuthenticatedCrypto.Decrypt(sealed, _key))

        ' Flipping the lowest bit of the last byte must make decryption fail with a message about
        ' the signature rather than returning altered text.
        sealed(sealed.Length - 1) = sealed(sealed.Length - 1) Xor CByte(1)
        Dim ex = Assert.Throws(Of Exception)(Function() HighlyCompatibleAuthenticatedCrypto.Decrypt(sealed, _key))
        Assert.Contains("signature", ex.Message)
        ' A 31-byte input is refused outright.
        Assert.Throws(Of Exception)(Function() HighlyCompatibleAuthenticatedCrypto.Decrypt(New Byte(30) {}, _key))
    End Sub

    <Fact>
    Public Sub TripleDESRoundTripsOnlyWithTheSamePasswordAndSalt()
        Dim data = Encoding.UTF8.GetBytes("a secret of some length")
        ' Only the same password and salt recover the data. ThrowsAny accepts any
        ' CryptographicException subtype for the wrong password.
        Dim enc = TripleDESHelper.Encrypt("pw", "saltsalt", data)
        Assert.Equal(data, TripleDESHelper.Decrypt("pw", "saltsalt", enc))
        Assert.ThrowsAny(Of CryptographicException)(Function() TripleDESHelper.Decrypt("other", "saltsalt", enc))
    End Sub

    <Fact>
    Public Sub TimeSensitiveTokenRoundTripsAndChecksTheWindow()
        ' This token key is 24 bytes, unlike the 32-byte key above.
        Dim key = Encoding.ASCII.GetBytes("0123456789abcdef01234567")
        ' The 500 ms do not survive the round trip: the decrypted timestamp holds whole seconds,
        ' yet the token still equals the original.
        Dim t As New TimeSensitiveSecurityToken(New DateTime(2024, 5, 6, 7, 8, 9, 500), New Uri("http://station.example/"))
        Dim back = TimeSensitiveSecurityToken.Decrypted(t.Encrypted(key), key)
        Assert.Equal(t, back)
        Assert.Equal(New DateTime(2024, 5, 6, 7, 8, 9), back.Timestamp)

        ' The tokens are 30 s apart, which passes a one-minute window and fails a ten-second one.
        ' A different host fails even with equal times.
        Dim later As New TimeSensitiveSecurityToken(t.Timestamp.AddSeconds(30), t.Host)
        Assert.True(t.CloseEnoughTo(later, TimeSpan.FromMinutes(1)))
        Assert.False(t.CloseEnoughTo(later, TimeSpan.FromSeconds(10)))
        Assert.False(t.CloseEnoughTo(New TimeSensitiveSecurityToken(t.Timestamp, New Uri("http://other.example/")), TimeSpan.FromMinutes(1)))
        Assert.Throws(Of ArgumentException)(Function() TimeSensitiveSecurityToken.FromString("not a token at all, really"))
        ' The host must be an absolute URI; a relative one is refused by the constructor.
        Assert.Throws(Of ArgumentException)(Function() New TimeSensitiveSecurityToken(Now, New Uri("relative", UriKind.Relative)))
    End Sub

    <Fact>
    Public Sub MD5HelperHashesBytesAndFilesAlike()
        Dim data = Encoding.UTF8.GetBytes("abc")
        ' GetTempFileName creates an empty file, which is then filled with the same three bytes so
        ' file and array hashes can be compared.
        Dim path = IO.Path.GetTempFileName()
        IO.File.WriteAllBytes(path, data)
        Assert.True(MD5Helper.AreEqual(MD5Helper.CalculateBytes(data), MD5Helper.CalculateBytes(path)))
        ' The standard MD5 digest of "abc". ToString is uppercased first, since its letter case is
        ' not fixed.
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", New HexString(MD5Helper.CalculateBytes(data)).ToString().ToUpperInvariant())
        Assert.False(MD5Helper.AreEqual(MD5Helper.CalculateBytes(data), MD5Helper.CalculateBytes(New Byte() {})))
        IO.File.Delete(path)
    End Sub
End Class
