''' <summary>
''' Declared WithEvents in MainForm and used nowhere in the program: a type with no members.
''' </summary>
Friend Class UXPSynchronisation
End Class
