''' <summary>
''' Reports the running assembly's version, either in full or cut down to major, minor and build.
''' </summary>
Module VersionInfo

    Friend Const IsBeta As Boolean = False

    Friend Function MyFileVersion() As Version
        Return System.Reflection.Assembly.GetExecutingAssembly.GetName().Version
    End Function

    Friend Function My3PartFileVersion() As Version
        Dim x As Version = MyFileVersion()
        Return New Version(x.Major, x.Minor, x.Build)
    End Function
End Module
