Imports System.IO
Imports System.Xml

''' <summary>Checks if XML is valid</summary>
Public Class HuntBadFiles
    ''' <summary>Whether given file doesn't contain valid XML</summary>
    Private Shared Function IsBad(filename As String) As Boolean
        ' Any load failure counts as bad, including I/O or access errors, not only malformed
        ' XML.
        Try
            Dim doc As New XmlDocument
            doc.Load(filename)
        Catch ex As Exception
            Return True
        End Try
        Return False
    End Function

    ''' <summary>Finds non-valid XML files in a given folder using given file name masks</summary>
    ''' <param name="inFolderName">Folder to search for non-valid XML files</param>
    ''' <param name="mask">File name mask like *.xml</param>
    ''' <returns>List of non-valid XML files</returns>
    Public Shared Function FindBadUns(inFolderName As String, mask As String) As List(Of String)
        Dim badUns As New List(Of String)
        Dim dirInfo As New DirectoryInfo(inFolderName)
        Dim fi() As FileInfo
        Try
            ' A missing folder gives an empty list; other errors propagate. Only the top
            ' folder is searched.
            fi = dirInfo.GetFiles(mask)
        Catch e As DirectoryNotFoundException
            Return badUns
        End Try

        For Each i As FileInfo In fi
            If IsBad(i.FullName) Then
                badUns.Add(i.FullName) ' Bad. Don't load.
            End If
        Next
        Return badUns
    End Function

    ''' <summary>Moves given file aside, appending timestamp</summary>
    Public Shared Sub MoveAside(filename As String)
        ' Appends ".bad" and the local time as yyyyMMddhhmmss, where hh is the hour on a
        ' 12-hour clock.
        Dim movedFilename As String = filename & ".bad" & Now.ToString("yyyyMMddhhmmss")
        Rename(filename, movedFilename)
    End Sub
End Class
