' Holds one key/value pair of a switch's connection parameters as its own element.
' hardware_switch.Persist builds one per ConnectionParameters entry and writes them as a list, and
' its Load reads that list back and adds each Key and Value to the dictionary.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Xml.XPath

Namespace Configuration

    Public Class hardware_switch_connection_parameter
        Inherits abstract_settings
        Implements IPersistableSettings

        Private _key As String
        Public Property Key() As String
            Get
                Return _key
            End Get
            Set(ByVal value As String)
                _key = value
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

        Public Sub Load(ByVal nav As XPathNavigator) Implements IPersistableSettings.Load
            ' Both are read with no default, and the child names "k" and "v" must match the ones
            ' Persist writes.
            Me.Key = FetchString(nav, "k")
            Me.Value = FetchString(nav, "v")
        End Sub

        Public Sub Persist(ByVal nav As XPathNavigator) Implements IPersistableSettings.Persist
            Put(nav, "k", Me.Key)
            Put(nav, "v", Me.Value)
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(ByVal key As String, ByVal value As String)
            _key = key
            _value = value
        End Sub

    End Class

End Namespace
