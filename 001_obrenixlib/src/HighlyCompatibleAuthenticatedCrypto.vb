Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Extends the class <see cref="HighlyCompatibleCrypto"/> with an additional layer of security based on hashing,
''' using a shared "key".
''' </summary>
Public Class HighlyCompatibleAuthenticatedCrypto
    Inherits HighlyCompatibleCrypto

#Region "Private methods"

    ''' <summary>
    ''' ComputeHash also returns the hash. hmac.Hash holds the same 32 bytes.
    ''' </summary>
    Private Shared Function KeyedHashOf(message As Byte(), key As Byte()) As Byte()
        Using hmac = New HMACSHA256(key)
            hmac.ComputeHash(message)
            Return hmac.Hash
        End Using
    End Function

    Private Shared Function KeyedHashOf(message As String, key As Byte()) As Byte()
        Return KeyedHashOf(Encoding.UTF8.GetBytes(message), key)
    End Function

    ''' <summary>
    ''' Both arrays must be non-null. The result is a new array with a first, then b.
    ''' </summary>
    Private Shared Function ConcatByteArrays(a As Byte(), b As Byte()) As Byte()
        Dim result(a.Length + b.Length - 1) As Byte
        Array.Copy(a, result, a.Length)
        Array.Copy(b, 0, result, a.Length, b.Length)
        Return result
    End Function

    ''' <summary>
    ''' Returns -1 for equal and 0 otherwise, so that Not in Decrypt gives False and True. A value
    ''' such as 1 would make Not give -2, which counts as True.
    ''' </summary>
    Private Shared Function ArraysAreEqual(a As Byte(), b As Byte()) As Integer
        If a Is Nothing AndAlso b Is Nothing Then
            Return -1
        End If

        If a Is Nothing OrElse b Is Nothing Then
            Return 0
        End If

        If a.Length <> b.Length Then
            Return 0
        End If

        Dim diff As Integer = 0
        For i = 0 To a.Length - 1
            diff = diff Or (CInt(a(i)) Xor CInt(b(i)))
        Next

        If diff <> 0 Then
            Return 0
        End If

        Return -1
    End Function

#End Region

#Region "Public methods"

    Public Shared Function Encrypt(plainTextValue As String, key As Byte()) As Byte()
        ' Check parameters
        If plainTextValue Is Nothing Then Throw New ArgumentNullException("plainTextValue")
        If key Is Nothing Then Throw New ArgumentNullException("key")

        ' Derive two keys from original key
        Dim derivedKey1 = KeyedHashOf("ENCRYPTION", key)
        Dim derivedKey2 = KeyedHashOf("AUTHENTICATION", key)

        ' Encrypt the plain text, giving us the cipher text
        Dim cipherText = HighlyCompatibleCrypto.Encrypt(plainTextValue, derivedKey1)

        ' Hash the cipher text using the second derived key, giving us a signature
        Dim signature = KeyedHashOf(cipherText, derivedKey2)

        ' Concatenate the signature and cipher text to give us the final output
        Return ConcatByteArrays(signature, cipherText)
    End Function

    Public Shared Function Decrypt(encryptedValue As Byte(), key As Byte()) As String
        ' Check parameters
        If encryptedValue Is Nothing Then Throw New ArgumentNullException("encryptedValue")
        If key Is Nothing Then Throw New ArgumentNullException("key")
        ' Fewer than 32 bytes cannot hold the signature. Exactly 32 leaves an empty cipher text,
        ' which is still checked.
        If encryptedValue.Length < 32 Then Throw New Exception("Decryption failed: not enough bytes")

        ' Extract the signature and cipher text from the input
        Dim signature(0 To 32 - 1) As Byte
        Array.Copy(encryptedValue, signature, 32)
        Dim cipherText(0 To encryptedValue.Length - 32 - 1) As Byte
        Array.Copy(encryptedValue, 32, cipherText, 0, encryptedValue.Length - 32)

        ' Derive two keys from original key
        Dim derivedKey1 = KeyedHashOf("ENCRYPTION", key)
        Dim derivedKey2 = KeyedHashOf("AUTHENTICATION", key)

        ' Calculate our own signature for this cipher text, and compare it to the one provided
        Dim correctSignature = KeyedHashOf(cipherText, derivedKey2)
        ' The cipher text is decrypted only after its signature matches, so altered input fails
        ' here.
        If Not ArraysAreEqual(signature, correctSignature) Then Throw New Exception("Decryption failed: signature value differs from expected")

        ' Decrypt the cipher text
        Return HighlyCompatibleCrypto.Decrypt(cipherText, derivedKey1)
    End Function

#End Region

End Class
