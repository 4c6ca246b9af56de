' Carries an emergency alert between processes as a fixed fourteen-field string array. Prepare
' builds the message in the sending process, either from single values or from an Emergency, and
' stamps it with the current process ID. GetPayload flattens it for sending, and Create rebuilds
' the properties from the same array on the receiving side. Create and GetPayload must keep the
' same field order and encodings, because each field is found only by its position.
Option Explicit On
Option Strict On

Imports System.Diagnostics.Process
Imports System.Net.NetworkInformation.PhysicalAddress

Imports Microsoft.SqlServer.Types.SqlGeography

Imports System.Security.Principal.SecurityIdentifier

Namespace IPM.Message
Public Class RaiseEmergency
    Inherits AbstractMessage
    Implements IInterProcessMessage

    Public Const CommandName As String = NameOf(RaiseEmergency)

    ''' <summary>PID of the sender</summary>
    Public Property ProcessId As Integer

    Public Property ID As Guid
    Public Property CategoryName As String
    Public Property RaisedAtStationId() As Net.NetworkInformation.PhysicalAddress
    Public Property RaisedBySessionId() As Security.Principal.SecurityIdentifier
    Public Property AtLocationName As String
    Public Property InGroupId As Integer
    Public Property TargetGroups As AssistanceGroupIdList
    Public Property RaisedByUsername As String
    Public Property AtSRID As SpatialReferenceId
    Public Property AtPosition As Microsoft.SqlServer.Types.SqlGeography
    Public Property ContactTelephoneNumber As String
    Public Property Platform As Misc.Platforms
    Public Property FromLegacyButton As Boolean

    ''' <summary>Do populate this object from a string array</summary>
    Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
        If Payload Is Nothing Then
            Throw New ArgumentNullException(NameOf(Payload))
        End If

        ' Payload fields by index are: 0 process ID, 1 ID, 2 category, 3 station, 4 session, 5
        ' location, 6 group, 7 target groups, 8 legacy-button flag, 9 username, 10 spatial
        ' reference, 11 position, 12 telephone and 13 platform. An array with fewer than fourteen
        ' elements makes the indexing throw.
        _ProcessId = Integer.Parse(Payload(0))

        _ID = New Guid(Payload(1))
        _categoryName = Payload(2)

        'Payload(3)
        If String.IsNullOrEmpty(Payload(3)) Then
            ' These three cases reverse GetPayload. An empty or Nothing field means no station,
            ' "0" means PhysicalAddress.None, and any other text is parsed as a hardware address
            ' such as "001122334455".
            _raisedAtStationId = Nothing
        ElseIf Payload(3) = "0" Then
            _raisedAtStationId = Net.NetworkInformation.PhysicalAddress.None
        Else
            _RaisedAtStationId = Net.NetworkInformation.PhysicalAddress.Parse(Payload(3))
        End If

        'Payload(4)
        If String.IsNullOrEmpty(Payload(4)) Then
            ' An empty field stands for no session. Any other text is read as a SID in the string
            ' form that SecurityIdentifier.ToString writes in GetPayload.
            _raisedBySessionId = Nothing
        Else
            _raisedBySessionId = New Security.Principal.SecurityIdentifier(Payload(4))
        End If

        _atLocationName = Payload(5)
        ' CType from String uses Visual Basic numeric conversion, which reverses the CStr used for
        ' this field in GetPayload.
        _inGroupId = CType(Payload(6), Integer)
        _targetGroups = AssistanceGroupIdList.Parse(Payload(7))
        ' Boolean.Parse accepts the "True" or "False" text that Boolean.ToString writes.
        _fromLegacyButton = Boolean.Parse(Payload(8))

        'Payload(9)
        _raisedByUsername = Payload(9)

        _atSrid = SpatialReferenceId.Parse(Payload(10))

        'Payload(11)
        _atPosition = If(Payload(11) = "Null",
            Microsoft.SqlServer.Types.SqlGeography.Null,
            Microsoft.SqlServer.Types.SqlGeography.Parse(Payload(11)))

        _contactTelephoneNumber = Payload(12)

        'Payload(13)
        _platform = [lib].Platform.CharToEnum(CChar(Payload(13)))

    End Sub

    Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
        Dim raisedAtStationIdString As String
        ' Station encoding, reversed by Create: Nothing becomes an empty field, and a real address
        ' becomes its ToString text.
        If _raisedAtStationId Is Nothing Then
            raisedAtStationIdString = String.Empty
        ElseIf _raisedAtStationId.Equals(Net.NetworkInformation.PhysicalAddress.None) Then
            raisedAtStationIdString = "0"
        Else
            raisedAtStationIdString = _raisedAtStationId.ToString()
        End If
        ' This dereferences TargetGroups, AtSRID and AtPosition, so they must be set. Both Prepare
        ' overloads ensure this by rejecting Nothing for them. A session of Nothing goes out as a
        ' Nothing element, which Create reads back as Nothing.
        Return {
            _processId.ToString(),
            _ID.ToString(),
            _categoryName,
            raisedAtStationIdString,
            If(_raisedBySessionId Is Nothing, Nothing, _raisedBySessionId.ToString()),
            _AtLocationName,
            CStr(_InGroupId),
            _TargetGroups.ToString(),
            _fromLegacyButton.ToString(),
            _raisedByUsername,
            _AtSRID.ToString(),
            _AtPosition.ToString(),
            _ContactTelephoneNumber,
            CStr([lib].Platform.EnumToChar(_platform))
        }
    End Function

    ''' <summary>
    ''' Throws ArgumentNullException, naming the parameter, for a missing station, session, spatial
    ''' reference, position or target group list. Category, location, username and telephone may be
    ''' Nothing and are passed through unchanged. ProcessId always comes from the calling process,
    ''' not from the arguments.
    ''' </summary>
    Public Shared Function Prepare(id As Guid,
        categoryName As String,
        raisedAtStationId As Net.NetworkInformation.PhysicalAddress,
        raisedBySessionId As Security.Principal.SecurityIdentifier,
        locationName As String,
        raisedByUserName As String,
        atSRID As SpatialReferenceId,
        atPosition As Microsoft.SqlServer.Types.SqlGeography,
        contactTelephoneNumber As String,
        platform As Misc.Platforms,
        groupId As Integer,
        targetGroups As AssistanceGroupIdList,
        fromLegacyButton As Boolean) As RaiseEmergency

        If raisedAtStationId Is Nothing Then
            Throw New ArgumentNullException(NameOf(raisedAtStationId))
        End If
        If raisedBySessionId Is Nothing Then
            Throw New ArgumentNullException(NameOf(raisedBySessionId))
        End If

        If atSRID Is Nothing Then
            Throw New ArgumentNullException(NameOf(atSRID))
        End If
        If atPosition Is Nothing Then
            Throw New ArgumentNullException(NameOf(atPosition))
        End If
        If targetGroups Is Nothing Then
            Throw New ArgumentNullException(NameOf(targetGroups))
        End If

        Dim e As New RaiseEmergency
        e.ProcessId = GetCurrentProcess.Id
        e.ID = id
        e.CategoryName = categoryName
        e.RaisedAtStationId = raisedAtStationId
        e.RaisedBySessionId = raisedBySessionId
        e.AtLocationName = locationName
        e.AtSRID = atSRID
        e.AtPosition = atPosition
        e.ContactTelephoneNumber = contactTelephoneNumber
        e.Platform = platform
        e.InGroupId = groupId
        ' Stores a new AssistanceGroupIdList built from targetGroups rather than the caller's
        ' instance.
        e.TargetGroups = New AssistanceGroupIdList(targetGroups)
        e.FromLegacyButton = fromLegacyButton

        e.RaisedByUsername = raisedByUserName
        Return e
    End Function

    ''' <summary>
    ''' Maps an Emergency onto the other overload, so the same null checks apply. For example, an
    ''' Emergency without a Position fails with ArgumentNullException for atPosition, not for e. Its
    ''' Username, SRID, Position, TelephoneNumber and AtLegacyButton fill the differently named
    ''' message properties.
    ''' </summary>
    Public Shared Function Prepare(e As Emergency) As RaiseEmergency

        If e Is Nothing Then
            Throw New ArgumentNullException(NameOf(e))
        End If
        With e
            Return RaiseEmergency.Prepare(id:=.ID,
                categoryName:=.CategoryName,
                raisedAtStationId:=.RaisedAtStationId,
                raisedBySessionId:=.RaisedBySessionId,
                locationName:=.AtLocationName,
                raisedByUserName:=.Username,
                atSRID:=.SRID,
                atPosition:=.Position,
                contactTelephoneNumber:=.TelephoneNumber,
                platform:=.Platform,
                groupId:=.InGroupId,
                targetGroups:=.TargetGroups,
                fromLegacyButton:=.AtLegacyButton)
        End With

    End Function

End Class
End Namespace
