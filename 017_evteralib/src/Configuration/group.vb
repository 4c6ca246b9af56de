Imports System.Xml.XPath

Namespace Configuration
    ''' <summary>
    ''' A location group with an optional when list.
    ''' </summary>
    Public Class group
        Inherits abstract_settings
        Implements IPersistableSettings

        ''' <summary>
        ''' Setters store values unchecked, and Load overwrites all three fields on every call.
        ''' </summary>
        Private _id As Integer
        Public Property Id As Integer
            Get
                Return _id
            End Get
            Set(value As Integer)
                _id = value
            End Set
        End Property

        Private _Name As String
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        Private _whens As when_list
        Public Property Whens As when_list
            Get
                Return _whens
            End Get
            Set(value As when_list)
                _whens = value
            End Set
        End Property

        ''' <summary>
        ''' Reads a group element: the current node must be named after the runtime type, then id,
        ''' name and an optional when list are read from its contents.
        ''' </summary>
        Public Sub Load(nav As System.Xml.XPath.XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            ' Comparing against Me.GetType().Name means an instance of a subclass would expect an
            ' element named after that subclass, not "group".
            If nav.Name <> Me.GetType().Name Then
                Throw New Exception(String.Format("{0} element expected", Me.GetType.Name))
            End If

            Id = FetchInt(nav, "id")
            Name = FetchString(nav, "name")
            ' Whens stays Nothing when no list is present. On save, Nothing deletes the list
            ' element, while an empty list is still passed to PutList.
            Whens = Nothing
            If ListExists(nav, GetType([when])) Then
                Whens = New when_list
                ' DirectCast throws InvalidCastException if any fetched node is not a when.
                For Each node In FetchList(nav, GetType([when]))
                    Whens.Add(DirectCast(node, [when]))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes id, name and the when list into the given node without the element-name check
        ''' that Load makes first.
        ''' </summary>
        Public Sub Persist(nav As System.Xml.XPath.XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            Put(nav, "id", Id)
            Put(nav, "name", Name)
            If Whens Is Nothing Then
                DeleteList(nav, GetType([when]))
            Else
                PutList(nav, GetType([when]), Whens.ToArray)
            End If
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Each call returns a new instance whose Whens is left Nothing, so persisting it removes
        ''' any when list under the target node.
        ''' </summary>
        Public Shared Function [Default]() As group
            Dim g As New group
            ' -1 marks ungrouped locations, and group_category_permission.Default sends that id to
            ' target group 0.
            g.Id = Constants.EVERYONE_ELSE_GROUP_ID
            ' The name is a fixed display string and nothing here keeps it unique among groups.
            g.Name = "Ungrouped Locations"
            Return g
        End Function
    End Class
End Namespace
