Imports System.Runtime.InteropServices

Namespace ISM
Public Class ISM
#Region " Constants "
    ''' <summary>Default buffer size for ISM messages</summary>
    Public Const DEFAULT_BUFFER_SIZE As Integer = 32785
#End Region

#Region " Enumerations "
    ''' <summary>Different types of ISM messages. Also used as ISM message type code.</summary>
    Enum MessageType As Byte
        '000s: basic protocol
        Heartbeat = &H0 'M->          and ->M/S
        ''' <summary>
        ''' Members without an explicit value count up from Heartbeat, so Hello is 1 and
        ''' InterSubnetHeartbeat is 8. These values are sent as the wire type code, so inserting or
        ''' reordering members changes the protocol.
        ''' </summary>
        Hello                   '->M          and ->M/S
        Welcome                 'M->
        NetworkSnapshot         'M->
        Goodbye                 '     ->M/S
        IamMaster               '     ->M/S
        HelloSubnet             'S->M
        WelcomeToSubnet         'M->S
        InterSubnetHeartbeat    'M<>M
        ''' <summary>
        ''' The explicit 9 matches what the implicit sequence would already give.
        ''' </summary>
        Relay = 9               'S->M->M->S

        ''' <summary>
        ''' &amp;HA is 10; the members after it get 11 through 15, so ARCount is 15.
        ''' </summary>
        CheckSiteSettings = &HA
        RequestLicence
        OfferLicence
        Refresh
        Count
        ARCount
        ''' <summary>
        ''' Emergency codes start at 50, so AttendingEmergency is 51 and EmergencyOver is 52.
        ''' </summary>
        Emergency = 50
        AttendingEmergency
        EmergencyOver
        ''' <summary>
        ''' Ack and AckRelay use 128 and 129, the top half of the one-byte code range.
        ''' </summary>
        Ack = 128
        AckRelay = 129
    End Enum

    ''' <summary>Flags that can be or'ed together in the flags field of a Message</summary>
    <Flags()> Public Enum Options
        ''' <summary>Header.Flags bit that indicates the message was sent by the StationID
        ''' in the payload, not the station at the source IP/MAC</summary>
        ''' <remarks>From v1.1</remarks>
        SentBySubnetMaster = &H1

        ''' <summary>Header.Flags bit that indicates the message was sent from a SM to an M on a remote
        ''' subnet, instead of being sent directly from the SID to the M or just to all stations on 
        ''' the same subnet as the original sender.</summary>
        ''' <remarks>From v1.1</remarks>
        RelayedFromSubnet = &H2

        ''' <summary>Header.Flags bit that indicates the message was sent from the bridge to the Ms of a different site</summary>
        ''' <remarks>From v1.1</remarks>
        RelayedFromBridge = &H4
    End Enum
#End Region

#Region " Structures "
    ''' <summary>Data that goes at the start of every Inter-Station Message (ISM)</summary>
    ''' <remarks>Starting 2014-03-11, removed options, some names and types changed to match v1.1</remarks>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> Public Structure Header
        ''' <remarks>Was Uint32 (pre v1.1)</remarks>
        <MarshalAs(UnmanagedType.U1)> Public Type As MessageType
        ''' <summary>
        ''' With Pack 1 the marshalled header is 23 bytes: 1 type byte, 4 IP bytes, 6 MAC bytes, 4
        ''' flag bytes, 6 SiteId bytes and 2 length bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public IP As Byte()
        ''' <remarks>Was 48 bit (pre v1.1)</remarks>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)> Public MAC As Byte()
        ''' <summary>
        ''' Flags takes four bytes on the wire, although only the low three bits are defined.
        ''' </summary>
        <MarshalAs(UnmanagedType.I4)> Public Flags As Options
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)> Public SiteId As Byte()
        ''' <remarks>Was 32 bit, is little-endian, now 16</remarks>
        Public PayloadLength As Int16
    End Structure
#End Region

    ''' <summary>Convert a ISM.ISM.MessageType enum value to the underlying AbstractMessage object type</summary>
    ''' <param name="mt">the message type</param>
    ''' <returns>the message type's underlying System.Type</returns>
    ''' <remarks>May return a legacy type for deprecated message types.
    ''' Returns Nothing for any unsupported message types not covered.</remarks>
    Public Shared Function MessageTypeEnumToType(ByVal mt As ISM.MessageType) As Type
        ' CheckSiteSettings is the one defined member without a case here, so it returns Nothing,
        ' as do undefined byte values.
        Select Case mt
            Case ISM.MessageType.Ack : Return GetType(Message.Ack)
            Case ISM.MessageType.AckRelay : Return GetType(Message.AckRelay)
            Case ISM.MessageType.ARCount : Return GetType(Message.AvailableResponderCount)
            Case ISM.MessageType.AttendingEmergency : Return GetType(Message.AttendingEmergency)
            Case ISM.MessageType.Count : Return GetType(Message.Count)
            Case ISM.MessageType.Emergency : Return GetType(Message.Emergency)
            Case ISM.MessageType.EmergencyOver : Return GetType(Message.EmergencyOver)
            Case ISM.MessageType.Goodbye : Return GetType(Message.Goodbye)
            Case ISM.MessageType.Heartbeat : Return GetType(Message.Heartbeat)
            Case ISM.MessageType.Hello : Return GetType(Message.Hello)
            Case ISM.MessageType.HelloSubnet : Return GetType(Message.HelloSubnet)
            Case ISM.MessageType.IamMaster : Return GetType(Message.IAmMaster)
            Case ISM.MessageType.InterSubnetHeartbeat : Return GetType(Message.InterSubnetHeartbeat)
            Case ISM.MessageType.NetworkSnapshot : Return GetType(Message.NetworkSnapshot)
            Case ISM.MessageType.OfferLicence : Return GetType(Message.OfferLicence)
            Case ISM.MessageType.Refresh : Return GetType(Message.Refresh)
            Case ISM.MessageType.Relay : Return GetType(Message.Relay)
            Case ISM.MessageType.RequestLicence : Return GetType(Message.RequestLicence)
            Case ISM.MessageType.Welcome : Return GetType(Message.Welcome)
            Case ISM.MessageType.WelcomeToSubnet : Return GetType(Message.WelcomeToSubnet)

            Case Else : Return Nothing
        End Select
    End Function


End Class
End Namespace
