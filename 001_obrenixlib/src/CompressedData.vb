Imports System.IO
Imports System.IO.Compression

''' <summary>
''' A class to make GZIP compression and decompression of strings/bytes more convenient
''' </summary>
Public Class CompressedData
    ''' <summary>
    ''' The raw compressed data
    ''' </summary>
    Public ReadOnly Property Bytes As Byte()
        Get
            Return _bytes
        End Get
    End Property
    Private _bytes As Byte()

    ''' <summary>
    ''' Inflates the already compressed data back to a MemoryStream
    ''' </summary>
    Private Function ToUnZippedStream() As MemoryStream
        ' Disposing the source streams does not affect retVal, a separate stream handed to the
        ' caller open.
        Using m As MemoryStream = New MemoryStream(_bytes)
            Using g As GZipStream = New GZipStream(m, CompressionMode.Decompress)
                Dim retVal As MemoryStream = New MemoryStream
                Dim buffer As Byte() = New Byte(4095) {}
                ' Reads in 4096-byte chunks until Read returns 0, since one Read can return less
                ' than the whole decompressed length.
                Dim bytes_read As Integer = g.Read(buffer, 0, 4096)
                Do While bytes_read > 0
                    retVal.Write(buffer, 0, bytes_read)
                    bytes_read = g.Read(buffer, 0, 4096)
                Loop
                ' retVal is left positioned at its end, so callers must rewind it before reading.
                retVal.Flush()
                'return the unzipped data
                Return retVal
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Inflates the already compressed data back to a byte array
    ''' </summary>
    Public Function ToUnZippedBytes() As Byte()
        Using ms As MemoryStream = ToUnZippedStream()
            ms.Position = 0
            Return ms.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Inflates the already compressed data back to its string equivalent
    ''' </summary>
    Public Function ToUnZippedString() As String
        Using ms As MemoryStream = ToUnZippedStream()
            Using r As StreamReader = New StreamReader(ms)
                ' Rewound before the reader's first read. StreamReader decodes as UTF-8 unless a
                ' byte order mark says otherwise.
                ms.Position = 0
                Return r.ReadToEnd
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Keeps instances from being created without data.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The array is kept by reference and must already hold GZIP data, or the ToUnZipped methods
    ''' throw.
    ''' </summary>
    Public Sub New(b As Byte())
        _bytes = b
    End Sub

    ''' <summary>
    ''' Compresses "input" and returns the corresponding new instance of 
    ''' <see cref="CompressedData"/>
    ''' </summary>
    Public Shared Function FromBytes(input As Byte()) As CompressedData
        ' An empty array is accepted and still yields a valid GZIP header and trailer.
        If input Is Nothing Then Throw New ArgumentNullException("input")

        Using compressed As New MemoryStream
            ' The GZipStream must be disposed before ToArray, so its final block and trailer reach
            ' the memory stream.
            Using g As New GZipStream(compressed, CompressionMode.Compress)
                g.Write(input, 0, input.Length)
            End Using

            Return New CompressedData(compressed.ToArray)
        End Using
    End Function

    ''' <summary>
    ''' Compresses "input" and returns the corresponding new instance of 
    ''' <see cref="CompressedData"/>
    ''' </summary>
    Public Shared Function FromString(input As String) As CompressedData
        If input Is Nothing Then Throw New ArgumentNullException("input")

        Using original As New MemoryStream
            ' StreamWriter defaults to UTF-8, matching ToUnZippedString. The Flush is needed so
            ' the bytes are in the stream before ToArray.
            Using writer As New StreamWriter(original)
                writer.Write(input)
                writer.Flush()

                Return CompressedData.FromBytes(original.ToArray)
            End Using
        End Using
    End Function

End Class
