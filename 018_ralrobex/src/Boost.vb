''' <summary>
''' Declared WithEvents in MainForm (_cadenceBoost) and used nowhere in the program: a type with no
''' members.
''' </summary>
Friend Class Boost
End Class
