''' <summary>
''' Zvlåötní dictionary pro location. Navíc mmí zapolotritelnv˝ List s jejich reakcemi
''' </summary>
Public Class LocationReactionDictionary
    Implements ICollection(Of String)
    ''' <summary>
    ''' Holds one location's name, reaction and tag; its Reaction setter notifies listeners so the
    ''' owning dictionary can keep its per-reaction tallies in step.
    ''' </summary>
    Public Class Thing
        Public Class ChangedEventArgs
            Inherits System.EventArgs
            Public ReadOnly Property OldReation As Reactions
                Get
                    Return _oldReaction
                End Get
            End Property
            Private ReadOnly _oldReaction As Reactions


            Public ReadOnly Property NewReation As Reactions
                Get
                    Return _newReaction
                End Get
            End Property
            Private ReadOnly _newReaction As Reactions

            Public Sub New(oldValue As Reactions, newValue As Reactions)
                _oldReaction = oldValue
                _newReaction = newValue
            End Sub

        End Class

        Public Property LocationName As String
            Get
                Return _locationName
            End Get
            Set(value As String)
                _locationName = value
            End Set
        End Property
        Private _locationName As String
        Public Property Reaction As Reactions
            Get
                Return _reaction
            End Get
            Set(value As Reactions)
                ' Assigning the current value again raises no event, so listeners only ever see
                ' real transitions.
                If value <> _reaction Then
                    Dim old As Reactions = _reaction

                    _reaction = value
                    ' Raised after _reaction is updated, so a handler that reads Reaction already
                    ' sees the new value.
                    RaiseEvent ChangedEvent(Me, New ChangedEventArgs(old, value))
                End If

            End Set
        End Property
        Private _reaction As Reactions

        Public Event ChangedEvent(ByVal Sender As Object, ByVal e As ChangedEventArgs)
        Public Property Tag As Object
            Get
                Return _tag
            End Get
            Set(value As Object)
                _tag = value
            End Set
        End Property
        Private _tag As Object
    End Class
    ''' <summary>
    ''' Each member's numeric value is used directly as an index into _counters, so values must stay
    ''' within that array's bounds.
    ''' </summary>
    Public Enum Reactions
        None = 0
        WillAttend = 1
    End Enum
    Dim _myList As Dictionary(Of String, Thing)
    ''' <summary>
    ''' Pole poËtac¨ reacÌ
    ''' </summary>
    ''' <remarks>Ta musÌ b˝t nÏco jako v˝Ëty pro jednotlivÈ reakce, u©etrÌ Ëas</remarks>
    Dim _counters() As Integer
    Public Sub New()
        ' Keys match case-insensitively under the current culture, so "Praha" and "PRAHA" are the
        ' same location and adding both throws on the second.
        _myList = New Dictionary(Of String, Thing)(StringComparer.CurrentCultureIgnoreCase)
        ' Allocates indices 0 and 1, one counter slot for each Reactions member.
        ReDim _counters(1)
    End Sub
    Public Sub Clear() Implements ICollection(Of String).Clear
        SyncLock Me
            _myList.Clear()
            For index = 0 To _counters.Length - 1
                _counters(index) = 0
            Next
        End SyncLock
    End Sub
    Public ReadOnly Property Count As Integer Implements ICollection(Of String).Count
        Get
            Return _myList.Count
        End Get
    End Property
    ''' <summary>
    ''' Returns the stored tally without scanning the entries; a value outside 0..1 raises
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Function CountByReaction(reacted As Reactions) As Integer
        Return _counters(reacted)
    End Function

    Public Function Contains(locationName As String) As Boolean Implements ICollection(Of String).Contains
        Return _myList.ContainsKey(locationName)
    End Function
    ''' <summary>
    ''' Moves one count from the old reaction's slot to the new one, e.g. None to WillAttend turns
    ''' counters {3,1} into {2,2}.
    ''' </summary>
    Private Sub ThingChanged(Sender As Object, e As LocationReactionDictionary.Thing.ChangedEventArgs)
        SyncLock Me
            _counters(e.OldReation) -= 1
            _counters(e.NewReation) += 1
        End SyncLock
    End Sub
    Public Sub Add(locationName As String) Implements ICollection(Of String).Add
        SyncLock Me
            ' The initializer assigns None, which equals the field's default, so no event fires,
            ' and the handler is not attached yet anyway.
            Dim thing As New Thing With {
                .LocationName = locationName,
                .Reaction = Reactions.None,
                .Tag = Nothing
            }
            AddHandler thing.ChangedEvent, AddressOf ThingChanged
            ' A duplicate key throws here, before the counter increment below, so the tallies stay
            ' unchanged.
            _myList.Add(locationName, thing)
            _counters(Reactions.None) += 1
        End SyncLock
    End Sub
    Public Function Remove(locationName As String) As Boolean Implements ICollection(Of String).Remove
        SyncLock Me
            ' Contains takes no lock of its own; the SyncLock already held here is re-entrant for
            ' this thread.
            If Not Contains(locationName) Then Return False
            Dim thing As Thing
            thing = _myList.Item(locationName)
            RemoveHandler thing.ChangedEvent, AddressOf ThingChanged
            ' Subtracts the entry's current reaction before removal, keeping the counters' sum
            ' equal to Count.
            _counters(thing.Reaction) -= 1
            Return _myList.Remove(locationName)
        End SyncLock
    End Function

    Default Public Property Item(locationName As String) As Thing
        Get
            ' Reads without the lock; a missing name throws KeyNotFoundException.
            Return _myList.Item(locationName)
        End Get
        Set(value As Thing)
            SyncLock Me
                Dim old As Thing
                ' Only an existing name can be replaced, since a missing key throws here before
                ' anything changes; the event subscription and the count then move from the old
                ' entry to the new one.
                old = _myList.Item(locationName)
                _myList.Item(locationName) = value
                RemoveHandler old.ChangedEvent, AddressOf ThingChanged
                AddHandler value.ChangedEvent, AddressOf ThingChanged
                _counters(old.Reaction) -= 1
                _counters(value.Reaction) += 1
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' Copies only the location names, not their Thing entries.
    ''' </summary>
    Public Sub CopyTo(array() As String, arrayIndex As Integer) Implements ICollection(Of String).CopyTo
        _myList.Keys.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of String).IsReadOnly
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Both enumerators walk the names without taking the lock.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of String) Implements IEnumerable(Of String).GetEnumerator
        Return _myList.Keys.GetEnumerator
    End Function
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _myList.Keys.GetEnumerator
    End Function


End Class
