Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation


Namespace ISM
''' <summary>
''' A message is filled either from a received stream or from its string parts, and goes out through
''' GetPayload or GetPayloadParts. GetPayloadParts declares no return type, so callers receive
''' Object and must cast it.
''' </summary>
Public Interface IInterStationMessage

  ''' <summary>
  ''' Read-only, so the type cannot be changed through this interface.
  ''' </summary>
  ReadOnly Property MessageType() As MessageType

  ''' <summary>
  ''' Defines if a pal application needs a reply to its questions
  ''' based on what station is replying
  ''' </summary>
  Property SiteSpecific() As Boolean

  ''' <summary>
  ''' Defines a message receiver distinct by a technical way, e.g. 
  ''' the station's (network) mac address
  ''' </summary>
  Property StationId() As PhysicalAddress

  ''' <summary>
  ''' Testmodeproperty resulting in the fact, that the switch always answers
  ''' </summary>
  Property StationIP() As IPAddress

  ''' <summary>
  ''' Creates the instance based on the incoming stream (client structure)
  ''' </summary>
  Sub Create(ByVal fromStream As Stream)

  ''' <summary>
  ''' Creates the instance by setting individual parameters
  ''' </summary>
  Sub Create(ByVal fromParts() As String)

  ''' <summary>
  ''' Returns a byteString for sending over the network
  ''' </summary>
  Function GetPayload() As Stream

  ''' <summary>
  ''' Returns an string-array representing the individual parts of a message
  ''' </summary>
  Function GetPayloadParts()

End Interface
End Namespace
