' Announces that a settings file changed, sending the sender's process ID, which file it was and
' that file's original content. The content is held as bytes and travels as Base64, while
' OriginalData gives a UTF-8 text view of the same bytes. Prepare fills the message from text,
' GetPayload encodes it and Create decodes it.
Option Explicit On
Option Strict On

Imports System.Diagnostics.Process

Namespace IPM.Message
Public Class SettingsChanged
    Inherits AbstractMessage
    Implements IInterProcessMessage

    Public Const CommandName As String = NameOf(SettingsChanged)

    ''' <summary>PID of the sender</summary>
    Public Property ProcessId As Integer
    Public Property File As Misc.Files
    Public Property OriginalBytes As Byte()

    ''' <summary>
    ''' Converts between text and OriginalBytes with UTF-8 in both directions. Setting Nothing
    ''' clears the bytes, and reading when there are no bytes returns Nothing.
    ''' </summary>
    Public Property OriginalData As String
        Get
            If _originalBytes Is Nothing Then Return Nothing Else Return Text.Encoding.UTF8.GetString(_originalBytes)
        End Get
        Set(value As String)
            If value Is Nothing Then _originalBytes = Nothing Else _originalBytes = Text.Encoding.UTF8.GetBytes(value)
        End Set
    End Property

    ''' <summary>Do populate this object from a string array</summary>
    Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
        If Payload Is Nothing Then
            Throw New ArgumentNullException(NameOf(Payload))
        End If
        _ProcessId = Integer.Parse(Payload(0))
        ' Field 1 holds the number that CStr gives for the enum in GetPayload, for example "2".
        ' Enum.Parse accepts numeric text as well as names.
        _File = CType([Enum].Parse(GetType(Misc.Files), Payload(1)), Misc.Files)

        ' An empty field means no bytes. An empty OriginalData encodes to an empty Base64 string,
        ' so it arrives as Nothing, not as an empty string.
        If Payload(2).Length = 0 Then
            _originalBytes = Nothing
        Else
            _OriginalBytes = Convert.FromBase64String(Payload(2))
        End If

    End Sub

    Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
        Return {_processId.ToString(), CStr(_File), If(_originalBytes Is Nothing, Nothing, Convert.ToBase64String(_originalBytes))}
    End Function

    Public Shared Function Prepare(whichFile As Misc.Files, originalData As String) As SettingsChanged
        Dim sc As New SettingsChanged
        sc.ProcessId = GetCurrentProcess.Id
        sc.File = whichFile
        sc.OriginalData = originalData
        Return sc
    End Function

End Class
End Namespace
