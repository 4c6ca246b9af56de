''' <summary>
''' Reports the executing assembly's version, either in full or cut to its major, minor and build
''' parts.
''' </summary>
Module VersionInfo
    Friend Const IsBeta As Boolean = False

    Friend Function MyFileVersion() As Version
        Return Reflection.Assembly.GetExecutingAssembly.GetName.Version
    End Function

    Friend Function My3PartFileVersion() As Version
        Dim V As Version = MyFileVersion()
        Return New Version(V.Major, V.Minor, V.Build)
    End Function

End Module
