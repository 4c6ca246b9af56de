Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' MD5 digests of bytes or of a file's content, and their comparison.
''' </summary>
Public Class MD5Helper

    ''' <summary>
    ''' Hashes the whole array with a fresh MD5 instance, which the Using block disposes before the
    ''' digest is returned.
    ''' </summary>
    Public Shared Function CalculateBytes(ByVal data As Byte()) As Byte()
        Using md5 As MD5 = MD5.Create()
            Return md5.ComputeHash(data)
        End Using
    End Function

    ''' <summary>
    ''' Hashes the file as a stream, so the file is never loaded into memory whole; the Using closes
    ''' the stream even when hashing throws.
    ''' </summary>
    Public Shared Function CalculateBytes(ByVal fileName As String) As Byte()
        Using md5 As MD5 = MD5.Create(), stream As FileStream = File.OpenRead(fileName)
            Return md5.ComputeHash(stream)
        End Using
    End Function

    Public Shared Function AreEqual(ByVal a As Byte(), ByVal b As Byte()) As Boolean
        ' Two Nothing arrays count as equal; one Nothing and one array count as unequal.
        If a Is Nothing OrElse b Is Nothing Then Return a Is b
        Return a.SequenceEqual(b)
    End Function

End Class
