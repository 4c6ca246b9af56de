' Wraps a location name string and gives it value semantics that ignore surrounding whitespace and
' letter case. Equals trims both sides and compares them case-insensitively. The cached hash code
' is built from the trimmed, lower-cased text, so equal names hash alike and can serve as
' dictionary keys. The shared Valid and AreSame functions apply the same rules to plain strings,
' and HashedIntoGUID turns the raw text into a Guid.
Imports System.Text
Imports obrenix.lib

' Encapsulates a LocationName as string (constant on object creation)
Public Class LocationName
    Private _value As String
    Private _hashCode As Integer = 0

    ''' <summary>
    ''' Setting Value recomputes the cached hash, so changing it while the instance is a dictionary
    ''' key leaves the entry filed under the old hash.
    ''' </summary>
    Public Property Value As String
        Get
            Return _value
        End Get
        Set(newValue As String)
            _value = newValue
            RecalculateHashCode()
        End Set
    End Property

    Public ReadOnly Property HashedIntoGUID As Guid
        Get
            Dim unicoder As New UnicodeEncoding
            ' Hashes the UTF-16 bytes of the untrimmed, case-preserved text, so names that Equals
            ' treats as the same can give different Guids; the Guid constructor needs exactly 16
            ' bytes.
            Dim md5Hash = MD5Helper.CalculateBytes(unicoder.GetBytes(_value))
            Debug.Assert(md5Hash.Length = 16, "MD5 hash length <> 16")

            Return New Guid(md5Hash)
        End Get
    End Property

    ' Encapsulates a LocationName as string (constant on object creation)
    Public Sub New(ByVal value As String)
        _value = value
        RecalculateHashCode()
    End Sub

    Public Shared Function Valid(ByVal locationName As String, ByVal disallowed As String()) As Boolean
        If locationName Is Nothing Then
            Return False
        End If

        If locationName.Trim() = String.Empty Then
            Return False
        End If

        If Misc.ContainsReservedChars(locationName) Then
            Return False
        End If

        If disallowed IsNot Nothing Then
            For Each item In disallowed
                ' Matched with =, without the trimming or case folding that AreSame uses.
                If item = locationName Then
                    Return False
                End If
            Next
        End If

        Return True
    End Function

    Public Shared Function Valid(ByVal locationName As String) As Boolean
        Return Valid(locationName, Nothing)
    End Function

    Public Shared Function AreSame(ByVal nameA As String, ByVal nameB As String) As Boolean
        If nameA Is Nothing OrElse nameB Is Nothing Then
            Return False
        End If

        Return String.Compare(nameA.Trim, nameB.Trim, True) = 0
    End Function

    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If

        If LocationName.ReferenceEquals(Me, obj) Then
            Return True
        End If

        If TypeOf obj Is LocationName Then
            Return AreSame(_value, obj.value)
        ElseIf TypeOf obj Is String Then
            Return AreSame(_value, obj)
        Else
            Return False
        End If
    End Function

    Private Sub RecalculateHashCode()
        If _value Is Nothing Then
            _hashCode = 0
        Else
            _hashCode = _value.Trim.ToLower.GetHashCode()
        End If
    End Sub

    Public Overrides Function GetHashCode() As Integer
        Return _hashCode
    End Function

    Public Overrides Function ToString() As String
        Return _value
    End Function
End Class
