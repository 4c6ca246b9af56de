Imports System.DirectoryServices
Imports System.Security.Principal

Public Class ComputerSID

	Private Shared _cached As SecurityIdentifier

	''' <summary>
	''' Caches the objectSID of the first child of the local computer entry. With no children,
	''' Nothing is returned and the lookup repeats next call.
	''' </summary>
	Public Shared Function Fetch() As SecurityIdentifier
		If _cached Is Nothing Then
			Dim de As DirectoryEntry = New DirectoryEntry(String.Format("WinNT://{0},Computer", Environment.MachineName))

			For Each child As DirectoryEntry In de.Children
				Dim val As Byte() = CType(child.InvokeGet("objectSID"), Byte())
				_cached = New SecurityIdentifier(val, 0)
				Exit For
			Next
		End If

		Return _cached
	End Function

End Class
