' Reports that a required setting was absent, keeping the owning settings object and the setting
' name for Message; hardware_switch, host, host_at_location and location throw it from property
' setters when given Nothing.
Option Strict On
Option Explicit On

Imports System.Xml.XPath

Namespace Configuration

    Public Class SettingMissingException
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

        Overrides ReadOnly Property Message() As String
            Get
                ' There is no value part here, unlike the format and range exceptions: with name
                ' "location_name" the text is "Setting (location_name) missing from " plus the
                ' owner's string form.
                Return String.Format("Setting ({0}) missing from {1}", _settingName, _inFile)
            End Get
        End Property

        Public Sub New(ByVal inFile As abstract_settings, ByVal settingName As String)
            If inFile Is Nothing Then
                Throw New System.ArgumentNullException("inFile")
            End If

            If String.IsNullOrEmpty(settingName) Then
                Throw New System.ArgumentNullException("settingName")
            End If

            _inFile = inFile
            _settingName = settingName
        End Sub
    End Class

End Namespace
