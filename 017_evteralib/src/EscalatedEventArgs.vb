' Event data for an escalation step: the emergency concerned, a sequence number and the
' escalation_level involved. The properties are plain get/set with no checks, so any of them may
' be Nothing or zero.
Imports evtera.lib.Configuration

Public Class EscalatedEventArgs
    Inherits EventArgs

    Private _emergency As Emergency

    Public Property Emergency() As Emergency
        Get
            Return _emergency
        End Get
        Set(ByVal value As Emergency)
            _emergency = value
        End Set
    End Property

    Private _sequence As Int32

    Public Property Sequence() As Int32
        Get
            Return _sequence
        End Get
        Set(ByVal value As Int32)
            _sequence = value
        End Set
    End Property

    Private _level As escalation_level

    Public Property Level() As escalation_level
        Get
            Return _level
        End Get
        Set(ByVal value As escalation_level)
            _level = value
        End Set
    End Property

End Class
