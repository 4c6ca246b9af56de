''' <summary>Writes installation messages to a log file</summary>
Public Class InstallationLog
    Private _filename As String

    ''' <summary>Appends trace message to a log file</summary>
    Public Sub WriteLine(ByVal msg As String)
        ' Each call opens the file in append mode, writes, and closes it. The file is created
        ' on first write and is not kept open between writes.
        Using logfile As New IO.StreamWriter(_filename, True)
            Call logfile.WriteLine(msg)
        End Using
    End Sub

    ''' <summary>Appends exception to a log file</summary>
    Public Sub WriteLine(ByVal ex As Exception)
        Using logfile As New IO.StreamWriter(_filename, True)
            Call logfile.WriteLine(ex.ToString)
        End Using
    End Sub

    ''' <summary>Creates a installation log with given file name</summary>
    Public Sub New(ByVal filename As String)
        _filename = filename
    End Sub
End Class
