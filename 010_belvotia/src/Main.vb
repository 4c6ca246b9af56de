' Hosts the Windows service that starts a Hub and a HardwareSwitchController and keeps a watchdog
' over them. OnStart only sets up tracing, asks the service control manager for extra start time
' if configured, and arms a one-shot timer. The timer callback starts the components, then
' replaces that timer with a watchdog. Each healthy Pulse from the hub pushes the watchdog back.
' If the watchdog fires, the hub's physical layer is restarted, and after too many attempts the
' service stops itself with exit code 1. Stop, shutdown and failed starts all end in
' StopComponents.
Imports System.ComponentModel
Imports System.ServiceProcess
Imports System.Threading
Imports belvotia.lib
Imports belvotia.lib.Hardware
Imports evtera.lib

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class Main
  Inherits System.ServiceProcess.ServiceBase

  Private components As IContainer

  '- special service variables
  Private _hub As Hub
  Private _switchController As HardwareSwitchController

  '- for logging
  Private _myTraceSource As Diagnostics.TraceSource

  '- internal timers used for restarting internal components as needed
  Private _msecsBeforeInternalRestart As Integer
  ''' <summary>
  ''' Counts watchdog firings over the service's lifetime; a healthy pulse only postpones the timer
  ''' and does not reset this count, and a limit of -1 means unlimited attempts.
  ''' </summary>
  Private _selfHealAttempt As Integer = 0
  Private _maxSelfHealAttempts As Integer
  ''' <summary>
  ''' Holds first the one-shot start-up timer from OnStart, then the watchdog created in
  ''' InternalStartOfServiceComponents; StopComponents disposes whichever one is current.
  ''' </summary>
  Private _internalActionTimer As Threading.Timer

  <DebuggerNonUserCode()>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso (components IsNot Nothing) Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  <MTAThread()>
  <DebuggerNonUserCode()>
  Public Shared Sub Main()
    Dim ServicesToRun() As System.ServiceProcess.ServiceBase

    ' More than one NT Service may run within the same process. To add
    ' another service to this process, change the following line to
    ' create a second service object. For example,
    '
    '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
    '
    ServicesToRun = New System.ServiceProcess.ServiceBase() {New Main()}
    ' ReSharper disable once CoVariantArrayConversion
    System.ServiceProcess.ServiceBase.Run(ServicesToRun)
  End Sub

  <DebuggerStepThrough()>
  Private Sub InitializeComponent()
    CanShutdown = True
    ServiceName = "EVTERA3"
  End Sub

  ''' <summary>
  ''' Last-resort file log for when the trace source itself fails; errors from writing the line are
  ''' swallowed so an error path does not raise a second error.
  ''' </summary>
  Private Sub WriteToFallbackLog(ByVal what As String)
    Dim name As String = IO.Path.Combine(MyFolders.ApplicationData(), "belvotia.exe.log")
    Dim log As New InstallationLog(name)
    Try
      log.WriteLine($"{Date.Now}: {what}")
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' If tracing throws, for example because _myTraceSource is still Nothing before OnStart created
  ''' it, both the original and the tracing exception go to the fallback file.
  ''' </summary>
  Private Sub Log(ByVal ExceptionObject As Exception, methodName As String)
    Try
      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Error, 0, "{0}: {1}", methodName, ExceptionObject)
    Catch ex As Exception
      WriteToFallbackLog(ExceptionObject.ToString)
      WriteToFallbackLog(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Logs the exception that escaped to the app domain, then tries to write a minidump and record
  ''' its file name; failures in the dump step reach only the fallback log.
  ''' </summary>
  Private Sub UnhandledExceptionInDomain(sender As Object, args As UnhandledExceptionEventArgs)
    Log(CType(args.ExceptionObject, Exception), "Unhandled")
    Try
      Dim df As New MiniDumpFile()
      df.Save()
      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Error, 0, "Dump file created: {0}", df.Filename)
    Catch ex As Exception
      WriteToFallbackLog(ex.ToString)
    End Try
  End Sub

  Protected Sub New()
    InitializeComponent()
    AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf UnhandledExceptionInDomain
  End Sub

  '- starts various service componet(s)
  Private Sub StartComponents()
    Try
      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "StartComponents")
      Dim h As New Hub()
      ' Reuses an EventLog listener already on the hub's trace source under this name; otherwise
      ' it attaches one that writes to this service's EventLog.
      Dim listenerName = "EventLog"
      Dim eventLogTraceListener = CType(h.traceSource.Listeners(listenerName), Diagnostics.EventLogTraceListener)
      If eventLogTraceListener Is Nothing Then
        eventLogTraceListener = New Diagnostics.EventLogTraceListener(EventLog)
        eventLogTraceListener.Name = listenerName
        h.traceSource.Listeners.Add(eventLogTraceListener)
      End If
      ' Only a listener without a filter gets the Warning filter, so Verbose and Information
      ' traces stay out of the event log while any configured filter is kept.
      If eventLogTraceListener.Filter Is Nothing Then
        eventLogTraceListener.Filter = New Diagnostics.EventTypeFilter(Diagnostics.SourceLevels.Warning)
      End If

      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "Hub.Start")
      ' A hub that fails to start is disposed here because _hub is not yet assigned, so
      ' StopComponents would not see it.
      Try
        h.Start()
      Catch
        h.Dispose()
        Throw
      End Try
      _hub = h

      _switchController = New HardwareSwitchController
      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "SwitchController.Start")
      _switchController.Start()
      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "SwitchController.BindToDevices")
      _switchController.BindToDevices()

      ' Handlers are wired only after both components started, so hub notifications reach a
      ' controller that is already bound to its devices.
      AddHandler _hub.LocationNameChanged, AddressOf _switchController.OnLocationNameChanged
      AddHandler _hub.SettingsChanged, AddressOf _switchController.OnSettingsChanged

      AddHandler _hub.Pulse, AddressOf OnPulse


      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "StartComponents complete")
    Catch ex As Exception
      ' Me.Stop runs OnStop and thus StopComponents, which releases whatever did start; the
      ' rethrow makes InternalStartOfServiceComponents skip arming the watchdog.
      Log(ex, "StartComponents")
      ExitCode = 1
      Me.Stop()
      Throw
    End Try
  End Sub

  Private Sub StopComponents()
    Try
      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "StopComponents: ExitCode={0}", ExitCode)
      ' The timer is disposed first so no new watchdog callback is queued while the hub is being
      ' torn down.
      If Not _internalActionTimer Is Nothing Then
        _internalActionTimer.Dispose()
      End If

      ' Each component is released only if present, and its field is then cleared, so a repeated
      ' call skips work already done.
      If Not _hub Is Nothing Then
        _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "Hub.Dispose")
        _hub.Dispose()
        _hub = Nothing
      End If

      ' Devices are unbound before the controller stops, reversing the Start-then-BindToDevices
      ' order.
      If Not _switchController Is Nothing Then
        _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "SwitchController.UnbindDevices")
        _switchController.UnbindDevices()
        _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "SwitchController.Stop")
        _switchController.Stop()
        _switchController = Nothing
      End If

      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "StopComponents complete")
    Catch ex As Exception
      Log(ex, "StopComponents")
    End Try
  End Sub

  ''' <summary>
  ''' Runs on a thread-pool thread 25 ms after OnStart, so slow component start-up does not block
  ''' the service control manager; exceptions are only logged because a timer callback has no caller
  ''' to receive them.
  ''' </summary>
  Private Sub InternalStartOfServiceComponents(ByVal stateInfo As Object)
    Try
      EventLog.Source = "EVTERA Service"
      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "InternalStartOfServiceComponents")
      StartComponents()

      Dim settings As evtera.lib.Configuration.site_settings = evtera.lib.Configuration.site_settings.Fetch()
      _msecsBeforeInternalRestart = settings.PeriodAllowedToBeIsolatedBeforeCorrection
      _maxSelfHealAttempts = settings.AttemptsAtSelfCorrectionBeforeFullRestart
      settings = Nothing

      ' Disposes the one-shot start timer that invoked this method and replaces it with the
      ' watchdog, which fires once after the configured period unless OnPulse pushes it back
      ' first.
      _internalActionTimer.Dispose()
      _internalActionTimer = New Threading.Timer(AddressOf InternalRestartOfServiceComponents, Me, _msecsBeforeInternalRestart, Timeout.Infinite)
      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "InternalStartOfServiceComponents complete")
    Catch ex As Exception
      Log(ex, "InternalStartOfServiceComponents")
    End Try
  End Sub

  Private Sub InternalRestartOfServiceComponents(ByVal stateInfo As Object)
    Try
      _selfHealAttempt += 1
      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "InternalRestartOfServiceComponents: corrective action attempt {0}", _selfHealAttempt)

      ' With a limit of 3, firings 1 to 3 restart the physical layer, and the fourth sees 4 > 3
      ' and stops the service with exit code 1; -1 disables the limit.
      If (_maxSelfHealAttempts <> -1) AndAlso (_selfHealAttempt > _maxSelfHealAttempts) Then
        _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "InternalRestartOfServiceComponents: self-healing attempts exhausted. Full restart coming up.")
        ExitCode = 1
        Me.Stop()
        Return
      End If

      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "InternalRestartOfServiceComponents: stopping network components")
      ' Only the physical layer is stopped and started again, not the whole hub.
      _hub.Stop(Hub.Layers.Physical)

      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "InternalRestartOfServiceComponents: restarting network components")
      _hub.Start(Hub.Layers.Physical)

      ' Rearms for another full period; healthy pulses keep postponing it as before.
      _internalActionTimer.Change(_msecsBeforeInternalRestart, Timeout.Infinite)

      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "InternalRestartOfServiceComponents complete")
    Catch ex As Exception
      Log(ex, "InternalRestartOfServiceComponents")
    End Try
  End Sub

  Protected Overrides Sub OnStart(ByVal args() As String)
    ' With AutoLog off, start and stop are reported only through the trace sources.
    AutoLog = False
    Try
      ' The listeners of the config file apply to the TraceSource as it is created.
      _myTraceSource = New Diagnostics.TraceSource(Me.GetType().Namespace)
      Traces.finishSetupOfSharedListeners(_myTraceSource.Listeners)

      ' Fetch throws if the section is absent, which falls into the Catch below and fails the
      ' start.
      Dim deltaTime = Configuration.SettingsSection.Fetch.AdditionalTimeWhenStarting
      If deltaTime.TotalMilliseconds > 0 Then
        ' For example, 00:01:30 requests 90000 ms.
        ' Under Mono (mono-service) there is no SCM to ask and RequestAdditionalTime throws NotImplementedException.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then RequestAdditionalTime(CInt(deltaTime.TotalMilliseconds))
        _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "Extra time ({0}ms) requested from SCM", deltaTime.TotalMilliseconds)
      End If

      ' Components start in the timer callback 25 ms later, letting OnStart return promptly.
      _internalActionTimer = New Threading.Timer(AddressOf InternalStartOfServiceComponents, Me, 25, Timeout.Infinite)
    Catch ex As Exception
      Log(ex, "OnStart")
      Throw
    End Try
  End Sub

  Protected Overrides Sub OnStop()
    StopComponents()
  End Sub

  Protected Overrides Function OnPowerEvent(ByVal powerStatus As PowerBroadcastStatus) As Boolean
    Return MyBase.OnPowerEvent(powerStatus)
  End Function

  Protected Overrides Sub OnSessionChange(ByVal changeDescription As SessionChangeDescription)
    MyBase.OnSessionChange(changeDescription)
  End Sub

  Protected Overrides Sub OnShutdown()
    ' Stop runs OnStop, so shutdown follows the same StopComponents path.
    Me.Stop()
  End Sub

  ''' <summary>
  ''' Only a healthy pulse resets the watchdog countdown; an unhealthy one leaves it running, so the
  ''' physical layer is restarted when it expires.
  ''' </summary>
  Private Sub OnPulse(ByVal sender As Object, ByVal e As PulseEventArgs)
    Try
      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "OnPulse")
      Dim allIsGood = e.Healthy

      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "OnPulse.  allIsGood={0}", allIsGood)
      If allIsGood Then
        _internalActionTimer.Change(_msecsBeforeInternalRestart, Timeout.Infinite)
      Else
        'don't do anything.
      End If
      _myTraceSource.TraceEvent(Diagnostics.TraceEventType.Verbose, 0, "OnPulse complete")
    Catch ex As Exception
      Log(ex, "OnPulse")
    End Try
  End Sub

End Class
