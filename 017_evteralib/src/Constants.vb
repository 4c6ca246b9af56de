' Holds shared fixed values: group id sentinels, coordinate limits, a telephone number length cap,
' and service and installer property names. It also has helpers for the temp-folder log paths, a
' port list, a fixed map point and a zero physical address.
Imports System.Net.NetworkInformation
Imports Microsoft.SqlServer.Types

Public Module Constants
    Public Const SYSTEM_DEFINED_EMERGENCY As String = "System-Defined"
    ''' <summary>
    ''' -1 and 0 are reserved group ids; Emergency.AimedAtGroup treats 0 in a target list as all
    ''' groups.
    ''' </summary>
    Public Const EVERYONE_ELSE_GROUP_ID As Integer = -1
    Public Const ALL_GROUPS_GROUP_ID As Integer = 0
    Public Const ALERT_TYPE_IMAGE_WHEN_RESOURCE_MISSING As String = "border_none"
    Public Const DNS_PORT As Integer = 53
    Public Const MINIMUMLONGITUDE As Double = -180
    Public Const MAXIMUMLONGITUDE As Double = +180
    Public Const MINIMUMLATITUDE As Double = -90
    Public Const MAXIMUMLATITUDE As Double = +90
    ''' <summary>
    ''' At most four decimal places per coordinate.
    ''' </summary>
    Public Const MAXIMUMDPSINACOORDINATE As Byte = 4
    Public Const TELEPHONENUMBERMAXLENGTH As Integer = 32

    Public Function NullPhysicalAddress() As PhysicalAddress
        Return New PhysicalAddress(New [Byte](5) {0, 0, 0, 0, 0, 0})
    End Function

    Public Function PathToInstallationLog() As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "evtera3CustomActions.txt")
    End Function

    Public Function PathToMigrationLog() As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "evtera3MigrationWarnings.txt")
    End Function

    Public Function WellKnownPorts() As UShort()
        Return New UInt16() {999, 8080, 8081, 8082, 8083, 8084, 8085, 8086, 8087, 8088}
    End Function

    Public Function TrafalgarSquare() As SqlGeography
        ' Latitude comes first, then longitude, with Nothing passed for the third (Z) argument.
        Return GeoCoding.LatAndLongAndZToSQLGeography(51.5083R, -0.1281R, Nothing)
    End Function

    Public Const TheServiceName As String = "EVTERA3"

    Public Class InstallerProperties
        Public Const ActivationCode As String = "ACTIVATIONCODE"
        Public Const OriginalDatabase As String = "OriginalDatabase"
    End Class
End Module
