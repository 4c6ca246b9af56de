Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Password-based 3DES for byte arrays and streams; key and IV both come from the password and
''' ASCII salt, so Decrypt needs the same pair.
''' </summary>
Public Class TripleDESHelper

    Private Shared Function SetupCrypto(ByVal password As String,
                                     ByVal salt As String) As TripleDESCryptoServiceProvider


        Dim bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(salt)
        ' Rfc2898DeriveBytes rejects salts shorter than 8 bytes. Successive GetBytes calls
        ' continue one derived sequence, so the key-then-IV order must stay the same for
        ' decryption to match.
        Dim p As New Rfc2898DeriveBytes(password, bytes)
        Dim t As New TripleDESCryptoServiceProvider
        ' Default sizes give a 24-byte key and an 8-byte IV; the Double quotients convert
        ' implicitly to Integer.
        t.Key = p.GetBytes(t.KeySize / 8)
        t.IV = p.GetBytes(t.BlockSize / 8)
        SetupCrypto = t

    End Function

    Public Shared Function Encrypt(ByVal password As String,
                                ByVal salt As String,
                                ByVal input() As Byte) As Byte()

        Using ms As New MemoryStream()
            ' Default CBC with PKCS7 padding; FlushFinalBlock writes the padded last block before
            ' ToArray. Output rounds up to a multiple of 8: 13 bytes give 16, and 16 give 24.
            Using cp = SetupCrypto(password, salt).CreateEncryptor()
                Using cs As New CryptoStream(ms, cp, CryptoStreamMode.Write)
                    cs.Write(input, 0, input.Length)
                    cs.FlushFinalBlock()
                    Return ms.ToArray()
                End Using
            End Using
        End Using

    End Function

    Public Shared Function Encrypt(ByVal password As String,
                                   ByVal salt As String,
                                   ByVal input As Stream) As Byte()

        ' The buffer is sized to the whole stream, which must support Length and Position; Read
        ' may return fewer bytes than asked, hence the loop.
        Dim p((input.Length - 1)) As Byte
        input.Position = 0
        Dim n As Integer = 0
        Do While n < p.Length
            Dim r As Integer = input.Read(p, n, p.Length - n)
            If r = 0 Then Exit Do
            n += r
        Loop
        Return Encrypt(password, salt, p)

    End Function

    Public Shared Function Decrypt(ByVal password As String,
                                   ByVal salt As String,
                                   ByVal input As Stream) As Byte()

        Using cp = SetupCrypto(password, salt).CreateDecryptor()
            ' The leaveOpen argument True keeps the caller's stream open after the CryptoStream is
            ' disposed.
            Using cs As New CryptoStream(input, cp, CryptoStreamMode.Read, True)
                Using ms As New MemoryStream()
                    cs.CopyTo(ms)
                    Return ms.ToArray()
                End Using
            End Using
        End Using

    End Function

    Public Shared Function Decrypt(ByVal password As String,
                                   ByVal salt As String,
                                   ByVal input() As Byte) As Byte()

        Using ms As New MemoryStream(input)
            Return Decrypt(password, salt, ms)
        End Using

    End Function
End Class
