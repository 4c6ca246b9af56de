' Reports a setting whose value names another item that does not exist, keeping the owner, the
' setting name, the offending value and the kind of item it should refer to. Both name arguments
' are checked so that Nothing and empty strings raise different exception types, which the sibling
' setting exceptions do not do.
Option Strict On
Option Explicit On

Imports System.Xml.XPath

Namespace Configuration

    Public Class SettingRelationshipException
        Inherits Exception


        Private _inFile As abstract_settings
        Public Property InFile() As abstract_settings
            Get
                Return _inFile
            End Get
            Set(ByVal value As abstract_settings)
                _inFile = value
            End Set
        End Property

        Private _settingName As String
        Public Property SettingName() As String
            Get
                Return _settingName
            End Get
            Set(ByVal value As String)
                _settingName = value
            End Set
        End Property

        Private _value As String
        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                _value = value
            End Set
        End Property

        Private _refersToSettingName As String
        Public Property RefersToSettingName() As String
            Get
                Return _refersToSettingName
            End Get
            Set(ByVal value As String)
                _refersToSettingName = value
            End Set
        End Property

        Overrides ReadOnly Property Message() As String
            Get
                ' For example, value "12", setting "group_id" and refersToSettingName "group" give
                ' "Unexpected value (12) for group_id in …, refers to a group that doesn't exist".
                Return String.Format("Unexpected value ({0}) for {1} in {2}, refers to a {3} that doesn't exist", _value, _settingName, _inFile, _refersToSettingName)
            End Get
        End Property

        Public Sub New(ByVal inFile As abstract_settings, ByVal settingName As String, ByVal value As String, ByVal refersToSettingName As String)
            If inFile Is Nothing Then Throw New ArgumentNullException(NameOf(inFile))
            ' This raises ArgumentNullException for Nothing and ArgumentException
            ' for an empty string.
            If String.IsNullOrEmpty(settingName) Then Throw If(settingName Is Nothing, New ArgumentNullException(NameOf(settingName)), New ArgumentException("The value cannot be an empty string.", NameOf(settingName)))
            ' value only has to be non-Nothing, so an empty string is accepted as the offending
            ' value.
            If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
            ' refersToSettingName is checked the same way as settingName, and it always appears in
            ' Message.
            If String.IsNullOrEmpty(refersToSettingName) Then Throw If(refersToSettingName Is Nothing, New ArgumentNullException(NameOf(refersToSettingName)), New ArgumentException("The value cannot be an empty string.", NameOf(refersToSettingName)))


            _inFile = inFile
            _settingName = settingName
            _value = value
            _refersToSettingName = refersToSettingName
        End Sub


    End Class

End Namespace
