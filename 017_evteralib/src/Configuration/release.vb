' Describes one downloadable release: where it comes from, its version and a hash of its content,
' read from and written to an XML element through the inherited Fetch and Put helpers. Load turns
' any version text that cannot be parsed into a SettingFormatException naming the "version"
' setting, so callers see one exception type for a bad version.
Option Strict On
Option Explicit On
Option Infer On

Imports System.IO
Imports System.Xml.XPath

Namespace Configuration

    Public Class release
        Inherits abstract_settings
        Implements IPersistableSettings

        Private _source As System.Uri
        Public Property Source() As System.Uri
            Get
                Return _source
            End Get
            Set(ByVal value As System.Uri)
                _source = value
            End Set
        End Property

        ''' <summary>
        ''' Takes the last segment of the URI path and ignores any query string, e.g. path
        ''' /dl/evtera-setup.msi gives "evtera-setup.msi". A relative Source is read from its original
        ''' string instead, because AbsolutePath is not available on a relative Uri.
        ''' </summary>
        Public ReadOnly Property Filename() As String
            Get
                If Source Is Nothing Then
                    Return Nothing
                ElseIf Not _source.IsAbsoluteUri Then
                    ' For example, a relative source "files/setup.msi#top" splits at '#', keeps
                    ' "files/setup.msi" and gives "setup.msi".
                    Return Path.GetFileName(_source.OriginalString.Split("?"c, "#"c)(0))
                Else
                    Return Path.GetFileName(_source.AbsolutePath)
                End If
            End Get
        End Property

        Private _version As System.Version
        Public Property Version() As System.Version
            Get
                Return _version
            End Get
            Set(ByVal value As System.Version)
                _version = value
            End Set
        End Property

        Private _hash As Byte()
        Public Property Hash() As Byte()
            Get
                Return _hash
            End Get
            Set(ByVal value As Byte())
                _hash = value
            End Set
        End Property

        Public Sub Load(ByVal nav As XPathNavigator) Implements IPersistableSettings.Load
            If nav Is Nothing Then
                Throw New System.ArgumentNullException("nav")
            End If

            ' RelativeOrAbsolute accepts both full URLs and relative paths, which is why Filename
            ' handles both forms.
            _source = FetchURI(nav, "source", UriKind.RelativeOrAbsolute)

            'Try to load the version
            Try
                _version = New System.Version(FetchString(nav, "version"))
            Catch ex As ArgumentException
                ' The text is fetched again so the exception reports what was stored rather than
                ' the parser's message.
                Throw New SettingFormatException(Me, "version", FetchString(nav, "version"))
            Catch ex As FormatException
                Throw New SettingFormatException(Me, "version", FetchString(nav, "version"))
            Catch ex As OverflowException
                Throw New SettingFormatException(Me, "version", FetchString(nav, "version"))
            End Try

            _hash = FetchBytes(nav, "hash")
        End Sub

        Public Sub Persist(ByVal nav As XPathNavigator) Implements IPersistableSettings.Persist
            If nav Is Nothing Then
                Throw New System.ArgumentNullException("nav")
            End If

            Put(nav, "source", _source)
            Put(nav, "version", _version.ToString)
            Put(nav, "hash", _hash)
        End Sub

    End Class

End Namespace
