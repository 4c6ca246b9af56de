' Holds one colleague's station, logon identity, location, group and last activity time, and
' decides from that time whether they can still be counted on to respond. An entry is filled
' either from a LogonSession or field by field from an XML entry node, and ToXML writes the same
' child elements back out. The last activity time travels as an elapsed span rather than a
' timestamp, so each side measures it against its own clock.
Imports System.Net.NetworkInformation
Imports System.Security.Principal

Public Class ColleagueListEntry
    Private _stationID As PhysicalAddress
    Private _logonSessionId As SecurityIdentifier
    Private _locationName As String
    Private _groupId As Integer
    ''' <summary>
    ''' Left at DateTime's default (MinValue) until set; SecsSinceLastActivity treats that value as
    ''' "never active".
    ''' </summary>
    Private _lastActivity As DateTime

    Public Property StationId() As PhysicalAddress
        Get
            Return _stationID
        End Get
        Set(value As PhysicalAddress)
            _stationID = value
        End Set
    End Property
    Public Property LogonSessionId() As SecurityIdentifier
        Get
            Return _logonSessionId
        End Get
        Set(value As SecurityIdentifier)
            _logonSessionId = value
        End Set
    End Property
    Public Property LocationName() As String
        Get
            Return _locationName
        End Get
        Set(value As String)
            _locationName = value
        End Set
    End Property
    Public Property GroupId() As Integer
        Get
            Return _groupId
        End Get
        Set(value As Integer)
            _groupId = value
        End Set
    End Property
    Public Property LastActivity() As DateTime
        Get
            Return _lastActivity
        End Get
        Set(value As DateTime)
            _lastActivity = value
        End Set
    End Property
    Public ReadOnly Property SecsSinceLastActivity() As Integer
        Get
            ' Comparing against Nothing tests for DateTime.MinValue, so an unset time reports
            ' Integer.MaxValue seconds.
            If _lastActivity = Nothing Then
                Return Integer.MaxValue
            Else
                ' Clamping before CInt keeps very old times from overflowing; a time later than
                ' now gives a negative count.
                Return CInt(Math.Min(DateTime.Now.Subtract(_lastActivity).TotalSeconds, Integer.MaxValue))
            End If
        End Get
    End Property

    ''' <summary>
    ''' True when the entry was active within the given number of seconds, e.g. 45 seconds ago
    ''' against a limit of 60. An entry never marked active stays unavailable unless the limit is
    ''' Integer.MaxValue.
    ''' </summary>
    Public Function IsAvailableResponder(SecsBeforeConsideredInactive As Integer) As Boolean
        Return SecsSinceLastActivity <= SecsBeforeConsideredInactive
    End Function


    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies the session's fields once, so later changes to the session are not reflected here.
    ''' </summary>
    Public Sub New(stationId As PhysicalAddress, logonSession As LogonSession)
        If logonSession Is Nothing Then
            Throw New ArgumentNullException("logonSession")
        End If

        _stationID = stationId
        _logonSessionId = logonSession.SID
        _locationName = logonSession.LocationName
        _groupId = logonSession.GroupId
        _lastActivity = logonSession.LastActivity
    End Sub

    ''' <summary>
    ''' Writes only child elements; the caller must open and close the enclosing element, which
    ''' FromXML expects to be named "entry".
    ''' </summary>
    Public Sub ToXML(writer As Xml.XmlWriter)
        If writer Is Nothing Then
            Throw New ArgumentNullException("writer")
        End If
        With writer
            .WriteElementString("station_id", _stationID.ToString)
            .WriteElementString("logon_session_id", _logonSessionId.ToString)
            .WriteElementString("location_name", _locationName)
            .WriteElementString("group_id", CStr(_groupId))
            ' Written as a TimeSpan string, so 90 seconds becomes "00:01:30".
            .WriteElementString("secs_since_last_activity", TimeSpan.FromSeconds(SecsSinceLastActivity).ToString)
        End With
    End Sub

    ''' <summary>
    ''' Any child element that is absent leaves the matching field at its default, and each
    ''' unparseable value is rethrown with the element's name and the original error as inner
    ''' exception.
    ''' </summary>
    Public Shared Function FromXML(node As Xml.XmlNode) As ColleagueListEntry
        If node Is Nothing Then
            Throw New ArgumentNullException("node")
        End If
        If node.Name <> "entry" Then
            Throw New ArgumentException("not a <entry> node")
        End If
        Dim ret As New ColleagueListEntry()
        If node.SelectSingleNode("station_id") IsNot Nothing Then
            If String.IsNullOrEmpty(node.SelectSingleNode("station_id").InnerText) Then
                ' An empty element maps to PhysicalAddress.None rather than failing the parse.
                ret._stationID = PhysicalAddress.None
            Else
                Try
                    ret._stationID = PhysicalAddress.Parse(node.SelectSingleNode("station_id").InnerText)
                Catch ex As Exception
                    Throw New Exception("Invalid value for <station_id>", ex)
                End Try
            End If
        End If
        If node.SelectSingleNode("logon_session_id") IsNot Nothing Then
            Try
                ret._logonSessionId = New SecurityIdentifier(node.SelectSingleNode("logon_session_id").InnerText)
            Catch ex As Exception
                Throw New Exception("Invalid value for <logon_session_id>", ex)
            End Try

        End If
        If node.SelectSingleNode("location_name") IsNot Nothing Then
            ret._locationName = node.SelectSingleNode("location_name").InnerText
        End If
        If node.SelectSingleNode("group_id") IsNot Nothing Then
            Try
                ret._groupId = Integer.Parse(node.SelectSingleNode("group_id").InnerText)
            Catch ex As Exception
                Throw New Exception("Invalid value for <group_id>", ex)
            End Try
        End If
        If node.SelectSingleNode("secs_since_last_activity") IsNot Nothing Then
            Try
                ' Turns the elapsed span back into a timestamp on this machine's clock, e.g.
                ' "00:01:30" read now gives a time 90 seconds ago.
                ret._lastActivity = DateTime.Now.Subtract(TimeSpan.Parse(node.SelectSingleNode("secs_since_last_activity").InnerText))
            Catch ex As Exception
                Throw New Exception("Invalid value for <secs_since_last_activity>", ex)
            End Try
        End If
        Return ret
    End Function
End Class
