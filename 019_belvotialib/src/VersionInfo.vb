''' <summary>
''' Reports this assembly's version, either whole or cut down to major, minor and build.
''' </summary>
Friend Module VersionInfo

  Friend Const IsBeta As Boolean = False

  Friend Function MyFileVersion() As Version
    Return Reflection.Assembly.GetExecutingAssembly().GetName.Version
  End Function

  Friend Function My3PartFileVersion() As Version

    Dim thisVersion As Version = MyFileVersion()

    Return New Version(
      thisVersion.Major, thisVersion.Minor, thisVersion.Build
    )
  End Function

End Module
