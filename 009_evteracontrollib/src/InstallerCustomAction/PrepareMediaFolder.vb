' Copies the installer's "media" subfolder into the application media folder during setup and
' traces each file copied. It returns 0 when there is nothing to copy or the copy finishes, and
' 1603 when any exception escapes.
Imports System.Diagnostics

Namespace InstallerCustomAction
Public Class PrepareMediaFolder

  Private Shared ReadOnly myTrace As TraceSource = New TraceSource(GetType(PrepareMediaFolder).FullName)


  Private Shared Sub OnFileCopied(args As obrenix.[lib].FileCopiedEventArgs)
    myTrace.TraceInformation(String.Format("PrepareMediaFolder. {0} > {1}", args.SourceFileName, args.DestinationFileName))
  End Sub

  Public Shared Function OnInstall(sourceDirectoryName As String) As Integer

    Try
      myTrace.TraceInformation("PrepareMediaFolder. sourceDirectoryName={0}", sourceDirectoryName)
      ' The source folder is optional: when sourceDirectoryName has no "media" subfolder the
      ' action succeeds without copying anything.
      Dim mediaDir As String = System.IO.Path.Combine(sourceDirectoryName, "media")
      If IO.Directory.Exists(mediaDir) = False Then
        myTrace.TraceInformation("PrepareMediaFolder. Nothing to do")
        Return 0 ' Success
      End If

      ' The handler is attached before the copy starts, so every FileCopied event from the copy
      ' produces a trace line.
      AddHandler obrenix.[lib].IoHelper.FileCopied, AddressOf OnFileCopied

      obrenix.[lib].IoHelper.CopyDirectory(mediaDir, evtera.[lib].MyFolders.ApplicationMedia, True, True)

      myTrace.TraceInformation("PrepareMediaFolder. File copy operations complete")


      Return 0 ' Success

    Catch ex As Exception
      myTrace.TraceEvent(TraceEventType.Error, 0, ex.ToString)
      Return 1603 ' Fatal error doing custom action

    End Try

  End Function

End Class
End Namespace
