Imports System.IO
Imports System.Xml.XPath
Imports evtera.lib
Imports evtera.lib.Configuration

Namespace Configuration

	''' <summary>
	'''   What an administrator allows every user of this computer to do with the panic button.
	''' </summary>
	Public Class all_users_settings

		Inherits abstract_settings_file

		''' <summary>
		''' Created by the first Fetch; later calls return the same object without reading the file
		''' again.
		''' </summary>
		Private Shared _instance As all_users_settings = Nothing

		''' <summary>
		''' Both defaults are True and FetchBoolean falls back to True, so a missing file or a
		''' missing element allows closing and the context menu.
		''' </summary>
		Public Property AllowUsersToClose As Boolean = True
		Public Property AllowContextMenu As Boolean = True

		Public Overrides Function FullPath() As String
			Return Path.Combine(MyFolders.ApplicationData(), "ralrobex.xml")
		End Function

		Public Shared Function Fetch() As all_users_settings
			If _instance Is Nothing Then
				_instance = New all_users_settings

				' Without a file, the instance keeps its property defaults.
				If _instance.Exists() Then
					_instance.Load()
				End If
			End If

			Return _instance
		End Function

		Protected Overrides Sub Load(ByVal nav As XPathNavigator)
			AllowUsersToClose = FetchBoolean(nav, "allow_users_to_close", True)
			AllowContextMenu = FetchBoolean(nav, "allow_context_menu", True)
		End Sub

		Protected Overrides Sub Persist(ByVal nav As XPathNavigator)
			' CStr writes the Boolean as "True" or "False".
			Put(nav, "allow_users_to_close", CStr(AllowUsersToClose))
			Put(nav, "allow_context_menu", CStr(AllowContextMenu))
		End Sub

		Public Sub New()
			MyBase.New(Options.verifyXMLForProperSyntax)
		End Sub
	End Class

End Namespace
