' Describes one sensor entry held by location_sense: a recognised sensor type, a points weighting
' and free-form string settings. Load reads the type, then points, then settings, and each step
' can throw, so a failure leaves the later fields holding their earlier values. Persist writes the
' same three children, with points as decimal text that Load parses back.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Collections.Concurrent
Imports System.Diagnostics.Contracts
Imports System.Xml.XPath
Imports obrenix.lib

Namespace Configuration

    ''' <summary>
    ''' Represents information which helps us decide how reliable a sensor is.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class sensor
        Inherits abstract_settings
        Implements IPersistableSettings

        Private _type As String
        Public Property Type() As String
            Get
                Return _type
            End Get
            Set(ByVal value As String)
                ' Any value that IsARecognisedType rejects raises ArgumentOutOfRangeException and
                ' leaves the previous type unchanged; during Load this stops the load before
                ' points are read.
                If LocationSense.SensorFactory.IsARecognisedType(value) Then
                    _type = value
                Else
                    Throw New ArgumentOutOfRangeException("type", String.Format("Sensor type '{0}' is not supported.", value))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Can't be negative
        ''' </summary>
        ''' <remarks></remarks>
        Private Const MIN_POINTS As UInteger = Nothing
        Public Const DEFAULT_POINTS As UInteger = 1000
        Private Const MAX_POINTS As UInteger = UInteger.MaxValue

        Private _points As UInteger = DEFAULT_POINTS
        Public Property Points() As UInteger
            Get
                Return _points
            End Get
            Set(ByVal value As UInteger)
                ' Nothing as a UInteger is 0, so the bounds passed here span the whole UInteger
                ' range.
                ValidateBetween("points", value, MIN_POINTS, MAX_POINTS)
                _points = value
            End Set
        End Property

        Private _settings As New Dictionary(Of String, String)
        Public ReadOnly Property Settings() As Dictionary(Of String, String)
            Get
                Return _settings
            End Get
        End Property

        ''' <summary>
        ''' Each call makes a new dictionary, so each Load passes its own fresh instance as the
        ''' default.
        ''' </summary>
        Private Function AnEmptyDictionary() As Dictionary(Of String, String)
            Return New Dictionary(Of String, String)
        End Function
        Public Sub Load(ByVal nav As XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then
                Throw New System.ArgumentNullException("nav")
            End If

            If nav.Name <> Me.GetType.Name Then
                Throw New Exception(String.Format("{0} element expected", Me.GetType.Name))
            End If

            Type = FetchString(nav, "type")
            ' The value is read as text and parsed as UInteger, so the full range the setter
            ' allows can be reloaded.
            Dim pointsText As String = FetchString(nav, "points", CStr(DEFAULT_POINTS))
            Dim value As UInteger
            ' Text such as "-5" or "1.5" fails TryParse and is reported with the raw text as a
            ' format error.
            If Not UInteger.TryParse(pointsText, value) Then Throw New SettingFormatException(Me, "points", pointsText)
            Points = value
            ' The field is replaced rather than filled, so a reference taken earlier from Settings
            ' no longer reflects the sensor after Load.
            _settings = FetchKeyValuePairs(nav, "settings", AnEmptyDictionary())
        End Sub

        Public Sub Persist(ByVal nav As XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then
                Throw New System.ArgumentNullException("nav")
            End If

            Put(nav, "type", Me.Type)
            Put(nav, "points", CStr(Me.Points))
            Put(nav, "settings", Me.Settings)
        End Sub

    End Class

End Namespace
