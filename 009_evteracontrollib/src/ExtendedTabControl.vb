''' <summary>
''' Plain Control subclass, separate from the TabControl-based ExtendedTabControl in the nested
''' namespace.
''' </summary>
Friend Class ExtendedTabControl

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
