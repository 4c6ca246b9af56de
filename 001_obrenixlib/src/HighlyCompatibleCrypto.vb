''' <summary>
''' Encrypts strings with Rijndael in CBC mode with PKCS7 padding, and decrypts them back. The
''' three-argument Encrypt and Decrypt do the work with a caller-supplied 16-byte IV. The
''' two-argument Encrypt draws a random IV and prepends it to the ciphertext; the two-argument
''' Decrypt splits those first 16 bytes back off. Every call builds a fresh provider, so calls share
''' no state.
''' </summary>
Public Class HighlyCompatibleCrypto
    ''' <summary>
    ''' Rijndael's default 128-bit block size makes the CBC IV 16 bytes; both IV checks and the
    ''' split in Decrypt rely on it.
    ''' </summary>
    Private Const IV_LENGTH As Integer = 16

    Private Shared Function MyCryptoProvider() As System.Security.Cryptography.SymmetricAlgorithm
        Return New System.Security.Cryptography.RijndaelManaged() With _
            {.Mode = System.Security.Cryptography.CipherMode.CBC, .Padding = System.Security.Cryptography.PaddingMode.PKCS7}

    End Function

    Public Shared Function Encrypt(ByVal plainTextValue As String, ByVal iv As Byte(), ByVal key As Byte()) As Byte()
        If plainTextValue Is Nothing Then Throw New ArgumentNullException("plainTextValue")
        If iv Is Nothing Then Throw New ArgumentNullException("iv")
        If iv.Length <> IV_LENGTH Then Throw New ArgumentException("invalid length", "iv")
        If key Is Nothing Then Throw New ArgumentNullException("key")

        Using cryptoProvider As System.Security.Cryptography.SymmetricAlgorithm = MyCryptoProvider()
            cryptoProvider.IV = iv
            Using memStream As New System.IO.MemoryStream()
                ' Key length is not checked here; CreateEncryptor rejects sizes the provider does
                ' not support.
                Using cs As New System.Security.Cryptography.CryptoStream(memStream, cryptoProvider.CreateEncryptor(key, cryptoProvider.IV), System.Security.Cryptography.CryptoStreamMode.Write)
                    ' Text is written with StreamWriter's default UTF-8 encoding; disposing the
                    ' writer closes the CryptoStream, which emits the final padded block.
                    Using writer As New System.IO.StreamWriter(cs)
                        writer.Write(plainTextValue)
                    End Using
                End Using
                ' Read only after the inner Usings end, so the last block is present; PKCS7 always
                ' pads, so 5 ASCII characters give 16 bytes and 16 give 32.
                Return memStream.ToArray()
            End Using
        End Using
    End Function

    Public Shared Function Encrypt(ByVal plainTextValue As String, ByVal key As Byte()) As Byte()
        If plainTextValue Is Nothing Then Throw New ArgumentNullException("plainTextValue")
        If key Is Nothing Then Throw New ArgumentNullException("key")

        Dim iv As Byte()
        Using cryptoProvider As System.Security.Cryptography.SymmetricAlgorithm = MyCryptoProvider()
            ' Reading IV from a fresh provider yields a randomly generated one.
            iv = cryptoProvider.IV()
        End Using

        Dim encryptedValue As Byte() = HighlyCompatibleCrypto.Encrypt(plainTextValue, iv, key)

        Using memStream As New System.IO.MemoryStream()
            ' Output layout is IV then ciphertext, e.g. 16 + 16 = 32 bytes for a 5-character ASCII
            ' text.
            memStream.Write(iv, 0, iv.Length)
            memStream.Write(encryptedValue, 0, encryptedValue.Length)
            Return memStream.ToArray()
        End Using
    End Function


    Public Shared Function Decrypt(ByVal encryptedValue As Byte(), ByVal iv As Byte(), ByVal key As Byte()) As String
        If encryptedValue Is Nothing Then Throw New ArgumentNullException("encryptedValue")
        If iv Is Nothing Then Throw New ArgumentNullException("iv")
        If iv.Length <> IV_LENGTH Then Throw New ArgumentException("invalid length", "iv")
        If key Is Nothing Then Throw New ArgumentNullException("key")

        Using cryptoProvider As System.Security.Cryptography.SymmetricAlgorithm = MyCryptoProvider()
            Using memStream As New System.IO.MemoryStream(encryptedValue)
                ' A wrong key, wrong IV or truncated input typically surfaces as a
                ' CryptographicException when the padding is checked.
                Using cs As New System.Security.Cryptography.CryptoStream(memStream, cryptoProvider.CreateDecryptor(key, iv), System.Security.Cryptography.CryptoStreamMode.Read)
                    Using reader As New System.IO.StreamReader(cs)
                        Return reader.ReadToEnd()
                    End Using
                End Using
            End Using
        End Using

    End Function

    Public Shared Function Decrypt(ByVal encryptedValue As Byte(), ByVal key As Byte()) As String
        If encryptedValue Is Nothing Then Throw New ArgumentNullException("encryptedValue")
        If encryptedValue.Length < IV_LENGTH Then Throw New ArgumentException("too short", "encryptedValue")
        If key Is Nothing Then Throw New ArgumentNullException("key")

        Dim iv(0 To IV_LENGTH - 1) As Byte
        ' For a 48-byte input, iv takes bytes 0-15 and data takes the remaining 32 bytes.
        Dim data(0 To encryptedValue.Length - IV_LENGTH - 1) As Byte

        Using memStream As New System.IO.MemoryStream(encryptedValue)
            memStream.Read(iv, 0, IV_LENGTH)
            memStream.Read(data, 0, encryptedValue.Length - IV_LENGTH)
        End Using

        Return HighlyCompatibleCrypto.Decrypt(data, iv, key)

    End Function

End Class
