Public Class Explorer

    Private Const singlePaneView As String = "/n"
    Private Const multiPaneView As String = "/e"

    Private Shared Sub Launch(switches As String())
        ' Switches are comma-joined as explorer expects, e.g. "/e,/select,C:\a.txt".
        Process.Start("explorer.exe", String.Join(",", switches))
    End Sub

    ''' <summary>
    ''' Launches exporer.exe with the effect of revealing the specified folder in a newly opened window
    ''' </summary>
    Public Shared Sub RevealFolder(folderName As String)
        If String.IsNullOrEmpty(folderName) Then Throw New ArgumentNullException("folderName")

        ' /root makes the folder the top of the tree in the new window.
        Dim args As String() = {multiPaneView, "/root", folderName}
        Launch(args)
    End Sub

    ''' <summary>
    ''' Opens a window on the file's folder with the file selected.
    ''' </summary>
    Public Shared Sub RevealFile(fileName As String)
        If String.IsNullOrEmpty(fileName) Then Throw New ArgumentNullException("fileName")

        Dim args As String() = {multiPaneView, "/select", fileName}
        Launch(args)
    End Sub
End Class
