Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Security.Principal
Imports System.Net
Imports evtera.lib
Imports Microsoft.SqlServer.Types
Imports evtera.lib.Misc
Imports evtera.control.lib
Imports System.Text
Imports obrenix.lib


Namespace ISM.Message
    ''' <summary>
    ''' The message sent when an emergency is attended. It travels either as a binary payload
    ''' (GetPayload and Create(Stream)) or as ordered text fields (GetPayloadParts and
    ''' Create(String())). It can also be cut down through IShrinkableMessage.
    ''' </summary>
    Public Class AttendingEmergency
        Inherits AbstractMessage


        Implements IInterStationMessage
        Implements IShrinkableMessage

        Public Property ID As Guid
        Public Property CategoryName As String

        Public Property RaisedAtStationId As PhysicalAddress
        Public Property RaisedBySessionId As SecurityIdentifier
        Public Property RaisedByLocationName As String
        Public Property RaisedByUserName As String
        Public Property RaisedByPhoneNumber As String
        Public Property RaisedInGroupId As Integer

        Public Property TargetGroups As evtera.lib.AssistanceGroupIdList


        Public Property ResponseFromSessionSID As SecurityIdentifier
        Public Property ResponseFromLocationName As String
        Public Property ResponseFromUserName As String
        Public Property RespondersPhoneNumber As String

        Public Property RaisedAtSRID As SpatialReferenceId

        Public Property RaisedAt As SqlGeography


        Public Property RespondersSRID As SpatialReferenceId

        Public Property RespondersPosition As SqlGeography

        Public Property RaisedOnPlatform As evtera.lib.Misc.Platforms

        Public Property ResponseFromPlatform As evtera.lib.Misc.Platforms

        ''' <summary>
        ''' This is set only through its backing field, in Create, Prepare and Shrink. It is written
        ''' as the last binary field and as text field 20.
        ''' </summary>
        Public ReadOnly Property HasBeenShrunken As Boolean = False Implements IShrinkableMessage.HasBeenShrunken

        Public ReadOnly Property FromLegacyButton As Boolean = False

        ''' <summary>
        '''     Cretes an Attending Emergency Message from a raw datagram stream
        ''' </summary>
        ''' <param name="fromStream">The Raw data stream</param>
        Public Sub Create(fromStream As Stream) Implements IInterStationMessage.Create
            ' Disposing the BinaryReader below also closes this stream, so the caller cannot reuse
            ' it afterwards.
            If fromStream Is Nothing Then Throw New ArgumentNullException(NameOf(fromStream))

            Using reader = New BinaryReader(fromStream)
                Dim tmps As String
                Dim groupsLength As Integer

                'id as byte[]
                _ID = New Guid(reader.ReadBytes(16))


                _CategoryName = reader.ReadString()


                'byte[]
                _RaisedAtStationId = New PhysicalAddress(reader.ReadBytes(6))

                'string SID
                tmps = reader.ReadString
                ' A malformed SID string throws here, and the rest of the stream is not read.
                _RaisedBySessionId = New SecurityIdentifier(tmps)

                _RaisedByLocationName = reader.ReadString

                'int
                _RaisedInGroupId = reader.ReadInt32

                'byte array of groups
                groupsLength = reader.ReadInt32
                ' The group bytes carry an Int32 length prefix. ReadBytes returns fewer bytes,
                ' rather than throwing, if the stream ends early.
                Dim groupBytes As Byte() = reader.ReadBytes(groupsLength)

                _TargetGroups = New evtera.lib.AssistanceGroupIdList(groupBytes)

                'string SID
                tmps = reader.ReadString
                _ResponseFromSessionSID = New SecurityIdentifier(tmps)
                'Responders location name
                _ResponseFromLocationName = reader.ReadString

                ' Every field from here on is optional, so shorter payloads still load. Each one
                ' is read only while bytes remain, which relies on Position and Length and so
                ' needs a seekable stream. Absent strings are left unchanged; absent SRIDs,
                ' positions and platforms fall back to Null or UnSet. The read order must stay
                ' identical to GetPayload.
                If reader.BaseStream.Position < reader.BaseStream.Length Then
                    'added 20210802
                    _RaisedByUserName = reader.ReadString()
                End If


                If reader.BaseStream.Position < reader.BaseStream.Length Then
                    'added 20210802
                    _ResponseFromUserName = reader.ReadString()
                End If


                If reader.BaseStream.Position < reader.BaseStream.Length Then
                    'added 20220912
                    _RaisedAtSRID = SpatialReferenceId.Parse(reader.ReadString)
                Else
                    _RaisedAtSRID = SpatialReferenceId.Null
                End If


                If reader.BaseStream.Position < reader.BaseStream.Length Then
                    'added 20220912
                    _RaisedAt = SQLGeographyAsBinary.Read(reader)

                Else
                    _RaisedAt = SqlGeography.Null
                End If


                If reader.BaseStream.Position < reader.BaseStream.Length Then
                    'added 20220912
                    _RespondersSRID = SpatialReferenceId.Parse(reader.ReadString)
                Else
                    _RespondersSRID = SpatialReferenceId.Null
                End If


                If reader.BaseStream.Position < reader.BaseStream.Length Then
                    'added 20220912
                    _RespondersPosition = SQLGeographyAsBinary.Read(reader)

                Else
                    _RespondersPosition = SqlGeography.Null
                End If

                If reader.BaseStream.Position < reader.BaseStream.Length Then
                    _RaisedByPhoneNumber = reader.ReadString
                End If

                If reader.BaseStream.Position < reader.BaseStream.Length Then
                    _RespondersPhoneNumber = reader.ReadString
                End If

                ' The platform is one char, decoded with the reader's default UTF-8 encoding to
                ' match the writer.
                If reader.BaseStream.Position < reader.BaseStream.Length Then
                    _RaisedOnPlatform = Platform.CharToEnum(reader.ReadChar)
                Else
                    _RaisedOnPlatform = Platforms.Unknown
                End If


                If reader.BaseStream.Position < reader.BaseStream.Length Then
                    _ResponseFromPlatform = Platform.CharToEnum(reader.ReadChar)
                Else
                    _ResponseFromPlatform = Platforms.Unknown
                End If

                If reader.BaseStream.Position < reader.BaseStream.Length Then
                    _HasBeenShrunken = reader.ReadBoolean
                Else
                    _HasBeenShrunken = False
                End If
            End Using
        End Sub

        ''' <summary>
        '''     Gets the payload to be transmitted
        ''' </summary>
        ''' <returns>A data stream containing the payload</returns>
        ''' <remarks>The datastream is the data after the header</remarks>
        Public Function GetPayload() As Stream Implements IInterStationMessage.GetPayload
            ' This must write fields in exactly the order Create(Stream) reads them. A new field
            ' must go at the end, because Create treats everything after the responder location
            ' name as optional.
            Dim result As MemoryStream
            Dim writer As BinaryWriter
            Dim tmp As Byte()


            ' Optional strings are written as empty because BinaryWriter.Write(String) rejects
            ' Nothing. RaisedAtStationId, both SIDs and TargetGroups have no such guard and must
            ' be set.
            result = New MemoryStream
            writer = New BinaryWriter(result)

            '1. ID
            writer.Write(_ID.ToByteArray)

            '2. category name
            writer.Write(If(String.IsNullOrEmpty(_CategoryName), String.Empty, _CategoryName))

            '3. raised at stationId
            writer.Write(_RaisedAtStationId.GetAddressBytes())

            '4. Raised by SID
            writer.Write(_RaisedBySessionId.ToString())

            '5. raised by Location name
            writer.Write(If(String.IsNullOrEmpty(_RaisedByLocationName), String.Empty, _RaisedByLocationName))

            '6. Raised in group
            writer.Write(_RaisedInGroupId)

            '7. Target group
            tmp = _TargetGroups.ToByteArray()
            ' Without this length prefix, Create could not tell where the group bytes end. The
            ' station id, by contrast, has no prefix: Create reads exactly 6 bytes, so
            ' GetAddressBytes must return 6.
            writer.Write(tmp.Length)
            writer.Write(tmp)

            '8. Responders SID
            writer.Write(_ResponseFromSessionSID.ToString())

            '9. Respondes location name
            writer.Write(If(String.IsNullOrEmpty(_ResponseFromLocationName), String.Empty, _ResponseFromLocationName))

            '10. Raised by user name
            writer.Write(If(String.IsNullOrEmpty(_RaisedByUserName), String.Empty, _RaisedByUserName))

            '11. Responders by user name
            writer.Write(If(String.IsNullOrEmpty(_ResponseFromUserName), String.Empty, _ResponseFromUserName))

            '12. Raised at Location system reference system
            writer.Write(_RaisedAtSRID.ToString)

            '13. Raised at location position
            SQLGeographyAsBinary.Write(_RaisedAt, writer)

            '14. Responders location system reference system

            writer.Write(_RespondersSRID.ToString)

            '15. Responders location position
            SQLGeographyAsBinary.Write(_RespondersPosition, writer)


            '16. raised by phone number
            writer.Write(If(String.IsNullOrEmpty(_RaisedByPhoneNumber), String.Empty, _RaisedByPhoneNumber))

            '17.responders by phone number
            writer.Write(If(String.IsNullOrEmpty(_RespondersPhoneNumber), String.Empty, _RespondersPhoneNumber))


            writer.Write(Platform.EnumToChar(_RaisedOnPlatform))

            writer.Write(Platform.EnumToChar(_ResponseFromPlatform))


            ' The shrink flag stays last so that readers of older, shorter payloads default it to
            ' False.
            writer.Write(_HasBeenShrunken)

            writer.Flush()


            ' The writer is not disposed, so the stream stays open. Its position is at the end, so
            ' callers must rewind before reading.
            Return result
        End Function


        ''' <summary>
        ''' Fields 1 to 17 (indexes 0 to 16) are required. Platforms and the shrink flag (indexes 17
        ''' to 19) are optional. Any parse failure throws and leaves earlier fields already
        ''' assigned.
        ''' </summary>
        Public Sub Create(fromParts As String()) Implements IInterStationMessage.Create
            ' A bad array length throws before any field is touched.
            If fromParts.Length < 17 Then Throw New ArgumentOutOfRangeException(NameOf(fromParts), "insufficient fields")

            '1. ID
            _ID = New Guid(fromParts(0))

            '2. category name
            _CategoryName = fromParts(1)

            '3. raised at station id
            _RaisedAtStationId = PhysicalAddress.Parse(fromParts(2).ToUpper())

            '4. Raised by SID
            _RaisedBySessionId = New SecurityIdentifier(fromParts(3))

            '5. raised by Location name
            _RaisedByLocationName = fromParts(4)

            '6. Raised in group
            _RaisedInGroupId = Int32.Parse(fromParts(5))


            '7. Target group
            _TargetGroups = AssistanceGroupIdList.Parse(fromParts(6))

            '8. Responders SID
            _ResponseFromSessionSID = New SecurityIdentifier(fromParts(7))

            '9. Respondes location name
            _ResponseFromLocationName = fromParts(8)

            '10. Raised by user name
            _RaisedByUserName = fromParts(9)

            '11. responders by user name
            _ResponseFromUserName = fromParts(10)

            '12. Raised at Location system reference system
            _RaisedAtSRID = SpatialReferenceId.Parse(fromParts(11))

            '13. Raised at location position
            _RaisedAt = If(fromParts(12) = "Null", SqlGeography.Null, SqlGeography.Parse(fromParts(12)))

            '14. Responders location system reference sytem
            _RespondersSRID = SpatialReferenceId.Parse(fromParts(13))

            '15. Responders location position
            _RespondersPosition = If(fromParts(14) = "Null", SqlGeography.Null, SqlGeography.Parse(fromParts(14)))

            '16. raised by phone number
            _RaisedByPhoneNumber = fromParts(15)

            '17.responders by phone number
            _RespondersPhoneNumber = fromParts(16)


            ' Only the first character of the text field is used as the platform char.
            If fromParts.Length > 17 Then

                _RaisedOnPlatform = Platform.CharToEnum(CType(fromParts(17), Char))
            Else
                _RaisedOnPlatform = Platforms.Unknown
            End If

            If fromParts.Length > 18 Then
                _ResponseFromPlatform = Platform.CharToEnum(CType(fromParts(18), Char))
            Else

                _ResponseFromPlatform = Platforms.Unknown
            End If

            If fromParts.Length > 19 Then
                ' Only "Y" in either case marks the message as shrunken; any other text counts as
                ' not shrunken.
                _HasBeenShrunken = fromParts(19).ToUpper() = "Y"
            Else
                _HasBeenShrunken = False
            End If
        End Sub

        ''' <summary>
        '''     Gets the payload parts of the message to be transmitted
        ''' </summary>
        ''' <returns>An array, containing the payload parts a being string values, to be parts </returns>
        Public Overrides Function GetPayloadParts() As Object Implements IInterStationMessage.GetPayloadParts

            ' The order must match the indexes in Create(String()). Both positions are turned into
            ' text here via GeoCoding.SqlGeographyPointRounded with 4, so parsing them back may
            ' not reproduce the exact stored position. Create(String()) also accepts the literal
            ' "Null" for them.
            Return New Object() {
                _ID,
                _CategoryName,
                _RaisedAtStationId,
                _RaisedBySessionId,
                _RaisedByLocationName,
                _RaisedInGroupId,
                _TargetGroups,
                _ResponseFromSessionSID,
                _ResponseFromLocationName,
                _RaisedByUserName,
                _ResponseFromUserName,
                _RaisedAtSRID,
                GeoCoding.SqlGeographyPointRounded(_RaisedAt, 4).ToString(),
                _RespondersSRID,
                GeoCoding.SqlGeographyPointRounded(_RespondersPosition, 4).ToString(),
                _RaisedByPhoneNumber,
                _RespondersPhoneNumber,
                Platform.EnumToChar(_RaisedOnPlatform),
                Platform.EnumToChar(_ResponseFromPlatform),
                If(_HasBeenShrunken, "Y", "N")
            }
        End Function

        ''' <summary>
        '''     Creates a message to be transmitted
        ''' </summary>
        ''' <param name="id">The id of the31 emergency</param>
        ''' <param name="categoryName">Localised name of the emergency Category to announce to assistance groups at the operational site</param>
        ''' <param name="raisedAtStationId">The Address of the station from which the Emergency was raised from</param>
        ''' <param name="raisedBySessionSID">The SID of the operator session raising the emergency.</param>
        ''' <param name="raisedByLocationName">The descriptive Name for the location at which the Emergency was raised.</param>
        ''' <param name="raisedInGroupId">Id of the Assistance Group ID from which the Emergency Category was selected. This helms to sort/group Emergencies at stations where many are available</param>
        ''' <param name="targetGroups">List of Assistance Groups targeted e.g Shift Manager, Co-driver, Paramedics and the Hospital.</param>
        ''' <param name="responseFromSessionSID">The SID of the operator session raising the emergency.</param>
        ''' <param name="responseFromLocationName">The descriptive Name for the location at which the Emergency was Responded to.</param>
        ''' <param name="raisedByUserName">Provide only for Legacy and Non PC based systems</param>
        ''' <param name="responseFromUserName">Provide only for Legacy and Non PC based systems</param>
        ''' <param name="raisedAtSRID">The spatial Reference system in use at the location on which the Emergency was raised on.</param>
        ''' <param name="raisedAtPosition">A text representation of the geocoordinate at which the Emergency was raised at</param>
        ''' <param name="respondersSRID">The spatial Reference system in use at the location on Responding unit location.</param>
        ''' <param name="respondersPosition">A text representation of the responding units geocoordinate</param>
        ''' <param name="raisedByPhoneNumber">Provide only for Legacy and Non PC based systems</param>
        ''' <param name="respondersPhoneNumber">Provide only for Legacy and Non PC based systems</param>
        ''' <param name="raisedOnPlatform">Provide only for Legacy and Non PC based systems</param>
        ''' <param name="responseFromPlatform">If responding from a Non PC class legacy system to PC system then Provide the legacy platform</param>
        Public Shared Function Prepare(
            id As Guid,
            categoryName As String,
            raisedAtStationId As PhysicalAddress,
            raisedBySessionSID As SecurityIdentifier,
            raisedByLocationName As String,
            raisedInGroupId As Integer,
            targetGroups As evtera.lib.AssistanceGroupIdList,
            responseFromSessionSID As SecurityIdentifier,
            responseFromLocationName As String,
            raisedByUserName As String,
            responseFromUserName As String,
            raisedAtSRID As SpatialReferenceId,
            raisedAtPosition As SqlGeography,
            respondersSRID As SpatialReferenceId,
            respondersPosition As SqlGeography,
            raisedByPhoneNumber As String,
            respondersPhoneNumber As String,
            raisedOnPlatform As evtera.lib.Misc.Platforms,
            responseFromPlatform As evtera.lib.Misc.Platforms
        ) As AttendingEmergency
            ' This stamps the sending station's IP and device id from local settings. Every other
            ' argument is stored as given without validation, so the preconditions of GetPayload
            ' still apply.
            Dim net As MyNetwork = MyNetwork.GetInstance()
            Return New AttendingEmergency With {
                .StationIP = net.IPAddress,
                .StationId = evtera.lib.Configuration.station_settings.Fetch().DeviceId,
                ._ID = id,
                ._CategoryName = categoryName,
                ._RaisedAtStationId = raisedAtStationId,
                ._RaisedBySessionId = raisedBySessionSID,
                ._RaisedByLocationName = raisedByLocationName,
                ._RaisedInGroupId = raisedInGroupId,
                ._TargetGroups = New evtera.lib.AssistanceGroupIdList(targetGroups),
                ._ResponseFromSessionSID = responseFromSessionSID,
                ._ResponseFromLocationName = responseFromLocationName,
                ._RaisedByUserName = raisedByUserName,
                ._ResponseFromUserName = responseFromUserName,
                ._RaisedAtSRID = raisedAtSRID,
                ._RaisedAt = raisedAtPosition,
                ._RespondersSRID = respondersSRID,
                ._RespondersPosition = respondersPosition,
                ._RaisedByPhoneNumber = raisedByPhoneNumber,
                ._RespondersPhoneNumber = respondersPhoneNumber,
                ._RaisedOnPlatform = raisedOnPlatform,
                ._ResponseFromPlatform = responseFromPlatform,
                ._HasBeenShrunken = False
            }
        End Function

        ''' <summary>
        '''     Gets the Type of message
        ''' </summary>
        ''' <returns>The message type value</returns>
        Public ReadOnly Property MessageType As MessageType Implements IInterStationMessage.MessageType
            Get
                Return ISM.MessageType.AttendingEmergency
            End Get
        End Property

        ''' <summary>
        '''     Gets or sets the Source-Station ID
        ''' </summary>
        ''' <value>The Id</value>
        Public Property StationId As PhysicalAddress Implements IInterStationMessage.StationId

        ''' <summary>
        '''     Gets or sets the Source-Station IP address
        ''' </summary>
        ''' <value>The IP address used for sending</value>
        Public Property StationIP As IPAddress Implements IInterStationMessage.StationIP

        Public Overrides Property SiteSpecific As Boolean Implements IInterStationMessage.SiteSpecific
            Get
                Return MyBase.SiteSpecific
            End Get
            Set(value As Boolean)
                MyBase.SiteSpecific = value
            End Set
        End Property

        ''' <summary>
        '''     Gets or sets the Header Options flags
        ''' </summary>
        Public Shadows Property HeaderFlags As Options
            Get
                Return MyBase.HeaderFlags
            End Get
            Set(value As Options)
                MyBase.HeaderFlags = value
            End Set
        End Property


#Region "Shrinkable"

        ''' <summary>
        ''' This is reachable only through IShrinkableMessage. It returns a MemberwiseClone copy
        ''' with fields reassigned, leaving this instance as it was. A non-positive saving returns
        ''' this same instance, unmarked. Otherwise fields are cut in a fixed order until the saving
        ''' is met, measured in bytes of the given encoding (UTF-8 by default). CategoryName,
        ''' RaisedByLocationName, the SRIDs and the positions are never cut.
        ''' </summary>
        Private Function Shrink(savingNeeded As Integer, Optional encoding As System.Text.Encoding = Nothing) As IInterStationMessage Implements IShrinkableMessage.Shrink
            If savingNeeded <= 0 Then Return Me
            If encoding Is Nothing Then encoding = System.Text.Encoding.UTF8

            Dim result = DirectCast(MemberwiseClone(), AttendingEmergency)

            If savingNeeded > 0 Then

                ' SIDs go first, replaced by the Nobody SID. For example, if 30 bytes are needed
                ' and this swap saves 38, savingNeeded becomes -8 and no later field changes.
                result.RaisedBySessionId = WellKnownSID.Nobody
                savingNeeded -= StringHelper.DifferenceInBytes(Me.RaisedBySessionId.ToString(), result.RaisedBySessionId.ToString(), encoding)
            End If

            If savingNeeded > 0 Then

                result.ResponseFromSessionSID = WellKnownSID.Nobody
                savingNeeded -= StringHelper.DifferenceInBytes(Me.ResponseFromSessionSID.ToString(), result.ResponseFromSessionSID.ToString(), encoding)
            End If


            ' The ellipsized text is asked to save the remainder, but the actual saving is
            ' measured back rather than assumed.
            If savingNeeded > 0 Then
                result.RaisedByPhoneNumber = StringHelper.EllipsizeByDiff(Me.RaisedByPhoneNumber, savingNeeded)

                savingNeeded -= StringHelper.DifferenceInBytes(Me.RaisedByPhoneNumber, result.RaisedByPhoneNumber, encoding)
            End If

            If savingNeeded > 0 Then
                result.RaisedByUserName = StringHelper.EllipsizeByDiff(Me.RaisedByUserName, savingNeeded)
                savingNeeded -= StringHelper.DifferenceInBytes(Me.RaisedByUserName, result.RaisedByUserName, encoding)
            End If

            If savingNeeded > 0 Then
                result.RespondersPhoneNumber = StringHelper.EllipsizeByDiff(Me.RespondersPhoneNumber, savingNeeded)
                savingNeeded -= StringHelper.DifferenceInBytes(Me.RespondersPhoneNumber, result.RespondersPhoneNumber, encoding)
            End If

            If savingNeeded > 0 Then
                result.ResponseFromUserName = StringHelper.EllipsizeByDiff(Me.ResponseFromUserName, savingNeeded)
                savingNeeded -= StringHelper.DifferenceInBytes(Me.ResponseFromUserName, result.ResponseFromUserName, encoding)
            End If

            If savingNeeded > 0 Then
                result.ResponseFromLocationName = StringHelper.EllipsizeByDiff(Me.ResponseFromLocationName, savingNeeded)
                savingNeeded -= StringHelper.DifferenceInBytes(Me.ResponseFromLocationName, result.ResponseFromLocationName, encoding)
            End If

            ' The copy is marked shrunken even when the target saving was not reached; no
            ' exception is raised here.
            result._HasBeenShrunken = True
            Return result
        End Function

#End Region
    End Class


End Namespace
