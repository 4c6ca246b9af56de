Friend Module VersionInfo

    Friend Const IsBeta As Boolean = False

#Region "Version number"

    ''' <summary>
    ''' Returns the version of the currently executing assembly
    ''' </summary>
    Friend Function MyFileVersion() As Version

        Return Reflection.Assembly.GetExecutingAssembly().GetName().Version

    End Function
    ''' <summary>
    ''' Returns first three parts of the version (major.minor.build)
    ''' </summary>
    Friend Function My3PartFileVersion() As Version

        Dim CurrentVersion = MyFileVersion()

        Return New Version(CurrentVersion.Major, CurrentVersion.Minor, CurrentVersion.Build)

    End Function

#End Region

End Module
