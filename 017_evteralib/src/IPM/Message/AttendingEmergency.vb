Imports System.Data.SqlTypes
Imports System.Net.NetworkInformation
Imports System.Security.Principal

Imports Microsoft.SqlServer.Types

Namespace IPM.Message
    ' AttendingEmergency 
    Public Class AttendingEmergency
        Inherits AbstractMessage
        Implements IInterProcessMessage

        ''' <summary>
        ''' Sent when someone responds to an emergency. It has 22 positional fields; Create indices
        ''' and the GetPayload array order must stay in step.
        ''' </summary>
        Public Const CommandName = "AttendingEmergency"

        Public Property ProcessId As Integer
        Public Property ID As Guid
        Public Property CategoryName As String
        Public Property RaisedAtStationId As PhysicalAddress
        Public Property RaisedBySessionSID As SecurityIdentifier
        Public Property RaisedByLocationName As String
        Public Property RaisedInGroupId As Integer
        Public Property TargetGroups As AssistanceGroupIdList
        Public Property RaisedByUserName As String
        Public Property RaisedByPhoneNumber As String
        Public Property RaisedAtSRID As SpatialReferenceId
        Public Property RaisedAtPosition As SqlGeography
        Public Property ResponseFromStationId As PhysicalAddress
        Public Property ResponseFromSessionSID As SecurityIdentifier
        Public Property ResponseFromLocationName As String
        Public Property ResponseFromUserName As String
        Public Property RespondersPhoneNumber As String
        Public Property RespondersSRID As SpatialReferenceId
        Public Property RespondersPosition As SqlGeography
        Public Property RaisedOnPlatform As Misc.Platforms
        Public Property ResponseFromPlatform As Misc.Platforms
        Public Property FromLegacyButton As Boolean

        ''' <summary>
        ''' Fills every property from a 22-element array, reading each index in the same order that
        ''' GetPayload writes it. Extra elements are ignored. A short array throws
        ''' IndexOutOfRangeException at the first missing index, and a bad field throws from its
        ''' parser. In both cases the properties set before that point keep their new values, so a
        ''' failed Create leaves the object partly filled.
        ''' </summary>
        Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then Throw New ArgumentNullException("Payload")

            ' Integer.Parse rejects fractional text such as "2.5" with a FormatException.
            ProcessId = Integer.Parse(Payload(0))
            ' The Guid constructor reads the hyphenated form that Guid.ToString writes in
            ' GetPayload.
            ID = New Guid(Payload(1))
            CategoryName = Payload(2)
            ' Station ids use three forms. An empty field means no id, "0" means
            ' PhysicalAddress.None, and anything else is parsed as an address.
            If String.IsNullOrEmpty(Payload(3)) Then
                RaisedAtStationId = Nothing
            ElseIf Payload(3) = "0" Then
                RaisedAtStationId = PhysicalAddress.None
            Else
                RaisedAtStationId = PhysicalAddress.Parse(Payload(3))
            End If
            ' A missing SID is written as Nothing. It is read back as Nothing from either a null
            ' or an empty field.
            If String.IsNullOrEmpty(Payload(4)) Then
                RaisedBySessionSID = Nothing
            Else
                RaisedBySessionSID = New SecurityIdentifier(Payload(4))
            End If
            RaisedByLocationName = Payload(5)
            ' CInt is looser than Integer.Parse on field 0. It rounds numeric text to the nearest
            ' even integer, so "2.5" becomes 2 and "3.5" becomes 4.
            RaisedInGroupId = CInt(Payload(6))
            ' Field 7 goes straight to AssistanceGroupIdList.Parse. Its format must match what
            ' TargetGroups.ToString writes in GetPayload.
            TargetGroups = AssistanceGroupIdList.Parse(Payload(7))
            RaisedByUserName = Payload(8)
            RaisedByPhoneNumber = Payload(9)
            ' The SRID is read on its own, separately from the position that follows it.
            RaisedAtSRID = SpatialReferenceId.Parse(Payload(10))
            ' The literal "Null" stands for SqlGeography.Null and is not passed to Parse.
            RaisedAtPosition = If(Payload(11) = "Null", SqlGeography.Null, SqlGeography.Parse(Payload(11)))
            ' The responder's station id is decoded with the same three-way rule as the raiser's
            ' in field 3.
            If String.IsNullOrEmpty(Payload(12)) Then
                ResponseFromStationId = Nothing
            ElseIf Payload(12) = "0" Then
                ResponseFromStationId = PhysicalAddress.None
            Else
                ResponseFromStationId = PhysicalAddress.Parse(Payload(12))
            End If
            ' The responder's SID is decoded with the same null-or-empty rule as field 4.
            If String.IsNullOrEmpty(Payload(13)) Then
                ResponseFromSessionSID = Nothing
            Else
                ResponseFromSessionSID = New SecurityIdentifier(Payload(13))
            End If
            ResponseFromLocationName = Payload(14)
            ResponseFromUserName = Payload(15)
            RespondersPhoneNumber = Payload(16)
            RespondersSRID = SpatialReferenceId.Parse(Payload(17))
            ' This applies the same "Null" rule as the raiser's position in field 11.
            RespondersPosition = If(Payload(18) = "Null", SqlGeography.Null, SqlGeography.Parse(Payload(18)))
            ' Each platform travels as a single character through Platform.EnumToChar and
            ' Platform.CharToEnum.
            RaisedOnPlatform = Platform.CharToEnum(CChar(Payload(19)))
            ResponseFromPlatform = Platform.CharToEnum(CChar(Payload(20)))
            ' Boolean.Parse accepts "True" or "False" in any letter case, which matches what
            ' FromLegacyButton.ToString writes. Any other text throws FormatException.
            FromLegacyButton = Boolean.Parse(Payload(21))
        End Sub

        ''' <summary>
        ''' Builds the 22 strings in the index order that Create reads. To add or move a field,
        ''' change both methods and the count together. Station ids and SIDs are converted to
        ''' strings before the array is built, because each one needs a null branch.
        ''' </summary>
        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            ' The encoding here must mirror Create's station id rules.
            Dim raisedAtStationIdString As String
            ' Nothing becomes an empty string, which Create reads back as Nothing.
            If RaisedAtStationId Is Nothing Then
                raisedAtStationIdString = String.Empty
            ElseIf RaisedAtStationId.Equals(PhysicalAddress.None) Then
                raisedAtStationIdString = "0"
            Else
                ' PhysicalAddress.ToString writes the bytes as hex with no separators. For
                ' example, bytes 00-1A-2B-3C-4D-5E become "001A2B3C4D5E", which
                ' PhysicalAddress.Parse in Create reads back.
                raisedAtStationIdString = RaisedAtStationId.ToString
            End If
            Dim responseFromStationIdString As String
            ' The responder's station id uses the same empty / "0" / hex encoding as the raiser's.
            If ResponseFromStationId Is Nothing Then
                responseFromStationIdString = String.Empty
            ElseIf ResponseFromStationId.Equals(PhysicalAddress.None) Then
                responseFromStationIdString = "0"
            Else
                responseFromStationIdString = ResponseFromStationId.ToString
            End If
            ' TargetGroups, both SRIDs and both positions are dereferenced here, so they must be
            ' non-null. Prepare ensures this; Create leaves it to the parsers.
            Return {ProcessId.ToString,
                    ID.ToString,
                    CategoryName,
                    raisedAtStationIdString,
                    If(RaisedBySessionSID Is Nothing, Nothing, RaisedBySessionSID.ToString),
                    RaisedByLocationName,
                    CStr(RaisedInGroupId),
                    TargetGroups.ToString,
                    RaisedByUserName,
                    RaisedByPhoneNumber,
                    RaisedAtSRID.ToString,
                    RaisedAtPosition.ToString,
                    responseFromStationIdString,
                    If(ResponseFromSessionSID Is Nothing, Nothing, ResponseFromSessionSID.ToString),
                    ResponseFromLocationName,
                    ResponseFromUserName,
                    RespondersPhoneNumber,
                    RespondersSRID.ToString,
                    RespondersPosition.ToString,
                    CStr(Platform.EnumToChar(RaisedOnPlatform)),
                    CStr(Platform.EnumToChar(ResponseFromPlatform)),
                    FromLegacyButton.ToString}
        End Function

        ''' <summary>
        ''' Builds the message on the responder's side. ProcessId is always this process, not a
        ''' parameter. The text fields may be Nothing.
        ''' </summary>
        Public Shared Function Prepare(id As Guid,
                                       categoryName As String,
                                       raisedAtStationId As PhysicalAddress,
                                       raisedBySessionSID As SecurityIdentifier,
                                       raisedByLocationName As String,
                                       raisedInGroupId As Integer,
                                       targetGroups As AssistanceGroupIdList,
                                       raisedByUserName As String,
                                       raisedByPhoneNumber As String,
                                       raisedAtSRID As SpatialReferenceId,
                                       raisedAtPosition As SqlGeography,
                                       responseFromStationId As PhysicalAddress,
                                       responseFromSessionSID As SecurityIdentifier,
                                       responseFromLocationName As String,
                                       responseFromUserName As String,
                                       respondersPhoneNumber As String,
                                       respondersSRID As SpatialReferenceId,
                                       respondersPosition As SqlGeography,
                                       raisedOnPlatform As Misc.Platforms,
                                       responseFromPlatform As Misc.Platforms,
                                       fromLegacyButton As Boolean) As AttendingEmergency
            ' Station ids and SIDs are required here, although the payload can carry them as
            ' absent.
            If raisedAtStationId Is Nothing Then Throw New ArgumentNullException("raisedAtStationId")
            ' All required arguments are checked before any object is created. A bad argument
            ' therefore throws ArgumentNullException without leaving a half-built message behind.
            If raisedBySessionSID Is Nothing Then Throw New ArgumentNullException("raisedBySessionSID")
            If raisedAtSRID Is Nothing Then Throw New ArgumentNullException("raisedAtSRID")
            ' This rejects only a null reference. SqlGeography.Null passes the check, and
            ' GetPayload's ToString then writes it as text that Create maps back to
            ' SqlGeography.Null.
            If raisedAtPosition Is Nothing Then Throw New ArgumentNullException("raisedAtPosition")
            ' TargetGroups must be set because GetPayload calls its ToString without a null check.
            If targetGroups Is Nothing Then Throw New ArgumentNullException("targetGroups")
            If responseFromStationId Is Nothing Then Throw New ArgumentNullException("responseFromStationId")
            If responseFromSessionSID Is Nothing Then Throw New ArgumentNullException("responseFromSessionSID")
            If respondersSRID Is Nothing Then Throw New ArgumentNullException("respondersSRID")
            ' After this line, every property that GetPayload dereferences has been checked. The
            ' remaining arguments are text, integer, Boolean, enum or Guid values and are copied
            ' without checks.
            If respondersPosition Is Nothing Then Throw New ArgumentNullException("respondersPosition")

            Dim ret As New AttendingEmergency
            ' The sender's operating-system process id becomes payload field 0 for the receiver.
            ret.ProcessId = Process.GetCurrentProcess.Id
            ret.ID = id
            ' CategoryName and the other string fields may be Nothing. GetPayload places them in
            ' the array as Nothing, and Create assigns them back unchanged.
            ret.CategoryName = categoryName
            ret.RaisedAtStationId = raisedAtStationId
            ret.RaisedBySessionSID = raisedBySessionSID
            ret.RaisedByLocationName = raisedByLocationName
            ' The group id is copied as given. GetPayload writes it with CStr, and Create reads it
            ' with CInt.
            ret.RaisedInGroupId = raisedInGroupId
            ret.TargetGroups = targetGroups
            ret.RaisedByUserName = raisedByUserName
            ret.RaisedByPhoneNumber = raisedByPhoneNumber
            ret.RaisedAtSRID = raisedAtSRID
            ret.RaisedAtPosition = raisedAtPosition
            ret.ResponseFromStationId = responseFromStationId
            ret.ResponseFromSessionSID = responseFromSessionSID
            ret.ResponseFromLocationName = responseFromLocationName
            ret.ResponseFromUserName = responseFromUserName
            ret.RespondersPhoneNumber = respondersPhoneNumber
            ret.RespondersSRID = respondersSRID
            ret.RespondersPosition = respondersPosition
            ' The platforms are stored as enums here and converted to single characters only when
            ' GetPayload runs.
            ret.RaisedOnPlatform = raisedOnPlatform
            ret.ResponseFromPlatform = responseFromPlatform
            ' The Boolean is written as "True" or "False" by GetPayload.
            ret.FromLegacyButton = fromLegacyButton
            ' The returned message is fully populated and can be passed to GetPayload directly.
            Return ret
        End Function

    End Class

End Namespace
