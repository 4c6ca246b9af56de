Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.CompilerServices

Namespace Global.obrenix.extension

    ''' <summary>
    ''' Tests on an address that read as properties of the address.
    ''' </summary>
    Public Module IPAddressExtensions

        <Extension>
        Public Function IsLoopback(ByVal address As IPAddress) As Boolean
            Return IPAddress.IsLoopback(address)
        End Function

        ''' <summary>
        ''' 169.254.0.0/16 for IPv4, fe80::/10 for IPv6.
        ''' </summary>
        <Extension>
        Public Function IsLinkLocal(ByVal address As IPAddress) As Boolean
            If address.AddressFamily = AddressFamily.InterNetworkV6 Then Return address.IsIPv6LinkLocal
            Dim bytes = address.GetAddressBytes()
            Return bytes(0) = 169 AndAlso bytes(1) = 254
        End Function

        ''' <summary>
        ''' The limited broadcast 255.255.255.255, which reaches only the network the sender is on.
        ''' </summary>
        <Extension>
        Public Function IsBroadcastToCurrentNetwork(ByVal address As IPAddress) As Boolean
            Return address.Equals(IPAddress.Broadcast)
        End Function

    End Module

End Namespace
