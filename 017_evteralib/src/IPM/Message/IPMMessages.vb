' Defines the message types exchanged through IPMHelper. Each type implements Create and
' GetPayload as a matched pair: GetPayload lists its values as strings in a fixed order, and
' Create reads them back from the same indexes, so changing one means changing the other. Create
' on a payload with too few entries throws, which Parse reports as a FormatException. Shared
' Prepare functions build ready-to-send instances, mostly replies, and AbstractMessage supplies
' ToString for logging.
Imports System.Net
Imports LukeSkywalker.IPNetwork
Imports System.Net.NetworkInformation
Namespace IPM.Message

    Public MustInherit Class AbstractMessage
        Public MustOverride Function GetPayload() As String()
        Public Overrides Function ToString() As String
            ' Joins with the same ¬ character that IPMHelper uses as its separator, so an Ack
            ' holding OK prints as "Ack: OK".
            Return String.Concat(evtera.lib.IPM.IPMHelper.TypeToMessageClassName(Me.GetType()), ": ", String.Join("¬", Me.GetPayload))
        End Function

    End Class

    ''' <summary>
    ''' Generic reply carrying one status string: either one of the constants below or free text
    ''' such as an exception message.
    ''' </summary>
    Public Class Ack
        Inherits AbstractMessage
        Implements IInterProcessMessage

        Public Const CommandName = "Ack"

        Public Const OK = "OK"
        Public Const INSTANCE_NOT_REGISTERED = "INSTANCE_NOT_REGISTERED"
        Public Const NETWORK_UNAVAILABLE = "NETWORK_UNAVAILABLE"

        Private _message As String

        Public Property Message() As String
            Get
                Return _message
            End Get
            Set(ByVal Value As String)
                _message = Value
            End Set
        End Property

        Public ReadOnly Property IsOk() As Boolean
            Get
                ' True only for the exact OK text; any other status, or Nothing, gives False.
                Return _message = OK
            End Get
        End Property

        ''' <summary>
        ''' Reads only the first field; extra fields are ignored and an empty payload throws.
        ''' </summary>
        Public Sub Create(ByVal Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then
                Throw New ArgumentNullException("Payload")
            End If
            _message = Payload(0)
        End Sub

        ''' <summary>
        ''' One-element payload, so a generated Ack is "Ack¬1¬" followed by the status.
        ''' </summary>
        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            Return New String() {_message}

        End Function

        Public Shared Function PrepareSuccess() As Ack
            Return Prepare(OK)
        End Function

        Public Shared Function PrepareInstanceNotRegistered() As Ack
            Return Prepare(INSTANCE_NOT_REGISTERED)
        End Function

        Public Shared Function PrepareNetworkUnavailable() As Ack
            Return Prepare(NETWORK_UNAVAILABLE)
        End Function

        ''' <summary>
        ''' Sends the exception's Message as the status, so IsOk is False at the receiver.
        ''' </summary>
        Public Shared Function Prepare(ex As Exception) As Ack
            If ex Is Nothing Then
                Throw New ArgumentNullException("ex")
            End If
            Return Prepare(ex.Message)
        End Function

        Public Shared Function Prepare(message As String) As Ack
            Dim ai As New Ack
            ai.Message = message
            Return ai

        End Function

    End Class

    Public Class AckGetColleagueList
        Inherits AbstractMessage
        Implements IInterProcessMessage

        Public Const CommandName = "AckGetColleagueList"

        Private _colleagues As ColleagueList
        Private _stationsViaBridge As Integer

        Public Property Colleagues() As ColleagueList
            Get
                Return _colleagues
            End Get
            Set(ByVal Value As ColleagueList)
                _colleagues = Value
            End Set
        End Property

        Public Property StationsViaBridge() As Integer
            Get
                Return _stationsViaBridge
            End Get
            Set(ByVal Value As Integer)
                _stationsViaBridge = Value
            End Set
        End Property

        Public Sub Create(ByVal Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then
                Throw New ArgumentNullException("Payload")
            End If
            ' Field 0 is the list as XML, read by ColleagueList.FromXML; field 1 is the count as a
            ' decimal integer.
            _colleagues = ColleagueList.FromXML(Payload(0))
            _stationsViaBridge = Integer.Parse(Payload(1))
        End Sub

        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            ' The array literal converts the Integer to its decimal string, so 3 becomes "3",
            ' which Integer.Parse in Create reads back.
            Return New String() {_colleagues.ToXML, _stationsViaBridge}
        End Function

        Public Shared Function Prepare(ByVal colleagues As ColleagueList, ByVal stationsViaBridge As Integer) As AckGetColleagueList
            Dim ai As New AckGetColleagueList
            ai._colleagues = colleagues
            ai._stationsViaBridge = stationsViaBridge
            Return ai
        End Function


    End Class

    ''' <summary>
    ''' Status reply giving the sender's process ID, its address and subnet, a master address and
    ''' that master's Joker, in payload fields 0 to 4.
    ''' </summary>
    Public Class AckGetStatus
        Inherits AbstractMessage
        Implements IInterProcessMessage

        Public Const CommandName = "AckGetStatus"

        Private _processId As Integer
        Private _IPAddress As IPAddress
        Private _subnet As LukeSkywalker.IPNetwork.IPNetwork
        Private _master As IPAddress
        Private _mastersJoker As Joker

        Public Property ProcessId() As Integer
            Get
                Return _processId
            End Get
            Set(ByVal Value As Integer)
                _processId = Value
            End Set
        End Property

        Public Property IPAddress() As IPAddress
            Get
                Return _IPAddress
            End Get
            Set(ByVal Value As IPAddress)
                _IPAddress = Value
            End Set
        End Property

        Public Property Subnet() As LukeSkywalker.IPNetwork.IPNetwork
            Get
                Return _subnet
            End Get
            Set(ByVal Value As LukeSkywalker.IPNetwork.IPNetwork)
                _subnet = Value
            End Set
        End Property

        Public Property Master() As IPAddress
            Get
                Return _master
            End Get
            Set(ByVal Value As IPAddress)
                _master = Value
            End Set
        End Property

        Public Property MastersJoker() As Joker
            Get
                Return _mastersJoker
            End Get
            Set(ByVal Value As Joker)
                _mastersJoker = Value
            End Set
        End Property

        Public Sub Create(ByVal Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then
                Throw New ArgumentNullException("Payload")
            End If
            _processId = Integer.Parse(Payload(0))
            ' The four optional fields use an empty string for an absent value. For example, a
            ' reply with no master sends "" in field 3, and Create leaves Master as Nothing.
            If String.IsNullOrEmpty(Payload(1)) Then
                _IPAddress = Nothing
            Else
                _IPAddress = System.Net.IPAddress.Parse(Payload(1))
            End If
            If String.IsNullOrEmpty(Payload(2)) Then
                _subnet = Nothing
            Else
                _subnet = LukeSkywalker.IPNetwork.IPNetwork.Parse(Payload(2))
            End If
            If String.IsNullOrEmpty(Payload(3)) Then
                _master = Nothing
            Else
                _master = System.Net.IPAddress.Parse(Payload(3))
            End If
            If String.IsNullOrEmpty(Payload(4)) Then
                _mastersJoker = Nothing
            Else
                _mastersJoker = Joker.FromString(Payload(4))
            End If
        End Sub

        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            ' Dim sa(4) gives five elements. An absent value stays Nothing, which the join in
            ' IPMHelper.Generate writes as an empty field.
            Dim sa(4) As String
            sa(0) = _processId.ToString
            sa(1) = If(_IPAddress Is Nothing, Nothing, _IPAddress.ToString)
            sa(2) = If(_subnet Is Nothing, Nothing, _subnet.ToString)
            sa(3) = If(_master Is Nothing, Nothing, _master.ToString)
            sa(4) = If(_mastersJoker Is Nothing, Nothing, _mastersJoker.ToString)
            Return sa
        End Function

        Public Shared Function Prepare(ByVal masterAddress As IPAddress, masterJoker As Joker) As AckGetStatus
            Dim ai As New AckGetStatus

            ' Process ID, address and subnet describe the process building the reply, taken from
            ' the current process and MyNetwork.GetInstance; only the master values come from the
            ' caller.
            ai.ProcessId = System.Diagnostics.Process.GetCurrentProcess.Id

            With MyNetwork.GetInstance
                ai.IPAddress = .IPAddress
                ai.Subnet = .Subnet
            End With

            ai.Master = masterAddress
            ai._mastersJoker = masterJoker

            Return ai
        End Function
    End Class

    ''' <summary>
    ''' Reply to an instance start, carrying a message, a location name, a station ID and a group
    ''' ID.
    ''' </summary>
    Public Class AckInstanceStart
        Inherits AbstractMessage
        Implements IInterProcessMessage

        Public Const CommandName = "AckInstanceStart"

        Private _message As String
        Private _locationName As String
        Private _stationId As PhysicalAddress
        Private _groupId As Integer

        Public Property Message() As String
            Get
                Return _message
            End Get
            Set(ByVal Value As String)
                _message = Value
            End Set
        End Property

        Public Property LocationName() As String
            Get
                Return _locationName
            End Get
            Set(ByVal Value As String)
                _locationName = Value
            End Set
        End Property

        Public Property StationId() As PhysicalAddress
            Get
                Return _stationId
            End Get
            Set(ByVal Value As PhysicalAddress)
                _stationId = Value
            End Set
        End Property

        Public Property GroupId() As Integer
            Get
                Return _groupId
            End Get
            Set(ByVal Value As Integer)
                _groupId = Value
            End Set
        End Property

        Public Sub Create(ByVal Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then
                Throw New ArgumentNullException("Payload")
            End If
            _message = Payload(0)
            _locationName = Payload(1)
            ' The station ID has three encodings: empty for Nothing, "0" for PhysicalAddress.None,
            ' otherwise the hex string that PhysicalAddress.Parse accepts.
            If String.IsNullOrEmpty(Payload(2)) Then
                _stationId = Nothing
            ElseIf Payload(2) = "0" Then
                _stationId = PhysicalAddress.None
            Else
                _stationId = PhysicalAddress.Parse(Payload(2))
            End If
            _groupId = Integer.Parse(Payload(3))
        End Sub

        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            Dim stationIdString As String
            If _stationId Is Nothing Then
                stationIdString = String.Empty
            ElseIf _stationId.Equals(PhysicalAddress.None) Then
                stationIdString = "0"
            Else
                ' ToString gives the bytes as hex digits without separators, for example
                ' "001A2B3C4D5E", the form PhysicalAddress.Parse reads back.
                stationIdString = _stationId.ToString
            End If
            ' _groupId becomes its decimal string here and is read back by Integer.Parse.
            Return New String() {_message, _locationName, stationIdString, _groupId}
        End Function

        Public Shared Function Prepare(ByVal message As String, ByVal locationName As String, stationId As PhysicalAddress, groupId As Integer) As AckInstanceStart
            Dim ai As New AckInstanceStart
            ai.Message = message
            ai.LocationName = locationName
            ai.StationId = stationId
            ai.GroupId = groupId
            Return ai
        End Function
    End Class

    ''' <summary>
    ''' Reply to a location-name change, with a success flag, a message, the location name and a
    ''' group ID.
    ''' </summary>
    Public Class AckSetLocationName
        Inherits AbstractMessage
        Implements IInterProcessMessage

        Public Const CommandName = "AckSetLocationName"

        Private _success As Boolean
        Private _message As String
        Private _groupId As Integer
        Private _locationName As String

        Public Property Success() As Boolean
            Get
                Return _success
            End Get
            Set(ByVal Value As Boolean)
                _success = Value
            End Set
        End Property

        Public Property Message() As String
            Get
                Return _message
            End Get
            Set(ByVal Value As String)
                _message = Value
            End Set
        End Property

        Public Property GroupId() As Integer
            Get
                Return _groupId
            End Get
            Set(ByVal Value As Integer)
                _groupId = Value
            End Set
        End Property

        Public Property LocationName() As String
            Get
                Return _locationName
            End Get
            Set(ByVal Value As String)
                _locationName = Value
            End Set
        End Property

        Public Sub Create(ByVal Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then
                Throw New ArgumentNullException("Payload")
            End If
            ' Field 0 is written from a Boolean, which converts to "True" or "False", the forms
            ' Boolean.Parse accepts.
            _success = Boolean.Parse(Payload(0))
            _message = Payload(1)
            _locationName = Payload(2)
            _groupId = Integer.Parse(Payload(3))
        End Sub

        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            ' Field order is success, message, location name, group ID, matching Create even
            ' though the properties are declared in another order.
            Return New String() {_success, _message, _locationName, _groupId}
        End Function

        ''' <summary>
        ''' Success form: Success is True, the message is Ack.OK, and the given name and group are
        ''' carried.
        ''' </summary>
        Public Shared Function Prepare(ByVal locationName As String, groupId As Integer) As AckSetLocationName
            Dim ai As New AckSetLocationName
            ai.Success = True
            ai.Message = Ack.OK
            ai.LocationName = locationName
            ai.GroupId = groupId
            Return ai
        End Function

        ''' <summary>
        ''' Failure form: carries only the message, with an empty location name and group 0.
        ''' </summary>
        Public Shared Function Prepare(ByVal message As String) As AckSetLocationName
            Dim ai As New AckSetLocationName
            ai.Success = False
            ai.Message = message
            ai.LocationName = String.Empty
            ai.GroupId = 0
            Return ai

        End Function


    End Class

End Namespace
