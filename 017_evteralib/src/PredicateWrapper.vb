''' <summary>
''' Binds an argument to a two-parameter test so that it can be passed wherever a Predicate(Of T)
''' is wanted, e.g. List(Of T).Find.
''' </summary>
Public Class PredicateWrapper(Of T, A)
    Private ReadOnly _argument As A
    Private ReadOnly _test As PredicateWrapperDelegate(Of T, A)

    Public Sub New(argument As A, test As PredicateWrapperDelegate(Of T, A))
        _argument = argument
        _test = test
    End Sub

    Private Function Match(item As T) As Boolean
        Return _test(item, _argument)
    End Function

    Public Shared Widening Operator CType(wrapper As PredicateWrapper(Of T, A)) As Predicate(Of T)
        Return AddressOf wrapper.Match
    End Operator
End Class
