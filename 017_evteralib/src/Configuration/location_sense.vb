Option Strict On
Option Explicit On
Option Infer On

Imports System.Collections.Concurrent
Imports System.Diagnostics.Contracts
Imports System.Xml.XPath
Imports evtera.lib.LocationSense

Namespace Configuration

    ''' <summary>
    ''' Represents information provided by sensor agents, which indicates
    ''' how high our confidence is in a host being at each location name.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class location_sense
        Inherits abstract_settings
        Implements IPersistableSettings

        'Cannot be negative
        Private Const MIN_BURDEN_OF_PROOF As UInteger = Nothing
        ''' <summary>
        ''' This default is the same value as sensor.DEFAULT_POINTS (1000).
        ''' </summary>
        Public Const DEFAULT_BURDEN_OF_PROOF As UInteger = 1000
        Private Const MAX_BURDEN_OF_PROOF As UInteger = UInteger.MaxValue

        Private _burdenOfProof As UInteger = DEFAULT_BURDEN_OF_PROOF
        ''' <summary>
        ''' When we are deciding how confident we are in our assertion
        ''' of location, we need to know how much confidence will be
        ''' enough to act upon.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property BurdenOfProof() As UInteger
            Get
                Return _burdenOfProof
            End Get
            Set(ByVal Value As UInteger)
                ' The range covers the whole UInteger type, from 0 to UInteger.MaxValue.
                ValidateBetween("burden_of_proof", Value, MIN_BURDEN_OF_PROOF, MAX_BURDEN_OF_PROOF)
                _burdenOfProof = Value
            End Set
        End Property

        Private _sensors As New List(Of sensor)
        Public ReadOnly Property Sensors() As List(Of sensor)
            Get
                Return _sensors
            End Get
        End Property

        Public Sub Load(ByVal nav As XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then
                Throw New System.ArgumentNullException("nav")
            End If

            If nav.Name <> Me.GetType.Name Then
                Throw New Exception(String.Format("{0} element expected", Me.GetType.Name))
            End If

            ' The value is read through FetchInt and then converted to UInteger, so it has to
            ' survive both steps.
            Me.BurdenOfProof = CType(FetchInt(nav, "burden_of_proof", DEFAULT_BURDEN_OF_PROOF), UInteger)

            ' Cleared so that a reload replaces the sensors rather than appending to them.
            Me.Sensors.Clear()
            For Each sensor As sensor In FetchList(nav, GetType(sensor))
                Me.Sensors.Add(sensor)
            Next
        End Sub

        Public Sub Persist(ByVal nav As XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then
                Throw New System.ArgumentNullException("nav")
            End If

            Put(nav, "burden_of_proof", CStr(Me.BurdenOfProof))

            ' Written from a snapshot array of the current list.
            PutList(nav, GetType(sensor), Me.Sensors.ToArray)
        End Sub

        ''' <summary>
        ''' Returns Object, so callers must cast. The instance has burden 1000 and no sensors.
        ''' </summary>
        Public Shared Function [Default]() As Object

            Return New location_sense
        End Function
    End Class

End Namespace
