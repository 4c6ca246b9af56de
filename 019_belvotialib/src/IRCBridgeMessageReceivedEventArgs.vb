Imports System.Net.NetworkInformation

Imports belvotia.lib.ISM


''' <summary>Container for <see cref="IRCBridge.IRCBridgeMessageReceived"/> args</summary>
Public Class IRCBridgeMessageReceivedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Neither field is checked for Nothing, so handlers should allow for missing values.
    ''' </summary>
    Private _stationId As PhysicalAddress
    Private _msgIn As IInterStationMessage

    ''' <summary>Identifies the station that sent the message</summary>
    Public Property StationId() As PhysicalAddress
        Get
            Return _stationId
        End Get
        Set(ByVal value As PhysicalAddress)
            _stationId = value
        End Set
    End Property


    ''' <summary>Message received, for inspection and possible modification.</summary>
    Public Property MsgIn() As IInterStationMessage
        Get
            Return _msgIn
        End Get
        Set(ByVal value As IInterStationMessage)
            ' A handler can replace the message here, and code that raised the event sees the
            ' replacement through the same args object.
            _msgIn = value
        End Set
    End Property


    ''' <param name="msgIn"><see cref="MsgIn"/></param>
    ''' <param name="stationid"><see cref="StationId"/></param>
    ''' <remarks>
    '''   September 2013: changed msgIn type from IAbstractMessage to IInterStationMessage
    '''   2016.05.19: changed StationId type from UInteger to PhysicalAddress
    ''' </remarks>
    Public Sub New(ByVal msgIn As IInterStationMessage, ByVal stationid As PhysicalAddress)
        _stationId = stationid
        _msgIn = msgIn
    End Sub
End Class
