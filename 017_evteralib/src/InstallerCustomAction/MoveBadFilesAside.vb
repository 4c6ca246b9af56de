' Renames aside each *.xml file in the application data folder that fails to load as XML. A failed
' rename is logged and the loop goes on to the next file, so one locked file does not stop the
' rest. The action returns 0 on success and 1603 when anything outside that per-file handling
' throws.
Imports System.Diagnostics

Namespace InstallerCustomAction
    Public Class MoveBadFilesAside
        Private Shared ReadOnly myTrace As TraceSource = New TraceSource(GetType(MoveBadFilesAside).FullName)

        Public Shared Function OnInstall() As Integer
            Try
                Dim appData As String = MyFolders.ApplicationData()
                ' A missing folder yields an empty list here, so there is nothing to move.
                Dim badUns As List(Of String) = HuntBadFiles.FindBadUns(appData, "*.xml")
                For Each filename As String In badUns
                    ' Each rename has its own Try, so the outer handler only catches failures in
                    ' finding the files.
                    Try
                        HuntBadFiles.MoveAside(filename)
                        myTrace.TraceInformation("{0} moved aside", filename)
                    Catch ex As Exception
                        myTrace.TraceEvent(TraceEventType.Error, 0, "{0} couldn't be moved: {1}", filename, ex)
                    End Try
                Next
                myTrace.TraceInformation("Hunt for bad files complete")
                Return 0
            Catch ex As Exception
                myTrace.TraceEvent(TraceEventType.Error, 0, ex.ToString)
                Return 1603
            End Try
        End Function
    End Class
End Namespace
