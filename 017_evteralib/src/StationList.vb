Imports System.Net

''' <summary>
''' Represents a Data Model of the data collected about the service delivery chain or other 
''' devices Network i.e.:
''' A being the Gateway Box
''' B being the Provider Network Box 
''' C being the Cellular Phone  
''' D being the Laptop at some other location...
'''   Provider Network  Gateway B     A  Client Box (this machine)
'''   Cellular Provider  Entity  C        D  Other Client 
''' For instance computer D may want to "hit" C or B and office worker D
''' may want the provider box or the cell tower.  All of these can be provided
''' through a list of A, B, C, D, and this library is made to hold the "list".
''' This is a reasonably non-specific network model except that the details are 
''' intended to differentiate the concepts of local network goo, versus remote 
''' network goo.  This has been created because of the recurring actual need
''' to figure out the answer to: "Does it connect to the Internet"?
''' </summary>
''' <summary>
''' A networklist is a collection of network elements that are 
''' either in the local area network (such as configured on 
''' the same circit) or on the internet (or, more likely, much 
''' greater internet entity typically but not always owned by the 
''' same service provider as the Client LAN is connected to.  For
''' enhanced functionality, the backing store could be the system 
''' set of neigbouring stations informatio.  
''' </summary>
''' <remarks>
''' <para>This list is a cache of known stations within what is believed to be
''' the local area network.  They are fetched from the Service Delivery Chain
''' (i.e. the broadband provider).</para>
''' <para>Here we implement two general orientations for interrogating this
''' list:</para>
''' <list type="bullet">
''' <item><description>return all elements that are in any trusted list</description></item>
''' <item><description>return all elements that are in a specified list</description></item>
''' </list>
''' <para>
''' The Model returns a list of Stations.  The trusted list is also a list of 
''' stations, but when presented it will be a List of UDP Address, or possibly
''' a sequence of MAC Addresses.  
''' </para></remarks>
Public Class StationList
    Implements IDictionary(Of Net.NetworkInformation.PhysicalAddress, Station)
    Private _dict As New Dictionary(Of Net.NetworkInformation.PhysicalAddress, Station)
    ''' <summary>
    ''' Returns a copy of this entirely suitable for enumerating over in
    ''' which the items in the list are immune to being overwritten
    ''' by this objects clients, whilst not unduely effecting the process.  
    ''' </summary>
    ''' <remarks>
    ''' This involves a exchange of memory for speed.  There may be a cost to 
    ''' be payed after the "consumer" of the copied entries is finished operating
    ''' </remarks>
    ''' <returns></returns>
    Public Function CopyForEnum() As StationList
        Dim result As New StationList
        For Each item As KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station) In Me
            ' capture the value:
            result.Add(item.Key, item.Value.Clone())
        Next
        Return result
    End Function
    ''' <summary>
    ''' Returns a copy consisting of networks local to the Subnet defined by the
    ''' aSubnet parameter and suitable for enumerating over.  
    ''' </summary>
    ''' <param name="aSubnet">Defines the subnet that is to be filtered by</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CopyForEnum(ByVal aSubnet As LukeSkywalker.IPNetwork.IPNetwork) As StationList
        If IsNothing(aSubnet) Then Throw New ArgumentNullException("aSubnet")
        Dim result As New StationList
        For Each item As KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station) In Me
            ' capture the value:
            If LukeSkywalker.IPNetwork.IPNetwork.Contains(aSubnet, item.Value.IP) Then _
                result.Add(item.Key, item.Value.Clone())
        Next
        Return result
    End Function

    Private Sub AddPair(item As KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station)) Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station)).Add
        _dict.Add(item.Key, item.Value)
    End Sub
    ''' <summary>
    ''' Clear removes all the elements from the Dictionary object.
    ''' </summary>
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station)).Clear
        _dict.Clear()
    End Sub
    ''' <summary>
    ''' Determines whether the dictionary contains the specified key value pair.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns>true if the specified pair (key and value) is found in the Dictionary object; otherwise, false.</returns>
    Public Function Contains(item As KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station)) As Boolean Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station)).Contains
        Return DirectCast(_dict, ICollection(Of KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station))).Contains(item)
    End Function

    Public Sub CopyTo(array() As KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station), arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station)).CopyTo
        DirectCast(_dict, ICollection(Of KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station))).CopyTo(array, arrayIndex)
    End Sub
    ''' <summary>
    ''' Returns the number of items in the collection
    ''' </summary>
    ''' <value>-ve integers are not used, but the count can be zero</value>
    ''' <returns>The number of elements in the list</returns>
    ''' <remarks>Dictionary.Count Property: Gets the number of key/value pairs contained in the Dictionary </remarks>
    Public ReadOnly Property Count As Integer Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of System.Net.NetworkInformation.PhysicalAddress, Station)).Count
        Get
            Return _dict.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of System.Net.NetworkInformation.PhysicalAddress, Station)).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Private Function RemovePair(item As KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station)) As Boolean Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station)).Remove
        Return DirectCast(_dict, ICollection(Of KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station))).Remove(item)
    End Function
    ' Dictionary.Add Method: Adds the specified key and value to the dictionary. May be declared in the IDictionary(TKey, TValue) interface or declared in the class.
    Public Sub Add(key As System.Net.NetworkInformation.PhysicalAddress, value As Station) Implements System.Collections.Generic.IDictionary(Of System.Net.NetworkInformation.PhysicalAddress, Station).Add
        _dict.Add(key, value)
    End Sub
    ''' <summary>
    ''' Merges the items into this StationList:  items in this are removed
    ''' if they are in remoteSubnet and not source, and if an item is in 
    ''' source and this is then overwrite this entry with source, otherwise 
    ''' insert
    ''' </summary>
    ''' <param name="remoteSubnet">Describes the subnet to effect the merge</param>
    ''' <param name="source">contains new, modified items</param>
    ''' <remarks>This is intended to be useful for syncronising collections of networkdata</remarks>
    Public Sub MergeStationsInSubnet(ByVal remoteSubnet As LukeSkywalker.IPNetwork.IPNetwork, source As StationList)
        If IsNothing(remoteSubnet) Then Throw New ArgumentNullException("remoteSubnet")
        If IsNothing(source) Then Throw New ArgumentNullException("source")
        Dim RemoveQueue As New Queue(Of Net.NetworkInformation.PhysicalAddress)
        For Each station In Me.Values
            If LukeSkywalker.IPNetwork.IPNetwork.Contains(remoteSubnet, station.IP) Then
                ' its a candidate for removal
                If Not source.ContainsKey(station.ID) Then
                    RemoveQueue.Enqueue(station.ID)
                End If
            End If
        Next
        Do Until RemoveQueue.Count = 0
            Me.Remove(RemoveQueue.Dequeue)
        Loop
        ' All else being equal...
        For Each value In source
            If Me.ContainsKey(value.Key) Then
                Me.Item(value.Key) = value.Value.Clone
            Else
                Me.Add(value.Key, value.Value.Clone)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Dictionary.ContainsKey determines whther the key is currently contained in the list.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns>	Return Value	YES if the Dictionary contains an element with the specified key, otherwise false</returns>
    Public Function ContainsKey(key As System.Net.NetworkInformation.PhysicalAddress) As Boolean Implements System.Collections.Generic.IDictionary(Of System.Net.NetworkInformation.PhysicalAddress, Station).ContainsKey
        Return _dict.ContainsKey(key)
    End Function

    Default Public Property Item(key As System.Net.NetworkInformation.PhysicalAddress) As Station Implements System.Collections.Generic.IDictionary(Of System.Net.NetworkInformation.PhysicalAddress, Station).Item
        Get
            Return _dict(key)
        End Get
        Set(value As Station)
            _dict(key) = value
        End Set
    End Property
    ''' <summary>
    ''' Dictionary.Keys Property:  Gets the collection of keys in the Dictionary
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property Keys As System.Collections.Generic.ICollection(Of System.Net.NetworkInformation.PhysicalAddress) Implements System.Collections.Generic.IDictionary(Of System.Net.NetworkInformation.PhysicalAddress, Station).Keys
        Get
            Return _dict.Keys
        End Get
    End Property
    ''' <summary>
    ''' Removes the entry key from the list if it is present
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    Public Function Remove(key As System.Net.NetworkInformation.PhysicalAddress) As Boolean Implements System.Collections.Generic.IDictionary(Of System.Net.NetworkInformation.PhysicalAddress, Station).Remove
        Return _dict.Remove(key)
    End Function
    ''' <summary>
    ''' Gets the value associated with the specified key.  Typically, the id of the station.
    ''' </summary>
    ''' <param name="key">the key requested</param>
    ''' <param name="value">When this method returns, contains the value associated with the specified key, if the key is found; otherwise, the default value for the type of the value parameter. This parameter is passed uninitialized.</param>
    ''' <returns>	true if the Dictionary contains an element with the specified key; otherwise, false.</returns>
    Public Function TryGetValue(key As System.Net.NetworkInformation.PhysicalAddress, ByRef value As Station) As Boolean Implements System.Collections.Generic.IDictionary(Of System.Net.NetworkInformation.PhysicalAddress, Station).TryGetValue
        Return _dict.TryGetValue(key, value)
    End Function
    Public ReadOnly Property Values As System.Collections.Generic.ICollection(Of Station) Implements System.Collections.Generic.IDictionary(Of System.Net.NetworkInformation.PhysicalAddress, Station).Values
        Get
            Return _dict.Values
        End Get
    End Property
    ''' <summary>
    ''' Returns an enumerator suitable for enumerating over the items in the keys of the StationList.
    ''' This is a "KeyValuePair" enumerator.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of Net.NetworkInformation.PhysicalAddress, Station)) Implements System.Collections.Generic.IEnumerable(Of System.Collections.Generic.KeyValuePair(Of System.Net.NetworkInformation.PhysicalAddress, Station)).GetEnumerator
        Return _dict.GetEnumerator
    End Function
    ''' <summary>
    ''' Returns an enumerator suitable for enumerating over the items in the Stationlist.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _dict.GetEnumerator
    End Function
    ''' <summary>
    ''' Delivers a list of stations where no heartbeat has been received since the time
    ''' PeriodBeforeConsideredInactive or so
    ''' </summary>
    ''' <param name="PeriodBeforeConsideredInactive">The timespan that is an 
    ''' acceptable period for a heartbeat to be received by the station. This 
    ''' timestamp is considered in conjunction with the current time.</param>
    ''' <returns>
    ''' A collection of StationList items that have no heartbeat whilst the 
    ''' application has been executing.</returns>
    ''' <remarks></remarks>
    Public Function GetGhosts(ByVal PeriodBeforeConsideredInactive As TimeSpan) As StationList
        Dim result As New StationList
        For Each st In Me.Values
            If st.PeriodSinceLastHeartbeat > PeriodBeforeConsideredInactive Then
                result.Add(st.ID, st)
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Returns the station from the list that has the given IP 
    ''' Address
    ''' </summary>
    ''' <param name="address">The IP address of the station.</param>
    ''' <returns>null if the station cannot be found</returns>
    Public Function FindByIPAddress(ByVal address As IPAddress) As Station
        If IsNothing(address) Then Throw New ArgumentNullException("address")
        For Each st In Me.Values
            If address.Equals(st.IP) Then
                Return st
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns a List containing every Station.IP in the collection and in no particular order
    ''' </summary>
    ''' <returns></returns>
    Public Function Addresses() As List(Of IPAddress)
        Dim result As New List(Of IPAddress)
        For Each item As Station In Me.Values
            result.Add(item.IP)
        Next
        Return result
    End Function
    ''' <summary>
    ''' Returns a list of addresses in the collection that belong to the specific 
    ''' subnet.  
    ''' </summary>
    ''' <param name="subnetAddress"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' The subnetAddress must be a valid CIDR address.
    ''' </remarks>
    Public Function AddressesInSubnet(ByVal subnetAddress As LukeSkywalker.IPNetwork.IPNetwork) As List(Of IPAddress)
        If IsNothing(subnetAddress) Then Throw New ArgumentNullException("subnetAddress")
        Dim result As New List(Of IPAddress)
        For Each item As Station In Me.Values
            If LukeSkywalker.IPNetwork.IPNetwork.Contains(subnetAddress, item.IP) Then
                result.Add(item.IP)
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Returns the stations in the collection that belong to the specific 
    ''' subnet.  An IP address in CIDR format (i.e. ln.lm.hp.hp/NN)
    ''' must be provided.
    ''' </summary>
    ''' <param name="subnetAddress"></param>
    ''' <returns></returns>
    Public Function InSubnet(ByVal subnetAddress As LukeSkywalker.IPNetwork.IPNetwork) As StationList
        If IsNothing(subnetAddress) Then Throw New ArgumentNullException("subnetAddress")
        Dim result As New StationList
        For Each item As Station In Me.Values
            If LukeSkywalker.IPNetwork.IPNetwork.Contains(subnetAddress, item.IP) Then
                result.Add(item.ID, item)
            End If
        Next
        Return result
    End Function

End Class
