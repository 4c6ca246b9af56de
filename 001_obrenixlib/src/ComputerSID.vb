Imports System.DirectoryServices
Imports System.Security.Principal

Public Class ComputerSID

	Private Shared _cached As SecurityIdentifier

	''' <summary>
	''' Caches the account domain of the first child's objectSID, which is the computer's own SID
	''' that local account SIDs extend with a relative id. With no children,
	''' Nothing is returned and the lookup repeats next call. Off Windows there is no ADSI WinNT://
	''' provider and no Windows computer SID, so Nothing is returned.
	''' </summary>
	Public Shared Function Fetch() As SecurityIdentifier
		If _cached Is Nothing AndAlso Environment.OSVersion.Platform = PlatformID.Win32NT Then
			Using de As DirectoryEntry = New DirectoryEntry(String.Format("WinNT://{0},Computer", Environment.MachineName))

				For Each child As DirectoryEntry In de.Children
					Try
						Dim val As Byte() = CType(child.InvokeGet("objectSID"), Byte())
						_cached = New SecurityIdentifier(val, 0).AccountDomainSid
					Finally
						child.Dispose()
					End Try
					Exit For
				Next
			End Using
		End If

		Return _cached
	End Function

End Class
