' Installs the executable as an automatically starting service that runs as LocalSystem and
' depends on the WMI service. During installation it also manages a firewall exception for the
' assembly's own path. Install first runs the base installers, then adds that exception, and
' OnAfterInstall starts the service. Uninstall removes the exception by the same rule name and
' path. Firewall errors are only written to the install log, so they never abort installation or
' removal.
Imports System.ServiceProcess

Imports evtera.lib

<System.ComponentModel.RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    ''' <summary>
    ''' One log instance serves Install and Uninstall, written at the path held by Constants.
    ''' </summary>
    Dim _log As New InstallationLog(Constants.PathToInstallationLog)

    ''' <summary>
    ''' Install adds this rule and Uninstall removes it by the same name, so both must keep the same
    ''' text for removal to find the rule.
    ''' </summary>
    Const ruleName As String = "Little Green Button - Service (UDP&TCP-In)"
    Const ruleDescription As String = "Inbound rule for Little Green Button GUI [UDP&TCP]"

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add initialization code after the call to InitializeComponent

    End Sub

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ServiceProcessInstaller1 = New System.ServiceProcess.ServiceProcessInstaller()
        Me.ServiceInstaller1 = New System.ServiceProcess.ServiceInstaller()
        '
        'ServiceProcessInstaller1
        '
        Me.ServiceProcessInstaller1.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.ServiceProcessInstaller1.Password = Nothing
        Me.ServiceProcessInstaller1.Username = Nothing
        '
        'ServiceInstaller1
        '
        Me.ServiceInstaller1.Description = "Manages communications between Little Green Buttons on this computer and other co" &
    "mputers on the network with Little Green Buttons"
        Me.ServiceInstaller1.DisplayName = "Little Green Button"
        Me.ServiceInstaller1.ServiceName = "EVTERA3"
        Me.ServiceInstaller1.ServicesDependedOn = New String() {"winmgmt"}
        Me.ServiceInstaller1.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ServiceProcessInstaller1, Me.ServiceInstaller1})

    End Sub

    Friend WithEvents ServiceProcessInstaller1 As ServiceProcess.ServiceProcessInstaller
    Friend WithEvents ServiceInstaller1 As ServiceProcess.ServiceInstaller

#Region "Installer Projects"
    Private Function fullPathToAssembly() As String
        Return System.Reflection.Assembly.GetExecutingAssembly().Location
    End Function
    ''' <summary>
    ''' The base installers run first, so the service is registered before any firewall work is
    ''' attempted.
    ''' </summary>
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)

        MyBase.Install(stateSaver)

        _log.WriteLine(String.Format("{0}.Install: fullPathToAssembly={1}",
                                     Me.GetType.FullName, fullPathToAssembly))

        Try

            Dim mgr As New Firewall.FirewallManager
            ' Without a supported firewall nothing is added; the step is only logged and install
            ' still reports success.
            If mgr.IsInstalled Then
                mgr.AddException(ruleName, fullPathToAssembly, ruleDescription, "Little Green Button")
                _log.WriteLine(String.Format("{0}.Install: Added exception to firewall ({1})",
                                             Me.GetType.FullName, ruleName))
            Else
                _log.WriteLine("No supported firewall detected")
            End If

            _log.WriteLine(String.Format("{0}.Install: Success", Me.GetType.FullName))

        Catch ex As Exception

            ' Swallowing the exception keeps a firewall failure from rolling back the service
            ' installation.
            _log.WriteLine(ex)

        End Try

    End Sub


    Protected Overrides Sub OnAfterInstall(savedState As IDictionary)

        MyBase.OnAfterInstall(savedState)

        ' The controller targets ServiceInstaller1's ServiceName, so renaming the service there
        ' changes what gets started. Under mono-service, the lock file in the temp folder is
        ' passed with -l.
        Using ctlr As New ServiceProcess.ServiceController(Me.ServiceInstaller1.ServiceName)
            ' Mono has no service control manager (Start throws NotImplementedException): mono-service runs the service.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then Process.Start("mono-service", $"-l:{IO.Path.Combine(IO.Path.GetTempPath(), "belvotia.lock")} ""{fullPathToAssembly()}""") Else ctlr.Start()
        End Using

    End Sub

    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)

        MyBase.Uninstall(savedState)

        ' This local shadows fullPathToAssembly() but computes the same location, so removal
        ' matches the path used at install.
        Dim fullPathToAssembly As String = System.Reflection.Assembly.GetExecutingAssembly().Location

        _log.WriteLine(String.Format("{0}.Uninstall: fullPathToAssembly={1}",
                                     Me.GetType.FullName,
                                     fullPathToAssembly))

        Try

            Dim mgr As New Firewall.FirewallManager
            If mgr.IsInstalled Then
                mgr.RemoveException(ruleName, fullPathToAssembly)
            Else
                _log.WriteLine("No supported firewall detected")
            End If

            _log.WriteLine(String.Format("{0}.Uninstall: Success", Me.GetType.FullName))

        Catch ex As Exception

            _log.WriteLine(ex)

        End Try

    End Sub

#End Region

End Class
