Option Strict On
Option Explicit On
Option Infer On

Imports System.Collections.Concurrent
Imports System.Xml.XPath

Namespace Configuration

    ''' <summary>
    ''' In particular, smartphones may be used in one jurisdiction... Or they may travel
    ''' to another. But they must be revoked once they leave their last known jurisdiction.
    '''
    ''' To do that, we need to be able to record the last time the host was seen at each location
    ''' </summary>
    ''' <remarks></remarks>
    Public Class host_at_location
        Inherits abstract_settings
        Implements IPersistableSettings

        ''' <summary>
        ''' Marks a location that has never been seen. Like Date.MinValue, which
        ''' host.SetLocationsWhereUsed uses, it sorts last under the newest-first comparer.
        ''' </summary>
        Private Const DEFAULT_LASTSEEN As Date = #1/1/1900#
        Private _lastSeen As Date = DEFAULT_LASTSEEN
        Public Property LastSeen() As Date
            Get
                Return _lastSeen
            End Get
            Set(ByVal value As Date)
                _lastSeen = value
            End Set
        End Property

        Private _locationName As String
        ''' <summary>
        ''' This function is for recording that the host was located in 'locationName' at 'lastSeen'
        ''' This is used e.g. to allow the use of smartphones which may roam through many jurisdictions
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LocationName() As String
            Get
                Return _locationName
            End Get
            Set(ByVal value As String)
                ' Only Nothing is rejected. An empty name is accepted.
                If value Is Nothing Then
                    Throw New SettingMissingException(Me, "location_name")
                End If

                _locationName = value
            End Set
        End Property

        Public Sub Load(ByVal nav As XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then
                Throw New System.ArgumentNullException("nav")
            End If

            If nav.Name <> Me.GetType.Name Then
                Throw New Exception(String.Format("<{0}> element expected", Me.GetType.Name))
            End If

            ' A missing last_seen falls back to the 1900 marker rather than failing.
            Me.LastSeen = FetchDateTime(nav, "last_seen", DEFAULT_LASTSEEN)
            Me.LocationName = FetchString(nav, "location_name")
        End Sub

        Public Sub Persist(ByVal nav As XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then
                Throw New System.ArgumentNullException("nav")
            End If

            Put(nav, "last_seen", Me.LastSeen)
            Put(nav, "location_name", Me.LocationName)
        End Sub

        ''' <summary>
        ''' Gives host.Clone an independent copy of each location.
        ''' </summary>
        Public Function Clone() As host_at_location
            Dim c As New host_at_location

            c.LastSeen = Me.LastSeen
            c.LocationName = Me.LocationName

            Return c
        End Function

    End Class



    ''' <summary>
    ''' So that we can find which of several hosts was in the most recently known location, 
    ''' we'll need a host comparer
    ''' </summary>
    ''' <remarks></remarks>
    Public Class host_at_location_compare_last_seen
        Implements IComparer(Of host_at_location)

        Private _ascending As [Boolean] = False
        Public Property Ascending() As [Boolean]
            Get
                Return _ascending
            End Get
            Set(ByVal value As [Boolean])
                _ascending = value
            End Set
        End Property

        ''' <summary>
        ''' Neither argument may be Nothing.
        ''' </summary>
        Public Function Compare(ByVal x As host_at_location, ByVal y As host_at_location) As Integer Implements IComparer(Of host_at_location).Compare
            If _ascending Then
                Return x.LastSeen.CompareTo(y.LastSeen)
            Else
                ' Arguments are swapped to give newest-first order.
                Return y.LastSeen.CompareTo(x.LastSeen)
            End If
        End Function

        Public Sub New(ByVal Ascending As [Boolean])
            _ascending = Ascending
        End Sub
    End Class

End Namespace
