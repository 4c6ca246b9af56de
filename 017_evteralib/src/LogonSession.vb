Imports System.Security.Principal

''' <summary>
''' One user's session as seen by the service. Clone gives an independent copy for CopyForEnum.
''' </summary>
Public Class LogonSession
    Implements ICloneable
#Disable Warning IDE1006 ' Naming Styles ... prevents warning that Properties should be PascalCase despite PascalCase being used
    Public Property SID As SecurityIdentifier
    Public Property HostName As String
    Public Property TerminalServerSession As Boolean 'true if remote win terminal user
    Public Property LocationName As String
    Public Property UserName As String
    Public Property LastActivity As Date
    Public ReadOnly Property SecsSinceLastActivity As Integer
        Get
            ' Nothing for a Date is its default value, so an unset LastActivity returns MaxValue
            ' and never counts as available.
            If LastActivity = Nothing Then
                'belt and braces - sessions should always start with a pulse which records the first LastActivity
                Return Integer.MaxValue
            Else
                ' Local time is used on both sides. The Double is rounded to Integer, so 29.6 s
                ' gives 30. A LastActivity in the future gives a negative value.
                Return Date.Now.Subtract(LastActivity).TotalSeconds
            End If
        End Get
    End Property
    Public Function IsAvailableResponder(SecsBeforeConsideredInactive As Integer) As Boolean
        ' The limit is inclusive. With 30, a session idle exactly 30 s still responds.
        Return SecsSinceLastActivity <= SecsBeforeConsideredInactive
    End Function
    Public Property ProcessCount As Integer
    Public Property GroupId As Integer 'only head office manned stations have users with GroupId non-zero and then only
    'for authentication; branch stations receiving headoffice originated Emergencies sans GroupEvidence will auto-respond
#Enable Warning IDE1006 ' Naming Styles
    Public Sub New()
        MyBase.New()
    End Sub
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim l As New LogonSession
        ' SID must be set, or this throws.
        l._SID = New SecurityIdentifier(_SID.Value) 'make a deep copy: otherwise get unexpected result where LogonSessions in the original
        'list are shared with the clone
        l._hostName = _hostName
        l._terminalServerSession = _terminalServerSession
        l._locationName = _locationName
        l._userName = _userName
        l._lastActivity = _lastActivity
        l._processCount = _processCount
        l._groupId = _groupId
        Return l
    End Function
End Class
