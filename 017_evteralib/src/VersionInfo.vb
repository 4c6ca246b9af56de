Imports System.Reflection

Module VersionInfo
    Friend Const IsBeta As Boolean = False ' beta release, do this always for debug distribs, etc.
    Friend Function MyFileVersion() As Version
        Return Assembly.GetExecutingAssembly.GetName.Version
    End Function

    Friend Function My3PartFileVersion() As Version
        Dim ver As Version = MyFileVersion()
        Return New Version(ver.Major, ver.Minor, ver.Build)
    End Function
End Module
