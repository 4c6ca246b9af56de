' Maps a switch type to its implementation and hands the connection parameters to that type's own
' From method.
Imports belvotia.lib.Hardware

Namespace Hardware
    Public Class HardwareSwitchFactory
        Public Shared Function From(ByVal switchType As evtera.lib.Misc.HardwareSwitchTypes, ByVal connectionParams As Specialized.StringDictionary) As IHardwareSwitch
            Select Case switchType
                Case evtera.lib.Misc.HardwareSwitchTypes.RS232
                    Return RS232HardwareSwitch.From(connectionParams)
                Case evtera.lib.Misc.HardwareSwitchTypes.BigGreenButton
                    Return BigGreenButtonHardwareSwitch.From(connectionParams)
                ' Values with no case here throw ArgumentException before any parameter is read.
                Case Else
                    Throw New System.ArgumentException("Unrecognised type in connectionParams")
            End Select
        End Function
    End Class
End Namespace
