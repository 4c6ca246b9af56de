' Base for inter-station message types. Each subclass supplies its payload fields through
' GetPayloadParts, and ToString joins them into a pipe-separated line for logs. It also holds the
' header flags, from which Relayed is derived, and a SiteSpecific setting that starts True.
Namespace ISM.Message
Public MustInherit Class AbstractMessage
    Private _siteSpecific As Boolean
    Private _headerFlags As ISM.Options

    ''' <summary>
    ''' ToString casts the result to Object(). If this returns anything else or throws, ToString
    ''' gives an error description instead of the parts, and if it returns Nothing, ToString gives
    ''' the type name alone.
    ''' </summary>
    Public MustOverride Function GetPayloadParts() As Object

    Protected Sub New()
        _siteSpecific = True
    End Sub

    Public Overridable Property SiteSpecific() As Boolean
        Get
            Return _siteSpecific
        End Get
        Set(ByVal value As Boolean)
            _siteSpecific = value
        End Set
    End Property


    ''' <summary>May have a convert from legacy version</summary>
    Protected ReadOnly Property IsLegacy() As Boolean
        Get
            Return False
        End Get
    End Property


    Public Overrides Function ToString() As String
        Dim allParts() As Object
        Try
            allParts = CType(Me.GetPayloadParts, Object())
        Catch ex As Exception
            Return String.Format("{0} ({1}) in {2}.GetPayloadParts", ex.GetType.Name, _
                                 ex.Message, Me.GetType.Name)
        End Try
        Using result As New IO.StringWriter
            result.Write(Me.GetType.Name)
            If Not allParts Is Nothing Then
                For Each part As Object In allParts
                    ' For example, parts {5, Nothing} from a subclass named Hello give
                    ' "Hello|5|[NULL]".
                    result.Write("|")
                    If part Is Nothing Then
                        result.Write("[NULL]")
                    Else
                        result.Write(part)
                    End If
                Next
            End If
            result.Flush()
            Return result.GetStringBuilder.ToString
        End Using
    End Function


    ''' <summary>
    ''' Uses Length and Position, so the reader's stream must support seeking.
    ''' </summary>
    Protected Function bytesRemaining(ByVal reader As IO.BinaryReader) As Long
        Dim BS As IO.Stream = reader.BaseStream
        Return BS.Length - BS.Position
    End Function

    Protected Property HeaderFlags() As ISM.Options
        Get
            Return _headerFlags
        End Get
        Set(ByVal value As ISM.Options)
            _headerFlags = value
        End Set
    End Property

    ''' <summary>Was relayed by StationID in header flags? Read-only</summary>
    ''' <remarks>From ISM v1.1: True if HeaderFlags includes
    '''  RelayedFromSubnet or RelayedFromBridge</remarks>
    Public ReadOnly Property Relayed() As Boolean
        Get
            ' Either relay flag, RelayedFromSubnet (2) or RelayedFromBridge (4), counts; SentBySubnetMaster (1)
            ' on its own gives False.
            Return (Me._headerFlags And (ISM.Options.RelayedFromSubnet Or ISM.Options.RelayedFromBridge)) > 0
        End Get
    End Property

End Class
End Namespace
