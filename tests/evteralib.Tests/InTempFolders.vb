Imports System.IO
Imports evtera.lib
Imports evtera.lib.Configuration

''' <summary>
''' Points MyFolders at a fresh temp folder (named after the test assembly) and drops every cached
''' settings object.
''' </summary>
Public MustInherit Class InTempFolders
    Implements IDisposable
    Protected ReadOnly Root As String = Path.Combine(Path.GetTempPath(), GetType(InTempFolders).Assembly.GetName().Name & "." & Guid.NewGuid.ToString("N"))

    Protected Sub New()
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Root, "data"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "config"))
        MyFolders.Prepare()
        site_settings.ForceRefresh()
        station_settings.ForceRefresh()
        shared_user_settings.ForceRefresh()
        global_settings.ForceRefresh()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Root, True)
    End Sub
End Class
