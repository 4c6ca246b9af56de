''' <summary>
''' Builds SoundPlayer objects for alert categories. It looks first for a matching .wav in the
''' application's media folder, then for assist_call.wav there, and finally falls back to the sound
''' embedded in the program's resources.
''' </summary>
Public Class Sound

    Public Shared Function PlayerForBuiltInSound() As System.Media.SoundPlayer
        Return New System.Media.SoundPlayer(PublicResource.assist_call)
    End Function


    ''' <summary>
    ''' For example, "customalert.Fire" becomes "Fire" (the prefix is removed case-insensitively),
    ''' and "System-Defined" maps to "default", so PlayerFor looks for default.wav.
    ''' </summary>
    Private Shared Function CategoryToFileName(category As String) As String
        If category = "System-Defined" Then Return "default"
        Return Strings.Replace(category, "customalert.", "", Compare:=CompareMethod.Text)
    End Function
    Public Shared Function PlayerFor(forCategory As String) As System.Media.SoundPlayer
        Dim Path As String
        If String.IsNullOrEmpty(forCategory) Then
            Path = "assist_call.wav"
        Else
            Path = CategoryToFileName(forCategory)
            Path = System.IO.Path.ChangeExtension(Path, ".wav")
        End If
        Path = IO.Path.Combine(evtera.lib.MyFolders.ApplicationMedia(), Path)
        If IO.File.Exists(Path) Then
            Return New System.Media.SoundPlayer(Path)
        End If

        Path = IO.Path.Combine(evtera.lib.MyFolders.ApplicationMedia(), "assist_call.wav")
        If IO.File.Exists(Path) Then
            Return New System.Media.SoundPlayer(Path)
        End If

        Return PlayerForBuiltInSound()
    End Function
End Class
