''' <summary>
''' Reports this assembly's version, either in full or cut to major, minor and build, dropping the
''' revision.
''' </summary>
Module VersionInfo
    Friend Const IsBeta As Boolean = False

    Friend Function MyFileVersion() As Version
        Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version
    End Function

    Friend Function My3PartFileVersion() As Version
        Dim Answer = MyFileVersion()
        Return New Version(Answer.Major, Answer.Minor, Answer.Build)
    End Function
End Module
