Option Strict On
Option Explicit On
Option Infer On

Imports System.Xml.XPath
Imports Microsoft.SqlServer.Types
Imports System.Runtime.CompilerServices
Namespace Configuration

    ''' <summary>
    ''' Some jurisdictions require the location name to be specific and compact.
    ''' But what if two jurisdictions share a name?
    ''' What if floors of a building within a campus are devolved, and the back-office
    ''' maps respect the specific name and location of subsites?
    ''' 
    ''' In this case, we need both the canonical location_name and the specific comment.
    ''' The location name could be 'Main Court Buildings' and the comment might be 
    ''' 'Sixth Floor Conference Room'
    ''' </summary>
    ''' <remarks></remarks>
    Public Class location
        Inherits abstract_settings
        Implements IPersistableSettings

        Private _name As String
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then Throw New SettingMissingException(Me, "name")

                _name = value
            End Set
        End Property

        ''' <summary>
        ''' A public field rather than a constant. Merge treats -1 as "no group given".
        ''' </summary>
        Public DEFAULT_GROUP_ID As Integer = -1

        Private _groupId As Integer = DEFAULT_GROUP_ID
        ''' <summary>
        ''' To which watchgroup does this location report?
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property GroupId() As Integer
            Get
                Return _groupId
            End Get
            Set(ByVal value As Integer)
                _groupId = value
            End Set
        End Property

        ''' <summary>
        ''' The Null value means "not set", which Merge relies on when deciding whether to copy
        ''' SRID.
        ''' </summary>
        Public DEFAULT_SRID As SpatialReferenceId = SpatialReferenceId.Null

        Private _SRID As SpatialReferenceId = DEFAULT_SRID
        ''' <summary>
        ''' The co-ordinate system used in the location claim.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property SRID() As SpatialReferenceId
            Get
                Return _SRID
            End Get
            Set(value As SpatialReferenceId)
                _SRID = value
            End Set
        End Property

        ''' <summary>
        ''' The Null value means "not set", which Merge relies on when deciding whether to copy
        ''' Position.
        ''' </summary>
        Public DEFAULT_POSITION As SqlGeography = SqlGeography.Null

        Private _position As SqlGeography = DEFAULT_POSITION
        ''' <summary>
        ''' Is evtera much closer than the SRID suggests?
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Position() As SqlGeography
            Get
                Return _position
            End Get
            Set(value As SqlGeography)
                _position = value
            End Set
        End Property

        Private _telephoneNumber As String
        ''' <summary>
        ''' Most often an automated switchboard, but some may be answered by humans!
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TelephoneNumber As String
            Get
                Return _telephoneNumber
            End Get
            Set(value As String)
                _telephoneNumber = value
            End Set
        End Property

        Public Sub Load(ByVal nav As XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then
                Throw New System.ArgumentNullException("nav")
            End If

            If nav.Name <> Me.GetType.Name Then
                Throw New Exception(String.Format("<{0}> element expected", Me.GetType.Name))
            End If

            Me.Name = FetchString(nav, "name")
            Me.GroupId = FetchInt(nav, "group_id", DEFAULT_GROUP_ID)
            Me.Position = FetchGeography(nav, "position", DEFAULT_POSITION)
            Me.SRID = FetchSpatialReferenceId(nav, "SRID", DEFAULT_SRID)
            ' The telephone number is optional and stays Nothing when absent.
            Me.TelephoneNumber = FetchString(nav, "telephone_number", Nothing)
        End Sub

        Public Sub Persist(ByVal nav As XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then
                Throw New System.ArgumentNullException("nav")
            End If

            Put(nav, "name", Me.Name)
            Put(nav, "group_id", CStr(Me.GroupId))
            Put(nav, "position", Me.Position)
            Put(nav, "SRID", Me.SRID)
            Put(nav, "telephone_number", _telephoneNumber)
        End Sub

        ''' <summary>
        ''' Copies only the fields of from that differ from their "not set" value. A field therefore
        ''' cannot be reset to its default through Merge; e.g. from.GroupId = -1 leaves Me.GroupId
        ''' unchanged.
        ''' </summary>
        Public Sub Merge(ByVal from As location)
            If from Is Nothing Then
                Throw New System.ArgumentNullException("from")
            End If

            ' Empty names are skipped, so the Name setter never receives Nothing here.
            If Not String.IsNullOrEmpty(from.Name) Then Me.Name = from.Name
            If from.GroupId <> DEFAULT_GROUP_ID Then Me.GroupId = from.GroupId
            If Not from.Position.IsNull Then Me.Position = from.Position
            If Not from.SRID.IsNull Then Me.SRID = from.SRID
            If Not String.IsNullOrEmpty(from.TelephoneNumber) Then Me.TelephoneNumber = from.TelephoneNumber
        End Sub
    End Class

End Namespace
