Imports System.Reflection

Public Module Misc

    Public Enum Classifications
        Unknown
        ForReal
        JustTesting
    End Enum

    Public Enum PresentationTypes
        DevTool = 1
        Software = 2
        ScreenSaver = 4
        HardwareSwitch = 8
    End Enum

    Public Enum HardwareSwitchTypes
        RS232
        BigGreenButton
    End Enum

    <Flags()> Public Enum HardwareSwitchAppearances
        ''' <summary>
        ''' Each member is one distinct bit (1, 2, 4, 8), so the appearances can be combined with Or
        ''' and tested with And.
        ''' </summary>
        AssistanceUnavailable = 2 ^ 0
        AssistanceIsAvailable = 2 ^ 1
        AssistanceRequested = 2 ^ 2
        ResponseReceived = 2 ^ 3
    End Enum

    Public Enum NetworkSelectionStrategies
        FirstUsableIPv4
        PrimaryRoutableInterface
    End Enum

    Public Enum PortabilityModes
        Fixed
        Movable
    End Enum

    Public Enum Platforms
        Unknown
        Windows
        Android
        iOS
    End Enum

    Public Enum Files
        Station
        Site
        Licence
    End Enum

    <Flags()> Public Enum RefreshOptions
        None = 0
        SiteSettings = 2 ^ 0
        Licence = 2 ^ 1
    End Enum

    Public Enum ConfigSettingProvenance
        Unknown
        Site
        Station
    End Enum

    ''' <summary>
    ''' A null s returns False, because the null-conditional Contains yields Nothing and If treats
    ''' that as False.
    ''' </summary>
    Public Function ContainsReservedChars(s As String) As Boolean
        For Each reserved As Char In ReservedChars()
            If s?.Contains(reserved) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' A new list is built on every call, so a caller that changes the returned list does not
    ''' change what later callers get.
    ''' </summary>
    Public Function ReservedChars() As List(Of Char)
        '| prevents tampering with cmd-line arguments
        '¬ prevents an attacker with control of their local exe (in conjunction with extended chars from keyboard) fooling
        'reads of loaded strings
        Return New List(Of Char) From {"|"c, "¬"c}
    End Function

    <Flags()> Public Enum LocationNamePermissions
        None = 0
        SelectFromList = 2 ^ 0
        ModifyList = 2 ^ 1
        ''' <summary>
        ''' 1 + 2 = 3 sets both bits. Adding works the same as Or here only because the two bits do
        ''' not overlap.
        ''' </summary>
        All = SelectFromList + ModifyList
    End Enum

    ''' <summary>
    ''' Some say that because PressAndHold expects the press to last at least RailroadHandlePressDurationMilliseconds
    ''' that logic must wait up to that many seconds even after an emergency is cancelled to make sure it no longer
    ''' is a candidate to raise one. In testing, this did not occur, seemingly becuase this is accomplished at the
    ''' Handle (HardwareSwitch) level inside lib via SwitchReaderWrapper with its HeldLongEnough member property.
    ''' </summary>
    Public Enum PressModes
        SinglePress
        MultiplePress
        PressAndHold
    End Enum

    Public Function UserAdministeredSwitchType(whichType As HardwareSwitchTypes) As Boolean
        ' BigGreenButton returns False. A new switch type is treated as not user-administered
        ' until it is listed here.
        Return whichType = HardwareSwitchTypes.RS232 'add additional Cases as needed
    End Function

End Module
