' A dictionary of permissions keyed by group id and category name, with a filter for the entries
' that apply to one group.
Namespace Configuration
    Public Class group_category_permission_list
        Inherits System.Collections.Generic.Dictionary(Of GroupIdCategoryNamePair, group_category_permission)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Function AvailableToGroup(theGroupId As Integer) As group_category_permission_list
            Dim l As New group_category_permission_list

            For Each kvp In Me
                ' Entries for group 0 are included for every group: AvailableToGroup(5) keeps keys
                ' with group 0 or group 5.
                If kvp.Key.GroupId = 0 OrElse kvp.Key.GroupId = theGroupId Then
                    l.Add(kvp.Key, kvp.Value)
                End If
            Next

            Return l
        End Function

    End Class
End Namespace
