' Builds sensor instances from configuration entries by matching each entry's type text, ignoring
' case, against the sensor class names. It then applies the entry's points and settings to the new
' sensor. Entries with an unknown type are skipped, and the returned list keeps configuration
' order.
Imports System
Imports System.Linq

Imports evtera.lib.Configuration

Namespace LocationSense
    Public Class SensorFactory
        ' Checks if the specified string is a recognised sensor type (see from/to-*
        ' functions).
        Public Shared Function IsARecognisedType(ByVal typeName As String) As Boolean
            Dim knownTypes As String() = {
                GetType(KeyWasPressed).Name.ToLowerInvariant,
                GetType(SystemHasResumed).Name.ToLowerInvariant,
                GetType(ACPowerConnectedOrDisconnected).Name.ToLowerInvariant,
                GetType(SessionWasUnlocked).Name.ToLowerInvariant,
                GetType(TimeElapsed).Name.ToLowerInvariant
            }

            ' A Nothing typeName throws when it is lowercased rather than returning False.
            Return knownTypes.Contains(typeName.ToLowerInvariant)
        End Function

        Public Shared Function FromConfiguration(ByVal config As List(Of sensor)) As List(Of ISensor)
            Dim sensors As List(Of ISensor) = New List(Of ISensor)

            For Each item In config
                Dim sensor As ISensor = Nothing

                ' Each Case must match a name listed in IsARecognisedType, so a new sensor has to
                ' be added in both places.
                Select Case item.Type.ToLowerInvariant()
                    Case GetType(KeyWasPressed).Name.ToLowerInvariant
                        sensor = New KeyWasPressed()

                    Case GetType(SystemHasResumed).Name.ToLowerInvariant
                        sensor = New SystemHasResumed()

                    Case GetType(ACPowerConnectedOrDisconnected).Name.ToLowerInvariant
                        sensor = New ACPowerConnectedOrDisconnected()

                    Case GetType(SessionWasUnlocked).Name.ToLowerInvariant
                        sensor = New SessionWasUnlocked()

                    Case GetType(TimeElapsed).Name.ToLowerInvariant
                        sensor = New TimeElapsed()

                    Case Else
                        ' Ignore
                        Continue For
                End Select

                ' Set before Setup. Points below 1 throw here, and any exception, including one
                ' from Setup, tears down the sensors built so far and ends the whole call.
                Try
                    sensor.IncrementEvidenceBy = item.Points
                    sensor.Setup(item.Settings)
                Catch
                    ' The failing sensor is added first so it is torn down along with the others,
                    ' since constructors can already hold a window or a system event subscription.
                    sensors.Add(sensor)
                    For Each created In sensors
                        created.Teardown()
                    Next
                    Throw
                End Try
                sensors.Add(sensor)
            Next

            Return sensors
        End Function
    End Class
End Namespace
