' Exposes an optional start-up delay read from a custom configuration section named by
' SectionName, plus a shared accessor that loads the section and fails loudly when it is absent.
Imports System.Configuration

Namespace Configuration
    Public Class SettingsSection
        Inherits ConfigurationSection

        Private Const SectionName As String = "settingsSection"

        <ConfigurationProperty("AdditionalTimeWhenStarting", IsRequired:=False, DefaultValue:="00:00:00")>
        Public ReadOnly Property AdditionalTimeWhenStarting() As TimeSpan
            Get
                Dim time = Me("AdditionalTimeWhenStarting")
                ' A missing or null value becomes TimeSpan.Zero, which OnStart treats as no extra
                ' time to request.
                Return If(time Is Nothing, TimeSpan.Zero, CType(time, TimeSpan))
            End Get
        End Property

        Public Shared Function Fetch() As SettingsSection
            Dim current = CType(ConfigurationManager.GetSection(SectionName), SettingsSection)
            ' Throwing here lands in OnStart's Catch, which logs and rethrows, so the service
            ' fails to start.
            If current Is Nothing Then
                Throw New Exception(String.Format("A section is missing from config.  The expected section should be named: {0}", SectionName))
            End If
            Return current
        End Function

    End Class
End Namespace
