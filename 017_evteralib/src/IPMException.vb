' Exception type that only passes its message text on to Exception.
Option Explicit On
Option Strict On

Public Class IPMException : Inherits Exception
    Public Sub New(Message As String)
        MyBase.New(Message)
    End Sub
End Class
