Option Explicit On
Option Strict On

Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Security.Principal
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Microsoft.SqlServer.Types
Imports obrenix.lib

Namespace ISM.Message

''' <summary>
''' "EMERGENCY" message
''' </summary>
Public Class Emergency
    Inherits AbstractMessage
    Implements IInterStationMessage
    Implements IShrinkableMessage

    ''' <summary>
    ''' Ctor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' This override only forwards to the base property, so that the base value can satisfy the
    ''' interface member through Implements.
    ''' </summary>
    Public Overrides Property SiteSpecific As Boolean Implements IInterStationMessage.SiteSpecific
        Get
            Return MyBase.SiteSpecific
        End Get
        Set(value As Boolean)
            MyBase.SiteSpecific = value
        End Set
    End Property

    ''' <summary>
    ''' The unique Id of this alert
    ''' </summary>
    Public Property ID As Guid

    ''' <summary>
    ''' The name of the category of this alert.
    ''' </summary>
    Public Property CategoryName As String

    ''' <summary>
    ''' MAC address of the station sending this ISM
    ''' </summary>
    ''' <returns></returns>
    Public Property RaisedAtStationId As PhysicalAddress

    ''' <summary>
    ''' The IP address at the time this message was generated
    ''' </summary>
    Public Property RaisedAtStationIP As IPAddress

    ''' <summary>
    ''' Legacy button presses have no user attached. Hence, we identify stations using SID
    ''' </summary>
    Public Property RaisedBySessionId As SecurityIdentifier

    ''' <summary>
    ''' The name of the location that emitted the alert
    ''' </summary>
    Public Property AtLocationName As String

    ''' <summary>
    ''' Which group does this alert belong to?
    ''' </summary>
    Public Property InGroupId As Integer

    ''' <summary>
    ''' Which group(s) are we aiming to reach?
    ''' </summary>
    Public Property TargetGroups As AssistanceGroupIdList

    ''' <summary>
    '''  The user name of the operator (or Nothing)
    ''' </summary>
    Public Property Username As String

    ''' <summary>
    ''' Which spatial reference siystem are we using?
    ''' </summary>
    Public Property SRID As SpatialReferenceId

    ''' <summary>
    ''' The emergency's postion (may be Empty if unavailable)
    ''' </summary>
    Public Property Position As SqlGeography

    ''' <summary>
    ''' Can be left empty
    ''' </summary>
    Public Property ContactTelephoneNumber As String

    ''' <summary>
    ''' Indicates the user's platform
    ''' </summary>
    Public Property Platform As evtera.lib.Misc.Platforms

    ''' <summary>
    ''' Has this Emergency been shrunken?
    ''' </summary>
    Public ReadOnly Property HasBeenShrunken As Boolean = False Implements IShrinkableMessage.HasBeenShrunken

    ''' <summary>
    ''' Has this emergency has been raised by a legacy button?
    ''' </summary>
    Public ReadOnly Property FromLegacyButton As Boolean = False

    ''' <summary>
    ''' Creates itself by reading from fromStream.
    ''' </summary>
    ''' <param name="fromStream"></param>
    ''' <exception cref="ArgumentNullException"></exception>
    ''' ' <exception cref="ArgumentOutOfRangeException"></exception>
    Public Sub Create(fromStream As Stream) Implements IInterStationMessage.Create
        ' Field order must mirror GetPayload exactly. The fields up to the group list are always
        ' read. Everything after that is read only if bytes remain, so shorter payloads still
        ' parse and any new field must be appended at the end.
        If (fromStream Is Nothing) Then Throw New ArgumentNullException(NameOf(fromStream))

        ' Disposing the BinaryReader also closes fromStream, so the caller cannot reuse it
        ' afterwards. The Position/Length checks below need a stream that supports seeking.
        Using rdr As New BinaryReader(fromStream)
            _id = New Guid(rdr.ReadBytes(16))
            _categoryName = rdr.ReadString
            ' The layout is fixed at 6 bytes for the MAC and 4 bytes for the IP, so the sender's
            ' address must be IPv4 for the following fields to line up.
            _raisedAtStationId = New PhysicalAddress(rdr.ReadBytes(6))
            _raisedAtStationIP = New IPAddress(rdr.ReadBytes(4))
            _raisedBySessionId = New SecurityIdentifier(rdr.ReadString)
            _atLocationName = rdr.ReadString
            _inGroupId = rdr.ReadInt32
            ' The group list is length-prefixed because its byte size varies. The Int32 count
            ' tells ReadBytes where the list ends.
            Dim ByteCount As Integer = rdr.ReadInt32
            _targetGroups = New AssistanceGroupIdList(rdr.ReadBytes(ByteCount))

            If (rdr.BaseStream.Position < rdr.BaseStream.Length) Then
                _username = rdr.ReadString
            End If

            If (rdr.BaseStream.Position < rdr.BaseStream.Length) Then
                _SRID = SpatialReferenceId.Parse(rdr.ReadString)
            Else
                ' A payload that ends before this field yields Null rather than leaving the
                ' previous value in place.
                _SRID = SpatialReferenceId.Null
            End If

            If (rdr.BaseStream.Position < rdr.BaseStream.Length) Then
                _position = SQLGeographyAsBinary.Read(rdr)
            Else
                _position = SqlGeography.Null
            End If

            If (rdr.BaseStream.Position < rdr.BaseStream.Length) Then
                _contactTelephoneNumber = rdr.ReadString
            End If

            If (rdr.BaseStream.Position < rdr.BaseStream.Length) Then
                _platform = evtera.lib.Platform.CharToEnum(rdr.ReadChar)
            Else
                ' Nothing on an enum is its zero value.
                _platform = Nothing
            End If

            If (rdr.BaseStream.Position < rdr.BaseStream.Length) Then
                _hasBeenShrunken = rdr.ReadBoolean
            Else
                _hasBeenShrunken = False
            End If

        End Using
    End Sub

    ''' <summary>
    ''' Returns THIS as a stream of bytes
    ''' </summary>
    ''' <returns></returns>
    Public Function GetPayload() As Stream Implements IInterStationMessage.GetPayload
        Dim Result As New MemoryStream
        Dim wrt As New BinaryWriter(Result)
        wrt.Write(_id.ToByteArray)
        ' BinaryWriter.Write(String) throws on Nothing, so missing strings are written as empty.
        ' After a round trip, Nothing therefore comes back as "".
        wrt.Write(If(String.IsNullOrEmpty(_categoryName), String.Empty, _categoryName))
        wrt.Write(_raisedAtStationId.GetAddressBytes)
        wrt.Write(_raisedAtStationIP.GetAddressBytes)
        ' The SID is written in its string form so Create can rebuild it with New
        ' SecurityIdentifier(String).
        wrt.Write(_raisedBySessionId.ToString)
        wrt.Write(If(String.IsNullOrEmpty(_atLocationName), String.Empty, _atLocationName))
        wrt.Write(_inGroupId)
        Dim Buf As Byte() = _targetGroups.ToByteArray
        wrt.Write(Buf.Length)
        wrt.Write(Buf)
        wrt.Write(If(String.IsNullOrEmpty(_username), String.Empty, _username))
        wrt.Write(_SRID.ToString)
        SQLGeographyAsBinary.Write(_position, wrt)
        wrt.Write(If(String.IsNullOrEmpty(_contactTelephoneNumber), String.Empty, _contactTelephoneNumber))
        wrt.Write(evtera.lib.Platform.EnumToChar(_platform))
        ' This flag is the last field written, matching the last optional field read in Create.
        wrt.Write(_hasBeenShrunken)
        wrt.Flush()
        ' The stream is returned positioned at its end, so a reader must seek to 0 first. The
        ' writer is not disposed so that Result stays open.
        Return Result
    End Function

    ''' <summary>
    ''' Create from parts
    ''' </summary>
    ''' <param name="fromParts"></param>
    Public Sub Create(fromParts() As String) Implements IInterStationMessage.Create
        ' Fields 0 to 11 are required. Index 12 (platform char) and index 13 (shrunk flag) are
        ' optional, for part lists that stop earlier.
        If (fromParts.Length < 12) Then Throw New ArgumentOutOfRangeException(NameOf(fromParts), "insufficient fields")
        _id = New Guid(fromParts(0))
        _categoryName = fromParts(1)
        _raisedAtStationId = PhysicalAddress.Parse(fromParts(2).ToUpper)
        _raisedAtStationIP = IPAddress.Parse(fromParts(3))
        _raisedBySessionId = New SecurityIdentifier(fromParts(4))
        _atLocationName = fromParts(5)
        _inGroupId = Integer.Parse(fromParts(6))
        _targetGroups = AssistanceGroupIdList.Parse(fromParts(7))
        _username = fromParts(8)
        _SRID = SpatialReferenceId.Parse(fromParts(9))
        ' The literal "Null" marks a missing position. Any other text is handed to
        ' SqlGeography.Parse.
        _position = If(fromParts(10) = "Null", SqlGeography.Null, SqlGeography.Parse(fromParts(10)))
        _contactTelephoneNumber = fromParts(11)
        _platform = If(fromParts.Length > 12,
                       evtera.lib.Platform.CharToEnum(CChar(fromParts(12))),
                       Nothing)
        ' Only "Y" in either case means shrunk. Any other value reads as not shrunk.
        _hasBeenShrunken = If(fromParts.Length > 13, fromParts(13).ToUpper = "Y", False)
    End Sub

    Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts
        ' The element order must match the indices Create(fromParts) reads. Index 10 is a string
        ' and index 13 is "Y"/"N", which is what that method parses.
        Return New Object() {_id, _categoryName, _raisedAtStationId, _raisedAtStationIP, _raisedBySessionId,
            _atLocationName, _inGroupId, _targetGroups, _username, _SRID, GeoCoding.SqlGeographyPointRounded(_position, 4).ToString,
            _contactTelephoneNumber, evtera.lib.Platform.EnumToChar(_platform), If(_hasBeenShrunken, "Y", "N")}
    End Function

    ''' <summary>
    ''' Prepares THIS by using parameters
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="categoryName"></param>
    ''' <param name="sessionSID"></param>
    ''' <param name="atLocationName"></param>
    ''' <param name="inGroupId"></param>
    ''' <param name="targetGroups"></param>
    ''' <param name="userName"></param>
    ''' <param name="SRID"></param>
    ''' <param name="position"></param>
    ''' <returns></returns>
    Public Shared Function Prepare(id As Guid,
                                   categoryName As String,
                                   sessionSID As SecurityIdentifier,
                                   atLocationName As String,
                                   inGroupId As Integer,
                                   targetGroups As AssistanceGroupIdList,
                                   userName As String,
                                   SRID As SpatialReferenceId,
                                   position As SqlGeography,
                                   contactTelephoneNumber As String,
                                   platform As evtera.lib.Misc.Platforms) As Emergency

        Dim network As MyNetwork = MyNetwork.GetInstance()
        ' The header station fields and the RaisedAt fields come from the same network instance
        ' and device id, so a freshly prepared alert reports the same station in both places.
        Return New Emergency With {
            .StationIP = network.IPAddress,
            .StationId = station_settings.Fetch.DeviceId,
            ._id = id,
            ._categoryName = categoryName,
            ._raisedAtStationId = station_settings.Fetch.DeviceId,
            ._raisedAtStationIP = network.IPAddress,
            ._raisedBySessionId = sessionSID,
            ._atLocationName = atLocationName,
            ._inGroupId = inGroupId,
            ._targetGroups = New AssistanceGroupIdList(targetGroups),
            ._username = userName,
            ._SRID = SRID,
            ._position = position,
            ._contactTelephoneNumber = contactTelephoneNumber,
            ._platform = platform,
            ._hasBeenShrunken = False}
    End Function

    ''' <summary>
    ''' Prepares THIS by using "e"
    ''' </summary>
    ''' <param name="e"></param>
    ''' <returns></returns>
    Public Shared Function Prepare(e As evtera.lib.Emergency) As Emergency
        ' The ArgumentNullException is raised here, before any field of e is read. TelephoneNumber
        ' maps onto ContactTelephoneNumber.
        If (e Is Nothing) Then Throw New ArgumentNullException(NameOf(e))
        With e
            Return Prepare(.ID,
                           .CategoryName,
                           .RaisedBySessionId,
                           .AtLocationName,
                           .InGroupId,
                           .TargetGroups,
                           .Username,
                           .SRID,
                           .Position,
                           .TelephoneNumber,
                           .Platform)
        End With
    End Function

    ''' <summary>
    ''' Indicates the message type
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property MessageType As MessageType Implements IInterStationMessage.MessageType
        Get
            Return MessageType.Emergency
        End Get
    End Property

    Public Property StationId As PhysicalAddress Implements IInterStationMessage.StationId
    Public Property StationIP As IPAddress Implements IInterStationMessage.StationIP
    Public Shadows Property HeaderFlags As Options
        Get
            Return MyBase.HeaderFlags
        End Get
        Set(value As Options)
            MyBase.HeaderFlags = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a trimmed copy and leaves this instance's string properties untouched. Fields are
    ''' cut in a fixed order: session SID, then telephone number, then username. Each later step
    ''' runs only while savingNeeded is still positive. savingNeeded is counted in bytes of the
    ''' given encoding, and UTF-8 is the default.
    ''' </summary>
    Private Function Shrink(savingNeeded As Integer,
                                    Optional encoding As Text.Encoding = Nothing) As IInterStationMessage Implements IShrinkableMessage.Shrink
        ' A non-positive request returns this same instance, not a copy, and HasBeenShrunken stays
        ' False.
        If (savingNeeded <= 0) Then Return Me

        If (encoding Is Nothing) Then encoding = Text.Encoding.UTF8
        ' MemberwiseClone is shallow. Position, TargetGroups and the address objects are shared
        ' between this instance and the copy.
        Dim Result As Emergency = DirectCast(Me.MemberwiseClone, Emergency)

        ' shrink item by item

        If (savingNeeded > 0) Then
            Result.RaisedBySessionId = WellKnownSID.Nobody
            ' Savings are measured between this instance's value and the copy's new value. For
            ' example, if the SID string shrinks from 40 to 10 bytes, savingNeeded drops by 30.
            savingNeeded -= StringHelper.DifferenceInBytes(RaisedBySessionId.ToString, Result.RaisedBySessionId.ToString, encoding)
        End If

        If (savingNeeded > 0) Then
            Result.ContactTelephoneNumber = StringHelper.EllipsizeByDiff(ContactTelephoneNumber, savingNeeded)
            savingNeeded -= StringHelper.DifferenceInBytes(ContactTelephoneNumber, Result.ContactTelephoneNumber, encoding)
        End If

        If (savingNeeded > 0) Then
            Result.Username = StringHelper.EllipsizeByDiff(Username, savingNeeded)
            savingNeeded -= StringHelper.DifferenceInBytes(Username, Result.Username, encoding)
        End If

        ' The copy is marked as shrunk even when savingNeeded is still positive after all three
        ' steps. The caller has to measure the result again to know whether it now fits.
        Result._hasBeenShrunken = True
        Return Result
    End Function

