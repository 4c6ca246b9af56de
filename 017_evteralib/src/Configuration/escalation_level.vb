' Describes one step of an escalation: the assistance group ids to notify and how many seconds
' (0..86400) to wait before moving to the next step. Ids are kept under
' target_group_id_list/target_group_id, and the wait under secs_before_escalating.
Imports System.Xml.XPath

Namespace Configuration

    Public Class escalation_level
        Inherits abstract_settings
        Implements IPersistableSettings

        Private _targetGroups As New AssistanceGroupIdList
        Public Property TargetGroups As AssistanceGroupIdList
            Get
                Return _targetGroups
            End Get
            Set(value As AssistanceGroupIdList)
                _targetGroups = value
            End Set
        End Property

        Const DEFAULT_SECS_BEFORE_ESCALATING As Integer = 5
        Const MIN_SECS_BEFORE_ESCALATING As Integer = 0
        Const MAX_SECS_BEFORE_ESCALATING As Integer = 86400

        Private _secsBeforeEscalating As Integer = DEFAULT_SECS_BEFORE_ESCALATING
        Public Property SecsBeforeEscalating As Integer
            Get
                Return _secsBeforeEscalating
            End Get
            Set(value As Integer)
                ValidateBetween("secs_before_escalating", value, MIN_SECS_BEFORE_ESCALATING, MAX_SECS_BEFORE_ESCALATING)
                _secsBeforeEscalating = value
            End Set
        End Property

        Public Sub Load(nav As System.Xml.XPath.XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            If nav.Name <> Me.GetType().Name Then
                Throw New Exception(String.Format("{0} element expected", Me.GetType.Name))
            End If

            ' Cleared first so that loading into a reused instance does not add to earlier ids.
            TargetGroups.Clear()
            For Each node In nav.Select("target_group_id_list/target_group_id")
                ' Each id must be integer text; ValueAsInt throws otherwise.
                TargetGroups.Add(DirectCast(node, XPathNavigator).ValueAsInt)
            Next
            SecsBeforeEscalating = FetchInt(nav, "secs_before_escalating", DEFAULT_SECS_BEFORE_ESCALATING)
        End Sub

        Public Sub Persist(nav As System.Xml.XPath.XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then Throw New ArgumentNullException("nav")

            ' Ids are boxed into an Object array for PutList; an empty list gives a zero-length
            ' array.
            Dim tg(0 To _targetGroups.Count - 1) As Object
            Array.Copy(_targetGroups.ToArray, tg, _targetGroups.Count)
            ' Element names match the path that Load selects, so ids round-trip.
            PutList(nav, "target_group_id", "target_group_id_list", tg)
            Put(nav, "secs_before_escalating", SecsBeforeEscalating)
        End Sub
    End Class

End Namespace
