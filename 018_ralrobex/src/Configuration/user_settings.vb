Imports System.IO
Imports System.Xml.XPath
Imports evtera.lib
Imports evtera.lib.Configuration

Namespace Configuration

	''' <summary>
	'''   This user's preferences for the panic button: how it appears and how transparent it is
	'''   out of focus.
	''' </summary>
	Public Class user_settings

		Inherits abstract_settings_file

		Private Shared _instance As user_settings = Nothing

		Public Const DEFAULT_UIMODE As Misc.UIModes = Misc.UIModes.DesktopAndSysTray
		Public Const DEFAULT_TRANSPARENCY As Integer = 100

		Public Property UIMode As Misc.UIModes = DEFAULT_UIMODE

		''' <summary>
		''' Opacity in percent (30 to 100) while the button is out of focus.
		''' </summary>
		Public Property Transparency As Integer = DEFAULT_TRANSPARENCY

		Public Overrides Function FullPath() As String
			Return Path.Combine(MyFolders.UserApplicationData(), "ralrobex.xml")
		End Function

		Public Shared Function Fetch() As user_settings
			If _instance Is Nothing Then
				_instance = New user_settings

				If _instance.Exists() Then
					_instance.Load()
				End If
			End If

			Return _instance
		End Function

		Protected Overrides Sub Load(ByVal nav As XPathNavigator)
			UIMode = FetchEnum(nav, "ui_mode", GetType(Misc.UIModes), DEFAULT_UIMODE, True)
			Transparency = FetchInt(nav, "transparency", DEFAULT_TRANSPARENCY)
		End Sub

		Protected Overrides Sub Persist(ByVal nav As XPathNavigator)
			Put(nav, "ui_mode", UIMode)
			Put(nav, "transparency", CStr(Transparency))
		End Sub

		Public Sub New()
			MyBase.New(Options.verifyXMLForProperSyntax)
		End Sub
	End Class

End Namespace
