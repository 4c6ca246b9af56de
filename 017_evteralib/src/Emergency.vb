' Models one emergency: who raised it, where and on what platform, which groups it targets, and
' who has responded. Its phase starts at Raised, moves to Responding when the first new attendee
' is added, and becomes AllClear only through AllClear(). PrepareNew builds an emergency raised on
' this Windows machine; the FromIPM overloads copy fields from incoming raise, attending and over
' messages. Attendees are keyed by station id and session SID, so repeated responses from one
' session collapse into a single entry.
Imports evtera.lib.IPM.Message
Imports Microsoft.SqlServer.Types

Public Class Emergency

    Private _id As Guid

    Public ReadOnly Property ID() As Guid
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property ShortId() As String
        Get
            ' The first six characters of the Guid's default hyphenated form, all taken from its
            ' first eight-digit group.
            Return _id.ToString.Substring(0, 6)
        End Get
    End Property

    Private _categoryName As String

    Public Property CategoryName() As String
        Get
            Return _categoryName
        End Get
        Set(ByVal value As String)
            _categoryName = value
        End Set
    End Property

    Private _raisedAtStationId As System.Net.NetworkInformation.PhysicalAddress

    Public Property RaisedAtStationId() As System.Net.NetworkInformation.PhysicalAddress
        Get
            Return _raisedAtStationId
        End Get
        Set(ByVal value As System.Net.NetworkInformation.PhysicalAddress)
            _raisedAtStationId = value
        End Set
    End Property

    Private _raisedBySessionId As System.Security.Principal.SecurityIdentifier

    Public Property RaisedBySessionId() As System.Security.Principal.SecurityIdentifier
        Get
            Return _raisedBySessionId
        End Get
        Set(ByVal value As System.Security.Principal.SecurityIdentifier)
            _raisedBySessionId = value
        End Set
    End Property

    Private _atLocationName As String

    Public Property AtLocationName() As String
        Get
            Return _atLocationName
        End Get
        Set(ByVal value As String)
            _atLocationName = value
        End Set
    End Property

    Private _inGroupId As Integer

    Public Property InGroupId() As Integer
        Get
            Return _inGroupId
        End Get
        Set(ByVal value As Integer)
            _inGroupId = value
        End Set
    End Property

    Private _targetGroups As AssistanceGroupIdList

    Public Property TargetGroups() As AssistanceGroupIdList
        Get
            Return _targetGroups
        End Get
        Set(ByVal value As AssistanceGroupIdList)
            _targetGroups = value
        End Set
    End Property

    ' public enum and property for the lifecycle of this emergency
    <Flags>
    Public Enum Phases As Integer
        ' ReSharper disable InconsistentNaming
        Raised = 1
        ''' <summary>
        ''' The values are distinct bits, so phases can be combined and masked; for example Raised
        ''' Or Responding is 3, which EmergencyList.SamePhase relies on.
        ''' </summary>
        Responding = 2
        AllClear = 4
        ' ReSharper restore InconsistentNaming
    End Enum

    Private _phase As Phases

    Public Property Phase() As Phases
        Get
            Return _phase
        End Get
        Set(ByVal value As Phases)
            _phase = value
        End Set
    End Property

    Private _username As String

    Public Property Username() As String
        Get
            Return _username
        End Get
        Set(ByVal value As String)
            _username = value
        End Set
    End Property

    Private _SRID As SpatialReferenceId

    Public Property SRID() As SpatialReferenceId
        Get
            Return _SRID
        End Get
        Set(ByVal value As SpatialReferenceId)
            _SRID = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as SqlGeography.Null, the spatial type's own null value, rather than Nothing.
    ''' </summary>
    Private _position As SqlGeography = SqlGeography.Null

    Public Property Position() As SqlGeography
        Get
            Return _position
        End Get
        Set(ByVal value As SqlGeography)
            _position = value
        End Set
    End Property

    Private _telephoneNumber As String

    Public Property TelephoneNumber() As String
        Get
            Return _telephoneNumber
        End Get
        Set(ByVal value As String)
            _telephoneNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Set only by the factory methods; an emergency built only through New keeps the enum's
    ''' default value.
    ''' </summary>
    Private _platform As Misc.Platforms

    Public ReadOnly Property Platform() As Misc.Platforms
        Get
            Return _platform
        End Get
    End Property

    Public ReadOnly Property Active() As Boolean
        Get
            ' The comparison is exact, so a combined value such as 3 is not reported as active;
            ' only a single Raised or Responding value counts.
            Return _phase = Phases.Raised OrElse _phase = Phases.Responding
        End Get
    End Property

    Private _atLegacyButton As Boolean

    Public ReadOnly Property AtLegacyButton() As Boolean
        Get
            Return _atLegacyButton
        End Get
    End Property

    Public ReadOnly Property Scene() As String
        Get
            ' Built fresh on each read from the platform, location and user name.
            Dim result = New PersonAndPlace(_platform, _atLocationName, _username).Description()
            Debug.Assert(result IsNot Nothing)
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Only the id and phase are set here; the factory methods fill in everything else.
    ''' </summary>
    Public Sub New(ByVal id As Guid)
        _id = id
        _phase = Phases.Raised
    End Sub

    ''' <summary>
    ''' The reference is read-only, but callers can still change the list's contents through
    ''' Attendees.
    ''' </summary>
    Private ReadOnly _attendees As New AttendeeList

    Public ReadOnly Property Attendees() As AttendeeList
        Get
            Return _attendees
        End Get
    End Property

    ''' <summary>
    ''' Returns True when a new station/session pair is recorded and False when that pair has
    ''' already responded. Station id, session SID and location name are required; user name, phone
    ''' and position are stored as given, including Nothing.
    ''' </summary>
    Public Function AddAttendee(ByVal ResponseFromStationId As System.Net.NetworkInformation.PhysicalAddress, ByVal ResponseFromSessionSID As System.Security.Principal.SecurityIdentifier, ByVal ResponseFromLocationName As String, ByVal responseFromUserName As String, ByVal respondersPhoneNumber As String, ByVal respondersPosition As SqlGeography) As Boolean
        If ResponseFromStationId Is Nothing Then
            Throw New ArgumentNullException("ResponseFromStationId")
        End If
        If ResponseFromSessionSID Is Nothing Then
            Throw New ArgumentNullException("ResponseFromSessionSID")
        End If
        If String.IsNullOrEmpty(ResponseFromLocationName) Then
            Throw New ArgumentNullException("ResponseFromLocationName")
        End If
        ' accept that stationId+sessionPIN pair may be seen more than once
        ' we are only interested in collapsing those down into a single entry

        ' ReSharper disable UseObjectOrCollectionInitializer
        Dim key As New StationIdSessionIdPair(ResponseFromStationId, ResponseFromSessionSID)
        ' ReSharper restore UseObjectOrCollectionInitializer

        If _attendees.ContainsKey(key) Then
            ' A repeated response leaves both the stored attendee details and the phase unchanged.
            Return False
        End If
        ' The attendee record holds location, phone, position and user name; the station and
        ' session are kept only in the key.
        _attendees.Add(key, New Attendee With {.LocationName = ResponseFromLocationName, .PhoneNumber = respondersPhoneNumber, .Position = respondersPosition, .UserName = responseFromUserName})

        ' Only Raised moves forward; an emergency that is already AllClear stays AllClear even
        ' though the attendee is recorded.
        If _phase = Phases.Raised Then
            _phase = Phases.Responding
        End If
        Return True
    End Function

    Public Function AddAttendee(ByVal msgin As AttendingEmergency) As Boolean
        If msgin Is Nothing Then
            Throw New ArgumentNullException("msgin")
        End If
        ' Forwards the message's responder fields, so the same null checks apply.
        Return AddAttendee(msgin.ResponseFromStationId, msgin.ResponseFromSessionSID, msgin.ResponseFromLocationName, msgin.ResponseFromUserName, msgin.RespondersPhoneNumber, msgin.RespondersPosition)
    End Function

    Public Function SameLocation(ByVal aLocationName As String) As Boolean
        Return LocationName.AreSame(aLocationName, AtLocationName)
    End Function

    Public Function SameSessionAndStation(ByVal aStationId As System.Net.NetworkInformation.PhysicalAddress, ByVal aSessionId As System.Security.Principal.SecurityIdentifier) As Boolean
        If aStationId Is Nothing Then
            Throw New ArgumentNullException("aStationId")
        End If
        If aSessionId Is Nothing Then
            Throw New ArgumentNullException("aSessionId")
        End If
        ' Both parts must match the raiser. PhysicalAddress compares by bytes, and if the raiser
        ' fields were never set the Equals calls return False.
        Return aStationId.Equals(RaisedAtStationId) AndAlso aSessionId.Equals(RaisedBySessionId)
    End Function

    Public Sub AllClear()
        _phase = Phases.AllClear
    End Sub

    Public Shared Function PrepareNew(ByVal id As Guid, ByVal atLocationName As String, ByVal inGroupId As Integer, ByVal categoryName As String, _
ByVal raisedAtStationId As System.Net.NetworkInformation.PhysicalAddress, ByVal raisedBySessionId As System.Security.Principal.SecurityIdentifier, _
ByVal targetGroups As AssistanceGroupIdList, ByVal userName As String, ByVal SRID As SpatialReferenceId, ByVal position As SqlGeography, ByVal telephoneNumber As String) As Emergency

        ' For a Guid, Nothing means Guid.Empty, so the empty Guid is rejected.
        If id = Nothing Then
            Throw New ArgumentNullException("id")
        End If
        If String.IsNullOrEmpty(atLocationName) Then
            Throw New ArgumentNullException("atLocationName")
        End If
        If String.IsNullOrEmpty(categoryName) Then
            Throw New ArgumentNullException("categoryName")
        End If
        If raisedAtStationId Is Nothing Then
            Throw New ArgumentNullException("raisedAtStationId")
        End If
        If raisedBySessionId Is Nothing Then
            Throw New ArgumentNullException("raisedBySessionId")
        End If
        If SRID Is Nothing Then
            Throw New ArgumentNullException("SRID")
        End If
        If position Is Nothing Then
            Throw New ArgumentNullException("position")
        End If

        Dim newEmergency As New Emergency(id)
        With newEmergency
            ._phase = Phases.Raised
            ._atLocationName = atLocationName
            ._inGroupId = inGroupId
            ._categoryName = categoryName
            ._raisedAtStationId = raisedAtStationId
            ._raisedBySessionId = raisedBySessionId
            ' A missing target list becomes an empty one, and AimedAtGroup then returns False for
            ' every group.
            If targetGroups Is Nothing Then
                ._targetGroups = New AssistanceGroupIdList
            Else
                ._targetGroups = New AssistanceGroupIdList(targetGroups)
            End If
            ._username = userName
            ._SRID = SRID
            ._position = position
            ._telephoneNumber = telephoneNumber
            ' PrepareNew always marks the platform as Windows, whatever the caller passes.
            ._platform = Misc.Platforms.Windows
        End With
        Return newEmergency
    End Function

    Public Shared Function FromIPM(ByVal msgIn As RaiseEmergency) As Emergency
        If msgIn Is Nothing Then
            Throw New ArgumentNullException("msgIn")
        End If
        ' Starts at Raised and copies every field the raise message carries, including the
        ' legacy-button flag and the platform.
        Dim newEmergency = New Emergency(msgIn.ID)
        With newEmergency
            ._phase = Phases.Raised
            ._atLocationName = msgIn.AtLocationName
            ._inGroupId = msgIn.InGroupId
            ._categoryName = msgIn.CategoryName
            ._raisedAtStationId = msgIn.RaisedAtStationId
            ._raisedBySessionId = msgIn.RaisedBySessionId
            ._targetGroups = New AssistanceGroupIdList(msgIn.TargetGroups)
            ' Only the FromIPM overloads set the legacy-button flag; PrepareNew leaves it False.
            ._atLegacyButton = msgIn.FromLegacyButton
            ._username = msgIn.RaisedByUsername
            ._SRID = msgIn.AtSRID
            ._position = msgIn.AtPosition
            ._telephoneNumber = msgIn.ContactTelephoneNumber
            ._platform = msgIn.Platform
        End With
        Return newEmergency
    End Function

    Public Shared Function FromIPM(ByVal msgIn As AttendingEmergency) As Emergency
        If msgIn Is Nothing Then
            Throw New ArgumentNullException("msgIn")
        End If
        Dim newEmergency = New Emergency(msgIn.ID)
        With newEmergency
            ' Built from a response, so it starts at Responding; the responder named in the
            ' message is not added to Attendees here.
            ._phase = Phases.Responding
            ._atLocationName = msgIn.RaisedByLocationName
            ._inGroupId = msgIn.RaisedInGroupId
            ._categoryName = msgIn.CategoryName
            ._raisedAtStationId = msgIn.RaisedAtStationId
            ._raisedBySessionId = msgIn.RaisedBySessionSID
            ._targetGroups = New AssistanceGroupIdList(msgIn.TargetGroups)
            ._atLegacyButton = msgIn.FromLegacyButton
            ._username = msgIn.RaisedByUserName
            ._SRID = msgIn.RaisedAtSRID
            ._position = msgIn.RaisedAtPosition
            ._telephoneNumber = msgIn.RaisedByPhoneNumber
            ._platform = msgIn.RaisedOnPlatform
        End With
        Return newEmergency
    End Function

    Public Shared Function FromIPM(ByVal msgIn As EmergencyOver) As Emergency
        If msgIn Is Nothing Then
            Throw New ArgumentNullException("msgIn")
        End If
        Dim newEmergency = New Emergency(msgIn.ID)
        With newEmergency
            ' Only the id, location and legacy flag are filled. The phase is Responding, not
            ' AllClear, and _targetGroups stays Nothing.
            ._phase = Phases.Responding
            ._atLocationName = msgIn.AtLocationName
            ._atLegacyButton = msgIn.FromLegacyButton
        End With
        Return newEmergency
    End Function

    Public Function AimedAtGroup(ByVal AGroupId As Integer) As Boolean
        ' No target list, as after FromIPM(EmergencyOver), means no group is targeted.
        If _targetGroups Is Nothing Then
            Return False
        End If
        ' does the emergency target everyone?
        If _targetGroups.Contains(Constants.ALL_GROUPS_GROUP_ID) Then
            ' Group 0 in the list targets every group: targets {0} match group 7, while targets
            ' {3, 5} match group 5 but not group 7.
            Return True
        End If
        ' is this group one of the groups targeted?
        Return _targetGroups.Contains(AGroupId)
    End Function

End Class
