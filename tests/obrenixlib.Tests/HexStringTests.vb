Imports obrenix.lib
Imports Xunit

Public Class HexStringTests
    <Fact>
    Public Sub RoundTrip()
        Dim h As New HexString("00ff10")
        Assert.Equal(New Byte() {0, 255, 16}, h.Value)
    End Sub
End Class
