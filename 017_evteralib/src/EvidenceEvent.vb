''' <summary>
''' Event data naming the sensor and how much to add to the evidence.
''' </summary>
Public Class EvidenceEvent
    Inherits EventArgs
#Disable Warning IDE1006 ' Naming Styles ... prevents warning that Property should be PascalCase despite PascalCase being used
    Public Property SensorName As String
    Public Property IncrementBy As Integer
#Enable Warning IDE1006 ' Naming Styles
    Public Sub New(sensorName As String, incrementBy As Integer)
        MyBase.New
        Me.SensorName = sensorName
        Me.IncrementBy = incrementBy
    End Sub
End Class
