' Stand-in for LukeSkywalker.IPNetwork.IPNetwork (the IPNetwork 1.x library): an IPv4/IPv6 network
' in CIDR form. Each member hands on to System.Net.IPNetwork2 from the served IPNetwork2 package.
Imports System.Net

''' <summary>
''' A network address with its prefix, for example 192.168.1.0/24. Two instances for the same
''' network are equal, so an IPNetwork serves as a dictionary key.
''' </summary>
Public NotInheritable Class IPNetwork

    Private ReadOnly _network As IPNetwork2

    Private Sub New(network As IPNetwork2)
        _network = network
    End Sub

    ''' <summary>The network that holds <paramref name="ipaddress"/> under <paramref name="netmask"/>.</summary>
    Public Shared Function Parse(ipaddress As IPAddress, netmask As IPAddress) As IPNetwork
        Return New IPNetwork(IPNetwork2.Parse(ipaddress, netmask))
    End Function

    ''' <summary>Reads "address/prefix" (or "address netmask"); the host part is dropped.</summary>
    Public Shared Function Parse(network As String) As IPNetwork
        Return New IPNetwork(IPNetwork2.Parse(network))
    End Function

    Public Shared Function TryParse(network As String, ByRef ipnetwork As IPNetwork) As Boolean
        Dim parsed As IPNetwork2 = Nothing
        If network IsNot Nothing AndAlso IPNetwork2.TryParse(network, parsed) Then
            ipnetwork = New IPNetwork(parsed)
            Return True
        End If
        ipnetwork = Nothing
        Return False
    End Function

    Public Shared Function Contains(network As IPNetwork, ipaddress As IPAddress) As Boolean
        If network Is Nothing Then Throw New ArgumentNullException(NameOf(network))
        Return network._network.Contains(ipaddress)
    End Function

    Public ReadOnly Property Broadcast As IPAddress
        Get
            Return _network.Broadcast
        End Get
    End Property

    ''' <summary>CIDR form, for example "192.168.1.0/24"; Parse reads it back.</summary>
    Public Overrides Function ToString() As String
        Return _network.ToString()
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other = TryCast(obj, IPNetwork)
        Return other IsNot Nothing AndAlso _network.Equals(other._network)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return _network.GetHashCode()
    End Function

End Class
