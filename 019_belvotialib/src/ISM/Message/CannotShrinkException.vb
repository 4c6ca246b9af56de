' Reports that a message could not be made small enough, carrying the offending payload text and
' the number of bytes that were available.
Namespace ISM.Message
    <Serializable>
    Class CannotShrinkException
        Inherits Exception

        Private Sub New()
        End Sub

        Private Sub New(message As String)
            MyBase.New(message)
        End Sub

        Private Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub


        Property Payload As String
        Property BytesAvailable As Integer

        ''' <summary>
        ''' The other constructors are private, so this is the only way to create one from outside
        ''' the class.
        ''' </summary>
        Public Sub New(message As String, payload As String, bytesAvailable As Integer)
            MyBase.New(message)
            Me.Payload = payload
            Me.BytesAvailable = bytesAvailable
        End Sub

        Public Overrides Function ToString() As String

            Return $"{MyBase.ToString()}, BytesAvailable: {BytesAvailable}, Payload: {Payload}"
        End Function

    End Class
End Namespace
