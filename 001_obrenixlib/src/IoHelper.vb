Imports System.IO

Public Class IoHelper

    ''' <summary>
    ''' This is a shared event, so handlers stay attached for every copy in the process. It is
    ''' raised once per file, after that file is copied.
    ''' </summary>
    Public Shared Event FileCopied(ByVal args As FileCopiedEventArgs)

    ''' <summary>
    ''' Copies the files of sourceDir into destinationDir and creates the destination if it is
    ''' missing. Subfolders are copied only when recursive is set. Throws DirectoryNotFoundException
    ''' if the source does not exist.
    ''' </summary>
    Public Shared Sub CopyDirectory( _
        ByVal sourceDir As String, _
        ByVal destinationDir As String, _
        ByVal recursive As Boolean, _
        ByVal overwriteExisting As Boolean _
        )
        ' Get information about the source directory
        Dim directoryInfo As New DirectoryInfo(sourceDir)

        ' Check if the source directory exists
        If Not directoryInfo.Exists Then _
            Throw New DirectoryNotFoundException(String.Format("Source directory not found: {0}", directoryInfo.FullName))

        ' Cache directories before we start copying
        Dim dirs As DirectoryInfo() = directoryInfo.GetDirectories()

        ' Create the destination directory
        Directory.CreateDirectory(destinationDir)

        ' Get the files in the source directory and copy to the destination directory
        For Each file As FileInfo In directoryInfo.GetFiles()
            Dim targetFilePath As String = Path.Combine(destinationDir, file.Name)
            ' When overwriteExisting is False, an existing target throws here, which stops the
            ' copy and leaves the earlier files in place.
            file.CopyTo(targetFilePath, overwriteExisting)
            RaiseEvent FileCopied(New FileCopiedEventArgs() With {.SourceFileName = file.FullName, .DestinationFileName = targetFilePath})
        Next file

        ' If recursive option is specified, copy subdirectories
        If recursive Then
            For Each subDir As DirectoryInfo In dirs
                Dim destSubDir As String = Path.Combine(destinationDir, subDir.Name)
                CopyDirectory(subDir.FullName, destSubDir, True, overwriteExisting)
            Next
        End If
    End Sub
End Class
