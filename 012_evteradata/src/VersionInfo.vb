Option Explicit On
Option Strict On
Option Infer Off

Imports System.Reflection

Friend Module VersionInfo

    Friend Const IsBeta As Boolean = False 'beta flag

    ''' <summary>
    ''' Get Version-Information
    ''' </summary>
    ''' <returns>Version of the executing assembly</returns>
    Friend Function MyFileVersion() As Version
        Return Assembly.GetExecutingAssembly().GetName().Version
    End Function
    Friend Function My3PartFileVersion() As Version
        Dim v As Version = MyFileVersion()
        Return New Version(v.Major, v.Minor, v.Build)
    End Function
End Module
