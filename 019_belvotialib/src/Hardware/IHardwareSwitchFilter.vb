' Takes each switch position change through one method and reports presses through an event.
Namespace Hardware
Public Interface IHardwareSwitchFilter

  Sub PositionHasChanged(
    ByVal position As IHardwareSwitch.Positions
  )

  Event PressDetected(ByVal sender As Object, ByVal e As EventArgs)

End Interface
End Namespace
