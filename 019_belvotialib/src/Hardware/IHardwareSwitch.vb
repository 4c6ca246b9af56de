' Describes a two-position hardware switch that exposes its identity, position and settings, holds
' an IHardwareSwitchFilter, and raises events for position changes, presses and non-operation.
Imports evtera.lib.Misc

Namespace Hardware
Public Interface IHardwareSwitch

  ReadOnly Property Id() As String
  ReadOnly Property Position() As Positions
  Property LocationName() As String
  Property ShadowsConsole() As Boolean

  Property Filter() As IHardwareSwitchFilter
  Property DisabledPeriodBetweenPresses() As TimeSpan
  Property Appearance() As HardwareSwitchAppearances
  Property CustomAlertKey() As String

  Event SwitchPositionChanged(ByVal sender As Object, ByVal e As EventArgs)
  Event SwitchPressed(ByVal sender As Object, ByVal e As EventArgs)
  Event NonOpDetected(ByVal sender As Object, ByVal e As EventArgs)

  ''' <summary>
  ''' Up is 0, the enum default, so an unassigned Positions value reads as Up.
  ''' </summary>
  Enum Positions
    Up = 0
    Down = 1
  End Enum
End Interface
End Namespace
