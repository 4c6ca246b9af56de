' Fixes, at construction, a dump path in MyFolders.Dumps named after the entry executable with its
' extension changed, so Service.exe gives Service.mdmp; Save writes the minidump there.
Imports System.IO
Imports System.Reflection
Imports obrenix.lib

Public Class MiniDumpFile
    Private _filename As String
    Public ReadOnly Property Filename As String
        Get
            Return _filename
        End Get
    End Property
    Private Function PrepareFileName() As String
        Dim ass As Assembly = Assembly.GetEntryAssembly
        Dim res As String = Path.GetFileName(ass.Location)
        res = Path.ChangeExtension(res, "mdmp")
        Return Path.Combine(MyFolders.Dumps, res)
    End Function
    Public Sub New()
        _filename = PrepareFileName()
    End Sub
    Public Sub Save()
        MiniDump.MiniDumpToFile(_filename)
    End Sub

End Class
