Imports evtera.[lib].Configuration
Imports System.Diagnostics
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports obrenix.[lib]

Namespace InstallerCustomAction
    Public Class Folders
        Private Shared ReadOnly myTrace As TraceSource = New TraceSource(GetType(Folders).FullName)

        Private Shared Sub AddFileSecurity(ByVal fileName As String, ByVal identity As IdentityReference, ByVal rights As FileSystemRights,
                                    ByVal controlType As AccessControlType)
            ' Mono has no file ACLs; off Windows the data folder is the user's own.
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return
            ' Get a FileSecurity object that represents the
            ' current security settings.
            Dim fInfo As New FileInfo(fileName)
            ' This reads, modifies and writes back the ACL, so existing rules stay and the new
            ' rule is added to them.
            Dim fSecurity As FileSecurity = fInfo.GetAccessControl()

            ' Add the FileSystemAccessRule to the security settings.
            Dim rule As New FileSystemAccessRule(identity, rights, controlType)
            fSecurity.AddAccessRule(rule)

            ' Set the new access settings.
            fInfo.SetAccessControl(fSecurity)
        End Sub

        ''' <summary>Creates a station settings file if not exists and lets users write it</summary>
        Public Shared Function OnInstall() As Integer
            Try
                myTrace.TraceInformation("Checking application folders ...")
                Dim path As String = station_settings.PathToFile()
                myTrace.TraceInformation("Granting FileSystemRights.Write on {0} ...", path)
                ' The file is created first because an ACL can only be set on a file that exists.
                If Not IO.File.Exists(path) Then
                    ' If not exists, initialize one
                    Call station_settings.Fetch().Persist()
                    myTrace.TraceInformation("Created {0}", path)
                End If
                ' Grants Write to WellKnownSID.Users on this single file only.
                Call AddFileSecurity(path, WellKnownSID.Users, FileSystemRights.Write, AccessControlType.Allow)
                myTrace.TraceInformation("Granted FileSystemRights.Write on {0}", path)
                ' 0 reports success to the installer. Exceptions become a nonzero return code
                ' instead of propagating.
                Return 0
            Catch ex As Exception
                myTrace.TraceEvent(TraceEventType.Error, 0, ex.ToString)
                Return 1603
            End Try
        End Function
    End Class
End Namespace
