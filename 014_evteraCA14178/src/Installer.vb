' Hooks a station settings upgrade into installation: Install runs the base install steps, then
' upgrades the settings file, logging any exception before rethrowing it so the installation
' fails.
Imports System.Configuration.Install
Imports System.ComponentModel

<RunInstaller(True)> Public Class Installer
    Inherits System.Configuration.Install.Installer
    Private components As System.ComponentModel.IContainer
    Private _log As New [lib].InstallationLog([lib].Constants.PathToInstallationLog)

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit dispose; the Finally still runs the base
            ' dispose if this throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#Region " Component Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub
#End Region
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Install(stateSaver)
        Try
            ' Returns quietly when the settings file is missing, unreadable or already current.
            station_settings_upgrade_14178.Upgrade()
        Catch ex As Exception
            _log.WriteLine(String.Format("{0}.Install: Unhandled exception: {1}", Me.GetType.FullName, ex))
            Throw 'cause installation to fail so the user will know something went wrong
        End Try
    End Sub
End Class
