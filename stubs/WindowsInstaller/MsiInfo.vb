' Off Windows, the "WindowsInstaller.Installer" automation object that CreateObject finds by its
' ProgId: a database's table is read with msiinfo (apt package msitools), which exports it as
' tab-separated text. Only the query form UpgradeAgent sends is understood:
' SELECT `column` FROM `table` WHERE `column`='value'.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

<ProgId("WindowsInstaller.Installer")>
Public Class InstallerClass
    Implements Installer

    Public Function OpenDatabase(DatabasePath As String, OpenMode As Object) As Database Implements Installer.OpenDatabase
        If Not IO.File.Exists(DatabasePath) Then Throw New IO.FileNotFoundException("Database not found", DatabasePath)
        Return New MsiInfoDatabase With {.Path = DatabasePath}
    End Function
End Class

Friend Class MsiInfoDatabase
    Implements Database
    Public Path As String

    Public Function OpenView(Sql As String) As View Implements Database.OpenView
        Dim m = Regex.Match(Sql, "^SELECT `(\w+)` FROM `(\w+)`(?: WHERE `(\w+)`='([^']*)')?$", RegexOptions.IgnoreCase)
        If Not m.Success Then Throw New NotSupportedException("Query not understood: " & Sql)
        Return New MsiInfoView With {.Path = Path, .Column = m.Groups(1).Value, .Table = m.Groups(2).Value, .KeyColumn = m.Groups(3).Value, .KeyValue = m.Groups(4).Value}
    End Function
End Class

Friend Class MsiInfoView
    Implements View
    Public Path, Column, Table, KeyColumn, KeyValue As String
    Private _rows As Queue(Of String)

    ''' <summary>
    ''' msiinfo export prints the column names, their types and the table's keys, then one line per row.
    ''' </summary>
    Public Sub Execute(Optional Params As Record = Nothing) Implements View.Execute
        Dim psi As New ProcessStartInfo("msiinfo", String.Format("export ""{0}"" {1}", Path, Table)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim lines As String()
        Using p = Process.Start(psi)
            lines = p.StandardOutput.ReadToEnd().Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.TrimEnd(ControlChars.Cr)).ToArray()
            p.WaitForExit()
            If p.ExitCode <> 0 OrElse lines.Length < 3 Then Throw New COMException("Table not found: " & Table)
        End Using
        Dim names = lines(0).Split(ControlChars.Tab)
        Dim valueAt = Array.IndexOf(names, Column)
        Dim keyAt = If(KeyColumn.Length = 0, -1, Array.IndexOf(names, KeyColumn))
        _rows = New Queue(Of String)
        For Each line In lines.Skip(3)
            Dim fields = line.Split(ControlChars.Tab)
            If keyAt < 0 OrElse fields(keyAt) = KeyValue Then _rows.Enqueue(fields(valueAt))
        Next
    End Sub

    Public Function Fetch() As Record Implements View.Fetch
        If _rows Is Nothing OrElse _rows.Count = 0 Then Return Nothing
        Return New MsiInfoRecord With {.Value = _rows.Dequeue()}
    End Function

    Public Sub Close() Implements View.Close
        _rows = Nothing
    End Sub
End Class

Friend Class MsiInfoRecord
    Implements Record
    Public Value As String

    Public ReadOnly Property StringData(Field As Integer) As String Implements Record.StringData
        Get
            Return Value
        End Get
    End Property
End Class
