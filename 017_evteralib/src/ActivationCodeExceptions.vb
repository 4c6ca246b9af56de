''' <summary>
''' Defines a family of activation-code exceptions. InvalidActivationCodeException derives from
''' System.Exception, and five narrower kinds derive from it, each only passing its message to the
''' base constructor. A catch of the base type therefore handles every kind.
''' </summary>
Public Class InvalidActivationCodeException
    Inherits System.Exception
    ''' <summary>
    ''' Only the message is kept; no code value or position travels with the exception.
    ''' </summary>
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class EmptyActivationCodeException
    Inherits InvalidActivationCodeException
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class UnknownActivationCodeTypeException
    Inherits InvalidActivationCodeException
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class


Public Class WrongActivationCodeTypeException
    Inherits InvalidActivationCodeException
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class


Public Class InvalidCharsInActivationCodeException
    Inherits InvalidActivationCodeException
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class InvalidLengthActivationCodeException
    Inherits InvalidActivationCodeException
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
