Imports System.IO

''' <summary>
''' Where the programs keep their files. ApplicationData is shared by every program and user of the
''' station (site.xml, station.xml, global.xml, joker.dat), with Logs, Dumps, Upgrades and Media
''' inside it; UserApplicationData belongs to the current user (shared.xml), with its own Logs.
''' </summary>
Public NotInheritable Class MyFolders
    Private Sub New()
    End Sub

    Private Shared Function Below(folder As Environment.SpecialFolder) As String
        Return Path.Combine(Environment.GetFolderPath(folder), "Obrenix-Amps", "EVTERA3")
    End Function

    Public Shared Function ApplicationData() As String
        ' Mono answers CommonApplicationData with /usr/share, which is no place for data: there the
        ' machine's data folder is the XDG data home (~/.local/share or $XDG_DATA_HOME).
        Return Below(If(Environment.OSVersion.Platform = PlatformID.Win32NT, Environment.SpecialFolder.CommonApplicationData, Environment.SpecialFolder.LocalApplicationData))
    End Function

    ''' <summary>
    ''' Made on first use, as no installer can make it for every user.
    ''' </summary>
    Public Shared Function UserApplicationData() As String
        Return Directory.CreateDirectory(Below(Environment.SpecialFolder.ApplicationData)).FullName
    End Function

    Public Shared Function ApplicationLogs() As String
        Return Path.Combine(ApplicationData(), "Logs")
    End Function

    Public Shared Function UserLogs() As String
        Return Directory.CreateDirectory(Path.Combine(UserApplicationData(), "Logs")).FullName
    End Function

    Public Shared Function Dumps() As String
        Return Path.Combine(ApplicationData(), "Dumps")
    End Function

    Public Shared Function Upgrades() As String
        Return Path.Combine(ApplicationData(), "Upgrades")
    End Function

    Public Shared Function ApplicationMedia() As String
        Return Path.Combine(ApplicationData(), "Media")
    End Function

    ''' <summary>
    ''' Makes every folder that is missing.
    ''' </summary>
    Public Shared Sub Prepare()
        For Each folder In {ApplicationData(), ApplicationLogs(), Dumps(), Upgrades(), ApplicationMedia(), UserLogs()}
            Directory.CreateDirectory(folder)
        Next
    End Sub
End Class
