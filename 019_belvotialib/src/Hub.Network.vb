Imports System.Net
Imports evtera.lib
Imports LukeSkywalker.IPNetwork

''' <summary>The Hub's view of the other stations: filled by the network side.</summary>
Partial Public Class Hub
    Public ReadOnly Property Master As New MasterStation
    ''' <summary>The other stations, as their heartbeats tell.</summary>
    Public ReadOnly Property Stations As New StationList
    ''' <summary>The site's other subnets; known only at the master.</summary>
    Public ReadOnly Property Subnets As New Dictionary(Of IPNetwork, SubnetStatus)
End Class

''' <summary>The master of this station's subnet, once known.</summary>
Public Class MasterStation
    Public Property Address As IPAddress
    Public Property Joker As Joker

    Public ReadOnly Property IsKnown As Boolean
        Get
            Return Address IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsMe As Boolean
        Get
            Try
                Return IsKnown AndAlso Address.Equals(MyNetwork.GetInstance.IPAddress)
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
End Class

''' <summary>Another subnet of the site, as its master sees it.</summary>
Public Class SubnetStatus
    Public Enum States
        Undiscovered
        Discovering
        Connected
    End Enum

    Public Property Address As IPNetwork
    Public Property Master As IPAddress
    Public Property Status As States
    Public Property LastAttemptToContact As Date

    Public ReadOnly Property PeriodSinceLastAttemptToContact As TimeSpan
        Get
            Return Date.Now - LastAttemptToContact
        End Get
    End Property
End Class

