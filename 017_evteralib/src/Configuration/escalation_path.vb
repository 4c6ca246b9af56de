' Describes a named escalation path: an id plus an ordered list of escalation levels. The levels
' are stored as <escalation_level> child elements through FetchList and PutList.
Imports System.Xml.XPath

Namespace Configuration
    Public Class escalation_path
        Inherits abstract_settings
        Implements IPersistableSettings

        Private _id As String
        Public Property Id As String
            Get
                Return _id
            End Get
            Set(value As String)
                _id = value
            End Set
        End Property

        Private _levels As New escalation_level_list
        Public Property Levels As escalation_level_list
            Get
                Return _levels
            End Get
            Set(value As escalation_level_list)
                _levels = value
            End Set
        End Property

        Public Sub Load(nav As System.Xml.XPath.XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            If nav.Name <> Me.GetType().Name Then
                Throw New Exception(String.Format("{0} element expected", Me.GetType.Name))
            End If

            Id = FetchString(nav, "id")

            ' Cleared before filling so that a reused instance holds only the loaded levels.
            Levels.Clear()
            For Each node In FetchList(nav, GetType(escalation_level))
                ' Level order from the file is kept, and the list is rendered in that order.
                Levels.Add(DirectCast(node, escalation_level))
            Next
        End Sub

        Public Sub Persist(nav As XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            Put(nav, "id", Id)

            ' Copied into an array sized to the level count, because PutList takes an array.
            Dim el(0 To Levels.Count - 1) As escalation_level
            Levels.CopyTo(el, 0)
            PutList(nav, GetType(escalation_level), el)
        End Sub
    End Class

End Namespace
