''' <summary>
''' The ids of the groups an emergency is aimed at (0 stands for all groups). As text it is the
''' ids separated by commas, e.g. "0,3,5"; as bytes, four little-endian bytes per id.
''' </summary>
Public Class AssistanceGroupIdList
    Inherits List(Of Integer)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(collection As IEnumerable(Of Integer))
        MyBase.New(collection)
    End Sub

    Public Sub New(bytes As Byte())
        MyBase.New()
        If bytes Is Nothing Then Throw New ArgumentNullException(NameOf(bytes))
        For i As Integer = 0 To bytes.Length - 4 Step 4
            Add(BitConverter.ToInt32(bytes, i))
        Next
    End Sub

    Public Function ToByteArray() As Byte()
        Dim result As New List(Of Byte)
        For Each id In Me
            result.AddRange(BitConverter.GetBytes(id))
        Next
        Return result.ToArray()
    End Function

    Public Overrides Function ToString() As String
        Return String.Join(",", Me)
    End Function

    ''' <summary>
    ''' Reads what ToString writes; an empty string gives an empty list.
    ''' </summary>
    Public Shared Function Parse(s As String) As AssistanceGroupIdList
        Dim result As New AssistanceGroupIdList
        If String.IsNullOrEmpty(s) Then Return result
        For Each part In s.Split(","c)
            result.Add(Integer.Parse(part, Globalization.CultureInfo.InvariantCulture))
        Next
        Return result
    End Function
End Class
