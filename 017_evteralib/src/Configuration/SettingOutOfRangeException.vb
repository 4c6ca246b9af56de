' Reports a setting whose text was readable but outside its allowed values, and can also describe
' the allowed values. The constructor applies the same checks as SettingFormatException, except
' that validRange is stored as given and may be null or empty.
Option Strict On
Option Explicit On

Imports System.Xml.XPath

Namespace Configuration

    Public Class SettingOutOfRangeException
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

        Private _validRange As String
        Public Property ValidRange() As String
            Get
                Return _validRange
            End Get
            Set(ByVal value As String)
                _validRange = value
            End Set
        End Property

        Overrides ReadOnly Property Message() As String
            Get
                Dim m As String = String.Format("Unexpected value ({0}) for {1} in {2}", _value, _settingName, _inFile)
                ' A null or empty range leaves the message the same as SettingFormatException's;
                ' otherwise it is appended, e.g. value "0", name "threshold" and range "1 or more"
                ' give "Unexpected value (0) for threshold in …. Valid values are 1 or more".
                If Not String.IsNullOrEmpty(_validRange) Then
                    m &= ". Valid values are " & _validRange
                End If
                Return m
            End Get
        End Property

        Public Sub New(ByVal inFile As abstract_settings, ByVal settingName As String, ByVal value As String, ByVal validRange As String)
            If inFile Is Nothing Then
                Throw New System.ArgumentNullException("inFile")
            End If

            If String.IsNullOrEmpty(settingName) Then
                Throw New System.ArgumentNullException("settingName")
            End If

            ' Only Nothing is refused, so an empty setting can still be reported as out of range.
            If value Is Nothing Then
                Throw New System.ArgumentNullException("value")
            End If

            _inFile = inFile
            _settingName = settingName
            _value = value
            _validRange = validRange
        End Sub

    End Class

End Namespace
