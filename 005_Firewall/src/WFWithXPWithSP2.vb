' Manages program exceptions through the older Windows Firewall manager COM object, which the
' constructor creates and holds in _mgr. Exceptions are authorized-application entries in the
' current profile, keyed by executable path, so adding and removing both look entries up by file
' name rather than by rule name. Both refuse to act when the current profile does not allow
' exceptions.
Imports NetFwTypeLib

Class WFWithXPWithSP2
    Implements IFirewall

    ' Windows Firewall with XP with SP2
    Private _mgr As INetFwMgr

    ''' <summary>
    ''' Scans the current profile's authorized applications one by one and compares image paths
    ''' case-insensitively, so "C:\App\a.exe" matches "c:\app\A.EXE". Other profiles are not
    ''' searched.
    ''' </summary>
    Private Function HasAuthorisation(ByVal filename As String) As Boolean
        For Each app As INetFwAuthorizedApplication In _mgr.LocalPolicy.CurrentProfile.AuthorizedApplications
            If String.Compare(app.ProcessImageFileName, filename, True) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub New()
        Dim mgrType As Type = ProgIds.GetTypeFromProgID("HNetCfg.FwMgr", False)

        If mgrType Is Nothing Then
            Throw New InvalidOperationException("Not installed")
        End If

        _mgr = CType(Activator.CreateInstance(mgrType), INetFwMgr)
    End Sub

    Public Sub AddException(ByVal ruleName As String, ByVal forFileName As String, ByVal ruleDescription As String, ByVal ruleGroupName As String) Implements IFirewall.AddException
        If String.IsNullOrEmpty(ruleName) Then Throw New ArgumentNullException("ruleName")
        If String.IsNullOrEmpty(forFileName) Then Throw New ArgumentNullException("forFileName")
        If forFileName.IndexOfAny(System.IO.Path.GetInvalidPathChars()) >= 0 Then Throw New ArgumentException("Cannot contain invalid path characters", "forFileName")
        If Not System.IO.Path.IsPathRooted(forFileName) Then Throw New ArgumentException("Absolute path required", "forFileName")
        If Not System.IO.File.Exists(forFileName) Then Throw New System.IO.FileNotFoundException("File does not exist", forFileName)

        ' This is checked before the lookup, so it throws even when the file is already
        ' authorized.
        If _mgr.LocalPolicy.CurrentProfile.ExceptionsNotAllowed Then
            Throw New InvalidOperationException("Application exemptions are not allowed")
        End If

        ' An existing authorization for the same path makes the call a no-op, and ruleName is then
        ' ignored. ruleDescription and ruleGroupName are never used by this backend.
        If Not HasAuthorisation(forFileName) Then
            Dim typeApp As Type = ProgIds.GetTypeFromProgID("HNetCfg.FwAuthorizedApplication", False)

            Dim app As INetFwAuthorizedApplication = Nothing

            If typeApp IsNot Nothing Then
                Try
                    app = CType(Activator.CreateInstance(typeApp), INetFwAuthorizedApplication)
                Catch ex As MissingMethodException
                End Try
            End If

            ' An unregistered ProgID and a swallowed MissingMethodException both end here as a
            ' TypeLoadException.
            If app Is Nothing Then
                Throw New TypeLoadException("Could not grant authorization: can't create INetFwAuthorizedApplication instance.")
            End If

            app.Name = ruleName
            app.ProcessImageFileName = forFileName

            ' The entry is added to the current profile only, named by ruleName.
            _mgr.LocalPolicy.CurrentProfile.AuthorizedApplications.Add(app)
        Else
            Return
        End If
    End Sub

    Public ReadOnly Property IsEnabled() As Boolean Implements IFirewall.IsEnabled
        Get
            ' A missing policy or profile reads as disabled instead of throwing.
            If _mgr.LocalPolicy Is Nothing OrElse _mgr.LocalPolicy.CurrentProfile Is Nothing Then
                Return False
            End If
            Return _mgr.LocalPolicy.CurrentProfile.FirewallEnabled
        End Get
    End Property

    ''' <summary>
    ''' ruleName is not used; removal is keyed on the executable path.
    ''' </summary>
    Public Sub RemoveException(ByVal ruleName As String, ByVal forFileName As String) Implements IFirewall.RemoveException
        If String.IsNullOrEmpty(forFileName) Then Throw New ArgumentNullException("forFileName")
        If forFileName.IndexOfAny(System.IO.Path.GetInvalidPathChars()) >= 0 Then Throw New ArgumentException("Cannot contain invalid path characters", "forFileName")
        If Not System.IO.Path.IsPathRooted(forFileName) Then Throw New ArgumentException("Absolute path required", "forFileName")
        If Not System.IO.File.Exists(forFileName) Then Throw New System.IO.FileNotFoundException("File does not exist", forFileName)

        If _mgr.LocalPolicy.CurrentProfile.ExceptionsNotAllowed Then
            Throw New InvalidOperationException("Application exemptions are not allowed")
        End If

        If HasAuthorisation(forFileName) Then
            ' The entry is removed from the current profile by its image path.
            _mgr.LocalPolicy.CurrentProfile.AuthorizedApplications.Remove(forFileName)
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Unlike the advanced-security check, this creates a manager instance and reads its policy and
    ''' current profile. A missing ProgID, a Nothing policy or profile, or any exception reports not
    ''' installed.
    ''' </summary>
    Public Shared Function IsInstalled() As Boolean
        Dim mgrType As Type = ProgIds.GetTypeFromProgID("HNetCfg.FwMgr", False)

        If mgrType Is Nothing Then
            Return False
        End If

        ' transitivity check for SP2 being present
        Try
            Dim mgr As INetFwMgr = CType(Activator.CreateInstance(mgrType), INetFwMgr)
            If mgr.LocalPolicy Is Nothing Then
                Return False
            End If

            If mgr.LocalPolicy.CurrentProfile Is Nothing Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function
End Class
