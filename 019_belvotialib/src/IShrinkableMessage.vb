''' <summary>
''' Lets a message return a smaller IInterStationMessage for a required saving and optional
''' encoding.
''' </summary>
Public Interface IShrinkableMessage

  Function Shrink(savingNeeded As Integer, Optional encoding As Text.Encoding = Nothing) As ISM.IInterStationMessage
  ReadOnly Property HasBeenShrunken() As Boolean

End Interface
