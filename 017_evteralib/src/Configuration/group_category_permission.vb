' Ties an assistance group and an alert category to an escalation list, stored as group_id,
' category_name and <escalation_level> children. Default builds an immediate single-level
' escalation for one group.
Imports System.Xml.XPath

Namespace Configuration
    Public Class group_category_permission
        Inherits abstract_settings
        Implements IPersistableSettings

        Private _groupId As Integer
        Public Property GroupId As Integer
            Get
                Return _groupId
            End Get
            Set(value As Integer)
                _groupId = value
            End Set
        End Property

        Private _categoryName As String
        Public Property CategoryName As String
            Get
                Return _categoryName
            End Get
            Set(value As String)
                _categoryName = value
            End Set
        End Property

        ''' <summary>
        ''' The list reference never changes; Load and Default change only its contents.
        ''' </summary>
        Private ReadOnly _escalationLevels As escalation_level_list = New escalation_level_list
        Public ReadOnly Property EscalationLevels As escalation_level_list
            Get
                Return _escalationLevels
            End Get
        End Property

        Public Sub Load(nav As System.Xml.XPath.XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            If nav.Name <> Me.GetType().Name Then
                Throw New Exception(String.Format("{0} element expected", Me.GetType.Name))
            End If

            GroupId = FetchInt(nav, "group_id")
            CategoryName = FetchString(nav, "category_name")
            ' Cleared first so that reloading does not add levels to earlier ones.
            EscalationLevels.Clear()
            For Each node In FetchList(nav, GetType(escalation_level))
                EscalationLevels.Add(DirectCast(node, escalation_level))
            Next
        End Sub

        Public Sub Persist(nav As System.Xml.XPath.XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            Put(nav, "group_id", GroupId)
            Put(nav, "category_name", CategoryName)
            ' Copied to an array sized to the count for PutList.
            Dim el(0 To EscalationLevels.Count - 1) As escalation_level
            EscalationLevels.CopyTo(el, 0)
            PutList(nav, GetType(escalation_level), el)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' For group 5 this gives one level that waits 0 s and targets group 5.
        ''' EVERYONE_ELSE_GROUP_ID instead targets ALL_GROUPS_GROUP_ID. The category
        ''' "System-Defined" also matches custom_alert.IsDefault.
        ''' </summary>
        Public Shared Function [Default](forGroupId As Integer) As group_category_permission
            Dim gcp As New group_category_permission
            gcp.CategoryName = "System-Defined"
            gcp.GroupId = forGroupId
            Dim el As New escalation_level
            el.SecsBeforeEscalating = 0
            If forGroupId = Constants.EVERYONE_ELSE_GROUP_ID Then
                el.TargetGroups.Add(Constants.ALL_GROUPS_GROUP_ID)
            Else
                el.TargetGroups.Add(forGroupId)
            End If
            gcp._escalationLevels.Add(el)
            Return gcp
        End Function
    End Class
End Namespace
