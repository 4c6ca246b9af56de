Namespace talnelix
    Module VersionInfo
        Friend Const IsBeta As Boolean = False

        Friend Function MyFileVersion() As Version
            ' Reads the version of the assembly containing this module, not of the calling
            ' assembly.
            Return Reflection.Assembly.GetExecutingAssembly.GetName.Version
        End Function

        Friend Function My3PartFileVersion() As Version
            With MyFileVersion()
                Return New Version(.Major, .Minor, .Build)
            End With
        End Function

    End Module
End Namespace
