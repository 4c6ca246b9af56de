''' <summary>The Hub's periodic health signal: Healthy while the network is up and stations (its own broadcasts included) are heard.</summary>
Public Class PulseEventArgs
    Inherits EventArgs

    Public ReadOnly Property Healthy As Boolean

    Public Sub New(healthy As Boolean)
        Me.Healthy = healthy
    End Sub
End Class
