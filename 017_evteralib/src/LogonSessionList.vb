' Holds logon sessions keyed by security identifier by forwarding the dictionary members to a
' private Dictionary. The key-value-pair forms of Add, Remove and CopyTo throw
' NotSupportedException, and Contains checks only the key. CopyForEnum makes a separate list of
' cloned sessions for enumerating while others change the originals. The Where filters build new
' results by scanning Values.
Imports System.Security.Principal

Public Class LogonSessionList
    Implements IDictionary(Of SecurityIdentifier, LogonSession)

    Private _dict As Dictionary(Of SecurityIdentifier, LogonSession)

    Public Sub New()
        _dict = New Dictionary(Of SecurityIdentifier, LogonSession)
    End Sub
    Public Sub New(source As LogonSessionList)
        ' Copies the entries into a new dictionary, but both lists refer to the same LogonSession
        ' objects; CopyForEnum clones them instead.
        _dict = New Dictionary(Of SecurityIdentifier, LogonSession)(source)
    End Sub

    Public Function CopyForEnum() As LogonSessionList
        'used in deadlock prevention where we need a copy of a logonsessionlist which we can enumerate whilst another thread
        'modifies its evidence
        Dim l As New LogonSessionList
        ' Enumerates this list itself, so entries must not be added or removed during the copy;
        ' only the clones are shielded from later edits.
        For Each kvp As KeyValuePair(Of SecurityIdentifier, LogonSession) In Me
            l.Add(kvp.Key, DirectCast(kvp.Value.Clone, LogonSession))
        Next
        Return l
    End Function

    ''' <summary>
    ''' Private and throwing, so entries can be added only through Add(key, value).
    ''' </summary>
    Private Sub Add(item As KeyValuePair(Of SecurityIdentifier, LogonSession)) Implements ICollection(Of KeyValuePair(Of SecurityIdentifier, LogonSession)).Add
        Throw New NotSupportedException
    End Sub

    Public Sub Clear() Implements ICollection(Of KeyValuePair(Of SecurityIdentifier, LogonSession)).Clear
        _dict.Clear()
    End Sub

    Public Function Contains(item As KeyValuePair(Of SecurityIdentifier, LogonSession)) As Boolean Implements ICollection(Of KeyValuePair(Of SecurityIdentifier, LogonSession)).Contains
        ' The pair's value is ignored, so a known key paired with any session returns True.
        Return _dict.ContainsKey(item.Key)
    End Function

    Public Sub CopyTo(array() As KeyValuePair(Of SecurityIdentifier, LogonSession), arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of SecurityIdentifier, LogonSession)).CopyTo
        Throw New NotSupportedException
    End Sub

    Public ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of SecurityIdentifier, LogonSession)).Count
        Get
            Return _dict.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of SecurityIdentifier, LogonSession)).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Private Function Remove(item As KeyValuePair(Of SecurityIdentifier, LogonSession)) As Boolean Implements ICollection(Of KeyValuePair(Of SecurityIdentifier, LogonSession)).Remove
        Throw New NotSupportedException
    End Function

    Public Sub Add(key As SecurityIdentifier, value As LogonSession) Implements IDictionary(Of SecurityIdentifier, LogonSession).Add
        _dict.Add(key, value)
    End Sub

    Public Function ContainsKey(key As SecurityIdentifier) As Boolean Implements IDictionary(Of SecurityIdentifier, LogonSession).ContainsKey
        Return _dict.ContainsKey(key)
    End Function

    Default Public Property Item(key As SecurityIdentifier) As LogonSession Implements IDictionary(Of SecurityIdentifier, LogonSession).Item
        Get
            Return _dict(key)
        End Get
        Set(value As LogonSession)
            _dict(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Keys and Values are the wrapped dictionary's live views; they change with the list and throw
    ''' if enumerated while it is modified.
    ''' </summary>
    Public ReadOnly Property Keys As ICollection(Of SecurityIdentifier) Implements IDictionary(Of SecurityIdentifier, LogonSession).Keys
        Get
            Return _dict.Keys
        End Get
    End Property

    Public Function Remove(key As SecurityIdentifier) As Boolean Implements IDictionary(Of SecurityIdentifier, LogonSession).Remove
        Return _dict.Remove(key)
    End Function

    Public Function TryGetValue(key As SecurityIdentifier, ByRef value As LogonSession) As Boolean Implements IDictionary(Of SecurityIdentifier, LogonSession).TryGetValue
        Return _dict.TryGetValue(key, value)
    End Function

    Public ReadOnly Property Values As ICollection(Of LogonSession) Implements IDictionary(Of SecurityIdentifier, LogonSession).Values
        Get
            Return _dict.Values
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of SecurityIdentifier, LogonSession)) Implements IEnumerable(Of KeyValuePair(Of SecurityIdentifier, LogonSession)).GetEnumerator
        Return _dict.GetEnumerator
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _dict.GetEnumerator
    End Function

    Public Function WhereGroupMatches(filter() As Integer) As List(Of SecurityIdentifier)
        ' If the filter holds ALL_GROUPS_GROUP_ID, every key is returned. Otherwise each session's
        ' own SID is collected when its GroupId is in the filter. For filter {2, 5} and sessions
        ' in groups 0, 2 and 5, two SIDs come back, and an empty filter matches nothing.
        If Array.IndexOf(filter, Constants.ALL_GROUPS_GROUP_ID) <> -1 Then 'empty group matcher ==> return all
            Return New List(Of SecurityIdentifier)(Me.Keys)
        End If
        Dim l As New List(Of SecurityIdentifier)
        For Each logonsess As LogonSession In Me.Values
            If Array.IndexOf(filter, logonsess.GroupId) <> -1 Then l.Add(logonsess.SID)
        Next
        Return l
    End Function
    ''' <summary>
    ''' Returns a new list holding the same session objects, not clones, keyed by each session's
    ''' SID. With 300, a session active 120 seconds ago is kept and one idle for 400 seconds is
    ''' dropped. A session with no LastActivity reports Integer.MaxValue and is dropped unless the
    ''' limit is Integer.MaxValue.
    ''' </summary>
    Public Function WhereAvailableToRespond(SecsBeforeConsideredInactive As Integer) As LogonSessionList
        Dim res As New LogonSessionList
        For Each logonsess As LogonSession In Me.Values
            If logonsess.IsAvailableResponder(SecsBeforeConsideredInactive) Then
                res.Add(logonsess.SID, logonsess)
            End If
        Next
        Return res
    End Function

End Class
