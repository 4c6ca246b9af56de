Friend Module VersionInfo
    '''''' important note: this gets changed by Publish.xsl depending on isBeta setting:
    Friend Const IsBeta As Boolean = False

    Friend Function MyFileVersion() As Version
        ' Reads the assembly holding this module, not the caller's.
        Return Reflection.Assembly.GetExecutingAssembly().GetName().Version
    End Function

    Friend Function My3PartFileVersion() As Version
        With MyFileVersion()
            Return New Version(.Major, .Minor, .Build)
        End With
    End Function
End Module
