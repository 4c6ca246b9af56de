''' <summary>
''' Predicate over an item that also receives a caller-supplied argument of type A.
''' </summary>
Public Delegate Function PredicateWrapperDelegate(Of T, A)(ByVal item As T, ByVal argument As A) As Boolean
