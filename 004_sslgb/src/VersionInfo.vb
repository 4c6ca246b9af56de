''' <summary>
''' Reads the running assembly's version and offers a three-part copy without the revision number.
''' </summary>
Friend Module VersionInfo
    Friend Const IsBeta = False
    Friend Function MyFileVersion() As Version
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
    End Function
    Friend Function My3PartFileVersion() As Version
        Dim verX As Version = MyFileVersion()
        Return New Version(verX.Major, verX.Minor, verX.Build)
    End Function
End Module
