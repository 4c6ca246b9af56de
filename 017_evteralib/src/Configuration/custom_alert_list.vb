' Holds custom alerts sorted by key. It can also give them in display order: by sequence number,
' then by display name. A lookup falls back to the default alert, then to the first entry.
Imports System.Linq

Namespace Configuration
    Public Class custom_alert_list
        Inherits SortedDictionary(Of String, custom_alert)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(enumerable As IEnumerable(Of KeyValuePair(Of String, custom_alert)))
            ' Goes through ToDictionary, so duplicate keys in the input throw before the sorted
            ' dictionary is filled.
            MyBase.New(enumerable.ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value))
        End Sub

        Public Function ArraySequencedForDisplay() As custom_alert()
            Dim sequenced(0 To Me.Count - 1) As custom_alert
            Me.SequencedForDisplay().Values.CopyTo(sequenced, 0)
            Return sequenced
        End Function

        Public Function SequencedForDisplay() As SortedList(Of String, custom_alert)
            Dim l = New SortedList(Of String, custom_alert)

            For Each ca In Values
                ' Zero-padding makes string order match numeric order: sequence 7 "Fire" gives
                ' "00007|Fire", which sorts before "00012|Alarm". Unsequenced alerts (65535) come
                ' last. Two alerts with the same sequence and display name make Add throw.
                Dim key As String = String.Format("{0:d5}|{1:s}", ca.Sequence, ca.DisplayName)
                l.Add(key, ca)
            Next

            Return l
        End Function

        ''' <summary>
        ''' Tries the requested key, then DEFAULT_KEY, then the lowest key; an empty list makes
        ''' First throw.
        ''' </summary>
        Public Function GetItemOrAGoodDefault(key As String) As custom_alert
            If ContainsKey(key) Then
                Return MyBase.Item(key)
            ElseIf ContainsKey(custom_alert.[Default]().Key) Then
                Return MyBase.Item(custom_alert.[Default]().Key)
            Else
                Return Me.First.Value
            End If
        End Function

    End Class

End Namespace
