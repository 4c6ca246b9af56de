Imports System.Globalization
Imports System.Security.Cryptography

''' <summary>
''' Pairs a timestamp with second precision and an absolute URI. It round-trips through text and
''' through 3DES with a caller key, and compares tokens exactly or within a tolerance.
''' </summary>
Public Class TimeSensitiveSecurityToken

    Private _timestamp As DateTime
    Private _host As System.Uri

    ''' <summary>
    ''' Each ss writes two-digit seconds, yyyy four digits and the other fields two each: 6×2 + 4 +
    ''' 4×2 = 24 characters, which must equal DATE_PART_LEN.
    ''' </summary>
    Private Const DATE_PART_FORMAT As String = "ssyyyyssMMssddssHHssmmss"
    Private Const DATE_PART_LEN As Integer = 24

    Public Property Timestamp() As DateTime
        Get
            Return _timestamp
        End Get
        Set(ByVal value As DateTime)
            _timestamp = value
        End Set
    End Property

    Public Property Host() As Uri
        Get
            Return _host
        End Get
        Set(ByVal value As Uri)
            _host = value
        End Set
    End Property

    ''' <summary>
    ''' The rebuilt timestamp drops sub-second parts and the input's Kind, leaving Kind Unspecified.
    ''' </summary>
    Public Sub New(ByVal timestamp As DateTime, _
                   ByVal Host As System.Uri)

        If Host Is Nothing Then _
            Throw New ArgumentNullException("Host")
        If Not Host.IsAbsoluteUri Then _
            Throw New ArgumentException("Absolute URI required", "Host")

        ' scrub milliseconds since we cannot tolerate such inaccuracies
        _timestamp = New DateTime(timestamp.Year, timestamp.Month, timestamp.Day,
                                  timestamp.Hour, timestamp.Minute, timestamp.Second)
        _host = Host
    End Sub

    ''' <summary>
    ''' Reverses ToString: the first 24 characters are the date and the rest is the URI. A short
    ''' string, a bad date or a non-absolute URI all become ArgumentException "Invalid token".
    ''' </summary>
    Public Shared Function FromString(ByVal s As String) As TimeSensitiveSecurityToken

        If s Is Nothing Then _
            Throw New ArgumentNullException("s")

        If s.Length < DATE_PART_LEN Then
            Throw New ArgumentException("Invalid token", "s")
        End If

        Dim d As DateTime
        If Not DateTime.TryParseExact _
               (s.Substring(0, DATE_PART_LEN),
                DATE_PART_FORMAT,
                CultureInfo.InvariantCulture,
                DateTimeStyles.None,
                d) Then

            Throw New ArgumentException("Invalid token", "s")

        End If

        Dim u As Uri
        Try
            u = New System.Uri(s.Substring(DATE_PART_LEN))
        Catch ex As UriFormatException
            Throw New ArgumentException("Invalid token", "s")
        End Try

        FromString = New TimeSensitiveSecurityToken(d, u)

    End Function

    Public Overrides Function ToString() As String
        ' AbsoluteUri gives the canonical form, so text parsed and written again may differ from
        ' the input while still comparing equal.
        ToString = String.Format("{0:" & DATE_PART_FORMAT & "}{1}",
                                  _timestamp, _host.AbsoluteUri)
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As TimeSensitiveSecurityToken = TryCast(obj, TimeSensitiveSecurityToken)
        If other Is Nothing Then Return False
        ' Exact match to the second, plus Uri equality, which compares both hosts' full URIs.
        Equals = (DateTime.Compare(_timestamp, other.Timestamp) = 0) AndAlso
                 (Object.Equals(_host, other.Host))
    End Function

    Public Function CloseEnoughTo(ByVal other As TimeSensitiveSecurityToken,
                                  ByVal tolerance As TimeSpan) As Boolean
        If other Is Nothing Then _
            Throw New ArgumentNullException("other")

        ' Duration makes the gap absolute, so the argument order does not matter. With a 5-second
        ' tolerance, times 10:00:05 and 10:00:00 pass because the test is inclusive.
        CloseEnoughTo = Object.Equals(_host, other.Host) AndAlso
                        _timestamp.Subtract(other.Timestamp).Duration() <= tolerance
    End Function

    ''' <summary>
    ''' KeySize is taken from the key length in bits before Key is set, so the key must be a legal
    ''' 3DES length of 16 or 24 bytes. Zeros padding fills the last 8-byte block with zero bytes,
    ''' which Decrypted cuts off.
    ''' </summary>
    Private Shared Function CryptoEngine(key As Byte()) As TripleDESCryptoServiceProvider
        Return New TripleDESCryptoServiceProvider() With {
          .Mode = System.Security.Cryptography.CipherMode.ECB,
          .KeySize = key.Length * 8,
          .Padding = System.Security.Cryptography.PaddingMode.Zeros,
          .Key = key
        }
    End Function

    Public Function Encrypted(ByVal key As Byte()) As Byte()

        Dim p As ICryptoTransform = CryptoEngine(key).CreateEncryptor()
        ' Encrypted and Decrypted both use Encoding.Default, so a round trip needs the same
        ' default encoding on both sides.
        Dim s As Byte() = System.Text.Encoding.Default.GetBytes(ToString())
        Encrypted = p.TransformFinalBlock(s, 0, s.Length)

    End Function

    Public Shared Function Decrypted(ByVal data As Byte(),
                                     ByVal key As Byte()) As TimeSensitiveSecurityToken

        Dim p As ICryptoTransform = CryptoEngine(key).CreateDecryptor()
        Dim s As Byte() = p.TransformFinalBlock(data, 0, data.Length)
        ' The token text holds digits and URI characters only, so its first zero byte marks where
        ' the padding starts. Zeros padding is not removed on decryption, so data.Length equals
        ' the length of s.
        Dim ndx As Integer = Array.IndexOf(s, CByte(0))
        If ndx < 0 Then ndx = data.Length
        Decrypted = FromString(System.Text.Encoding.Default.GetString(s, 0, ndx))

    End Function
End Class