End Class


''' <summary>
''' "EMERGENCYOVER" message
''' </summary>
Public Class EmergencyOver
    Inherits AbstractMessage
    Implements IInterStationMessage

    ''' <summary>
    ''' This override only forwards to the base property, so that the base value can satisfy the
    ''' interface member through Implements.
    ''' </summary>
    Public Overrides Property SiteSpecific As Boolean Implements IInterStationMessage.SiteSpecific
        Get
            Return MyBase.SiteSpecific
        End Get
        Set(value As Boolean)
            MyBase.SiteSpecific = value
        End Set
    End Property

    ''' <summary>
    ''' The unique Id of this alert
    ''' </summary>
    Public Property ID As Guid

    ''' <summary>
    ''' The name of the location that emitted the alert
    ''' </summary>
    Public Property AtLocationName As String

    ''' <summary>
    ''' Has this alert been raised by a legacy type button?
    ''' </summary>
    Public ReadOnly Property FromLegacyButton As Boolean = False

    ''' <summary>
    ''' Creates itself by reading from fromStream.
    ''' </summary>
    ''' <param name="fromStream"></param>
    ''' <exception cref="ArgumentNullException"></exception>
    ''' ' <exception cref="ArgumentOutOfRangeException"></exception>
    Public Sub Create(fromStream As Stream) Implements IInterStationMessage.Create
        If (fromStream Is Nothing) Then Throw New ArgumentNullException(NameOf(fromStream))

        ' The payload is a 16-byte Guid plus one string. There is no remaining-bytes check, so
        ' both fields must always be present. Disposing the reader closes fromStream.
        Using rdr As New BinaryReader(fromStream)
            _id = New Guid(rdr.ReadBytes(16))
            _atLocationName = rdr.ReadString
        End Using
    End Sub

    ''' <summary>
    ''' Returns THIS as a stream of bytes
    ''' </summary>
    ''' <returns></returns>
    Public Function GetPayload() As Stream Implements IInterStationMessage.GetPayload
        Dim Result As New MemoryStream
        Dim wrt As New BinaryWriter(Result)
        wrt.Write(_id.ToByteArray)
        ' Nothing is written as an empty string, because BinaryWriter rejects a Nothing string.
        wrt.Write(If(String.IsNullOrEmpty(_atLocationName), String.Empty, _atLocationName))
        wrt.Flush()
        Return Result
    End Function

    ''' <summary>
    ''' Create from parts
    ''' </summary>
    ''' <param name="fromParts"></param>
    Public Sub Create(fromParts() As String) Implements IInterStationMessage.Create
        ' Only the first two parts are read, and any extra parts are ignored.
        If (fromParts.Length < 2) Then Throw New ArgumentOutOfRangeException(NameOf(fromParts), "insufficient fields")
        _id = New Guid(fromParts(0))
        _atLocationName = fromParts(1)
    End Sub

    Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts
        Return New Object() {_id, _atLocationName}
    End Function

    ''' <summary>
    ''' Prepares THIS by using parameters
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="atLocationName"></param>
    ''' <returns></returns>
    Public Shared Function Prepare(id As Guid,
                                   atLocationName As String) As EmergencyOver

        Dim network As MyNetwork = MyNetwork.GetInstance()
        Return New EmergencyOver With {
            .StationIP = network.IPAddress,
            .StationId = station_settings.Fetch.DeviceId,
            ._id = id,
            ._atLocationName = atLocationName
            }
    End Function

    ''' <summary>
    ''' Indicates the message type
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property MessageType As MessageType Implements IInterStationMessage.MessageType
        Get
            Return MessageType.EmergencyOver
        End Get
    End Property

    Public Property StationId As PhysicalAddress Implements IInterStationMessage.StationId
    Public Property StationIP As IPAddress Implements IInterStationMessage.StationIP
    Public Shadows Property HeaderFlags As Options
        Get
            Return MyBase.HeaderFlags
        End Get
        Set(value As Options)
            MyBase.HeaderFlags = value
        End Set
    End Property
End Class


''' <summary>
''' "GOODBYE" message
''' </summary>
Public Class Goodbye
    Inherits AbstractMessage
    Implements IInterStationMessage

    ''' <summary>
    ''' Ctor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Property SiteSpecific As Boolean Implements IInterStationMessage.SiteSpecific
        Get
            Return MyBase.SiteSpecific
        End Get
        Set(value As Boolean)
            MyBase.SiteSpecific = value
        End Set
    End Property

    ''' <summary>
    ''' Creates itself by reading from fromStream.
    ''' </summary>
    ''' <param name="fromStream"></param>
    ''' <exception cref="ArgumentNullException"></exception>
    Public Sub Create(fromStream As Stream) Implements IInterStationMessage.Create
        If (fromStream Is Nothing) Then Throw New ArgumentNullException(NameOf(fromStream))

        ' The payload is empty, so nothing is read. Disposing the reader still closes fromStream.
        Using rdr As New BinaryReader(fromStream)
        End Using
    End Sub


    ''' <summary>
    ''' Returns THIS as a stream of bytes
    ''' </summary>
    ''' <returns></returns>
    Public Function GetPayload() As Stream Implements IInterStationMessage.GetPayload
        Dim Result As New MemoryStream
        Dim wrt As New BinaryWriter(Result)
        wrt.Flush()
        ' The stream is returned empty, at position 0.
        Return Result
    End Function

    ''' <summary>
    ''' Prepares THIS by using parameters
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function Prepare() As Goodbye
        Dim network As MyNetwork = MyNetwork.GetInstance()
        Return New Goodbye With {
            .StationIP = network.IPAddress,
            .StationId = station_settings.Fetch.DeviceId}
    End Function

    Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts
        Return New Object() {}
    End Function

    ''' <summary>
    ''' Indicates the message type
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property MessageType As MessageType Implements IInterStationMessage.MessageType
        Get
            Return MessageType.Goodbye
        End Get
    End Property

    Public Property StationId As PhysicalAddress Implements IInterStationMessage.StationId
    Public Property StationIP As IPAddress Implements IInterStationMessage.StationIP

    ''' <summary>
    ''' Goodbye carries no fields, so the parts are ignored.
    ''' </summary>
    Public Sub Create(fromParts() As String) Implements IInterStationMessage.Create
    End Sub
    Public Shadows Property HeaderFlags As Options
        Get
            Return MyBase.HeaderFlags
        End Get
        Set(value As Options)
            MyBase.HeaderFlags = value
        End Set
    End Property
End Class


End Namespace
