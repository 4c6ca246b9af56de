Imports System.IO
Imports Microsoft.SqlServer.Types

Namespace ISM.Message
''' <summary>A position in an ISM payload: its WKT text, empty for SqlGeography.Null.</summary>
Public Class SQLGeographyAsBinary
    Public Shared Function Read(reader As BinaryReader) As SqlGeography
        Dim wkt As String = reader.ReadString
        Return If(wkt.Length = 0, SqlGeography.Null, SqlGeography.Parse(wkt))
    End Function

    Public Shared Sub Write(position As SqlGeography, writer As BinaryWriter)
        writer.Write(If(position Is Nothing OrElse position.IsNull, String.Empty, position.ToString))
    End Sub
End Class
End Namespace
