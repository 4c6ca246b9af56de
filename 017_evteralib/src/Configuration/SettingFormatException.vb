' Reports a setting whose stored text could not be interpreted. It keeps the settings object the
' text came from, the setting's name and the raw text, so Message can name all three. The
' constructor refuses a missing object, a null or empty name and a null value, each with
' ArgumentNullException, so a newly built exception always has all three parts.
Option Strict On
Option Explicit On

Imports System.Xml.XPath

Namespace Configuration

    Public Class SettingFormatException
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

        Overrides ReadOnly Property Message() As String
            Get
                ' With value "abc", name "version" and a release object, this reads "Unexpected
                ' value (abc) for version in " followed by the string form of that object.
                Return String.Format("Unexpected value ({0}) for {1} in {2}", _value, _settingName, _inFile)
            End Get
        End Property

        Public Sub New(ByVal inFile As abstract_settings, ByVal settingName As String, ByVal value As String)
            If inFile Is Nothing Then
                Throw New System.ArgumentNullException("inFile")
            End If

            If String.IsNullOrEmpty(settingName) Then
                Throw New System.ArgumentNullException("settingName")
            End If

            If value Is Nothing Then
                Throw New System.ArgumentNullException("value")
            End If

            _inFile = inFile
            _settingName = settingName
            _value = value
        End Sub

    End Class

End Namespace
