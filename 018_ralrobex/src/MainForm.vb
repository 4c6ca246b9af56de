Option Strict On
Option Explicit On

Imports System.IO
Imports System.Net.NetworkInformation
Imports evtera.control.lib
Imports evtera.lib
Imports evtera.lib.IPM
Imports evtera.lib.Configuration.My
Imports evtera.lib.Network
Imports System.Security.Cryptography
Imports obrenix.lib
Imports evtera.lib.LocationSense

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base form is always disposed, even if disposing the
        ' components throws.
        Try
            ' When disposing is False the call comes from the finalizer, so other managed objects
            ' must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents CheckForUpgradesTimer As System.Windows.Forms.Timer
    Friend WithEvents InstallUpgradeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ActivateLicenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshLicenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisplayNotificationsAtStartupTimer As System.Windows.Forms.Timer
    Friend WithEvents FindInExplorerToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ApplicationDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UserDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InstalledPathToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReturnToTopTimer As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents PinMasterToolStripMenuItem As ToolStripMenuItem

    Friend WithEvents SiteSettingsFileWatcher As IO.FileSystemWatcher
    Friend WithEvents CustomAlertsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RefreshSiteConfigurationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VisitMyDotEVTERADotComToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Friend WithEvents ApplicationLogsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UserLogsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AppearanceToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NotificationAreaAndDesktopToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NotificationAreaOnlyToolStripMenuItem As ToolStripMenuItem

    Private Const TransparencyWhenFocussed As Integer = 100
    Private _myTraceSource As System.Diagnostics.TraceSource
    Private _lock As obrenix.lib.ReaderWriterLockExt
    Private _haveFocus As Boolean
    Private _initialWindowPosition As Drawing.Rectangle
    Private _stationId As PhysicalAddress

    ''' <summary>
    ''' WithEvents fields connect their Handles-clause handlers on assignment and disconnect them
    ''' from the previous instance on reassignment. Replace these objects through the field, not a
    ''' local copy.
    ''' </summary>
    Private WithEvents _escalator As Escalator
    Private _localEmergency As Emergency
    Private _remoteEmergencies As EmergencyList
    Private _screensaverHasBeenActivated As Boolean
    Private WithEvents _globalHotkey As evtera.control.lib.Hotkey
    Private WithEvents _hotkeyMonitor As evtera.control.lib.HotKeyMonitor

    Private WithEvents _UXPSynchronisation As UXPSynchronisation
    Private WithEvents _cadenceBoost As Boost
    ''' <summary>
    ''' This timer and the other Threading.Timer fields run their callbacks on thread-pool threads,
    ''' not the UI thread. Any control access from those callbacks has to be marshalled back to the
    ''' form.
    ''' </summary>
    Private ReportUserActivityTimer As Threading.Timer


    Private WithEvents _CrossAppSettings As evtera.lib.Configuration.shared_user_settings
    Private siteSettings As evtera.lib.Configuration.site_settings
    ''' <summary>
    ''' Keeping the timer in a field holds a live reference to it. A Threading.Timer that is only
    ''' referenced locally can be garbage-collected and stop firing.
    ''' </summary>
    Private _phoneHomeTimer As Threading.Timer


    Private WithEvents _locationSensor As SensorArray
    Private WithEvents _locationController As evtera.control.lib.LocationController

    Private _currentlySelectedCustomAlert As evtera.lib.Configuration.custom_alert
    Private _TransparencyWhenOutOfFocus As Integer
    Private _notificationQueue As Generic.Queue(Of NotificationMessage)
    Private _serviceStatus As ServiceStatus
    ''' <summary>
    ''' The Windows.Forms timers declared above raise Tick on the UI thread. These Threading.Timer
    ''' fields do not, so moving work between the two kinds changes which thread it runs on.
    ''' </summary>
    Private _quitAndRestartTimer As Threading.Timer

    Private _IPMClient As IPMClient
    Private _IPMServer As IPMServer
    Private _sessionLocked As Boolean
    Private _stayHidden As Boolean
End Class
