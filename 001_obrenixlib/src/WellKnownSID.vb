Imports System.Security.Principal

''' <summary>
''' Security identifiers that are the same on every Windows machine.
''' </summary>
Public Class WellKnownSID

    ''' <summary>BUILTIN\Users (S-1-5-32-545).</summary>
    Public Shared ReadOnly Property Users As SecurityIdentifier = New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing)

    ''' <summary>Nobody, the null SID (S-1-0-0).</summary>
    Public Shared ReadOnly Property Nobody As SecurityIdentifier = New SecurityIdentifier(WellKnownSidType.NullSid, Nothing)

End Class
