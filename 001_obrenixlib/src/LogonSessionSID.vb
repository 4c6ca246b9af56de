' Finds the logon-session SID of the current Windows identity by reading its token's group list
' and picking the first group whose attributes carry every bit of SE_GROUP_LOGON_ID. After the
' first success the result is kept in a shared field and returned directly. A failed lookup or no
' matching group leaves that field Nothing, so the next call retries.
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports obrenix.lib.WinAPI

Public Class LogonSessionSID

    Const SE_GROUP_LOGON_ID As Int32 = &HC0000000

    Private Shared _cached As SecurityIdentifier

    Public Shared Function Current() As SecurityIdentifier

        If _cached Is Nothing Then
            Using identity As WindowsIdentity = WindowsIdentity.GetCurrent

            'Determine required size of the output structure
            Dim ReturnLength As Int32 = 0
            ' Called with a null buffer only to learn the needed size in ReturnLength; its Boolean
            ' result is not checked.
            Dim status As Boolean = GetTokenInformation(identity.Token, _
                            TOKEN_INFORMATION_CLASS.TokenGroups, _
                            IntPtr.Zero, _
                            ReturnLength, _
                            ReturnLength)


            'Allocate enough memory for the output structure
            Dim pUnsafeTokenInfo As IntPtr = Marshal.AllocHGlobal(ReturnLength)
            Try
                'Get our group membership
                status = GetTokenInformation(identity.Token, _
                                TOKEN_INFORMATION_CLASS.TokenGroups, _
                                pUnsafeTokenInfo, _
                                ReturnLength, _
                                ReturnLength)

                'Bail out if this failed
                If status = False Then
                    ' Returning here still runs the Finally that frees the buffer, and it still
                    ' disposes the identity.
                    Return Nothing
                End If

                'Iterate through the groups

                Dim pTokenGroups As TOKEN_GROUPS = CType(Marshal.PtrToStructure(pUnsafeTokenInfo, GetType(TOKEN_GROUPS)), _
                                                    TOKEN_GROUPS)

                Dim sizeOfAttributeGroup As Integer = Marshal.SizeOf(GetType(SID_AND_ATTRIBUTES))

                Dim i As Int32
                For i = 0 To pTokenGroups.GroupCount - 1
                    ' Entries are read at base + IntPtr.Size + i * entry size, treating GroupCount
                    ' as one pointer-sized slot; with 8-byte pointers and a 16-byte entry, entry 2
                    ' sits at offset 8 + 32 = 40.
                    Dim attribsAndSid As SID_AND_ATTRIBUTES = CType(Marshal.PtrToStructure( _
                                                                            New IntPtr(pUnsafeTokenInfo.ToInt64() + (i * sizeOfAttributeGroup) + IntPtr.Size), _
                                                                            GetType(SID_AND_ATTRIBUTES)), SID_AND_ATTRIBUTES)


                    ' All bits of the mask must be set, not just one of them.
                    If (attribsAndSid.Attributes And SE_GROUP_LOGON_ID) = SE_GROUP_LOGON_ID Then
                        _cached = New SecurityIdentifier(attribsAndSid.Sid)
                        Exit For
                    End If
                Next i
            Finally
                Marshal.FreeHGlobal(pUnsafeTokenInfo)
            End Try
            End Using
        End If

        Return _cached

    End Function
End Class
