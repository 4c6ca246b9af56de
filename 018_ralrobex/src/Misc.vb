Public Class Misc

	''' <summary>
	''' Where the panic button shows; the names are the Tags of the Appearance menu items.
	''' </summary>
	Public Enum UIModes
		DesktopAndSysTray
		SysTrayOnly
	End Enum

End Class
