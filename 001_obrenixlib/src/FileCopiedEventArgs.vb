' Carries the source and destination paths of one copied file.
Imports System

Public Class FileCopiedEventArgs
    Inherits EventArgs
    Property SourceFileName As String
    Property DestinationFileName As String
End Class
