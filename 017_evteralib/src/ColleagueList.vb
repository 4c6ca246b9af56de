Imports System.IO
Imports System.Xml

''' <summary>
''' The colleagues signed in across the site. As XML it is one &lt;colleague_list&gt; element
''' holding an &lt;entry&gt; per colleague, written on a single line so that it travels as one IPM
''' field.
''' </summary>
Public Class ColleagueList
    Inherits List(Of ColleagueListEntry)

    Public Function ToXML() As String
        Dim settings As New XmlWriterSettings With {.OmitXmlDeclaration = True, .Indent = False}
        Using sw As New StringWriter(Globalization.CultureInfo.InvariantCulture)
            Using writer = XmlWriter.Create(sw, settings)
                writer.WriteStartElement("colleague_list")
                For Each entry In Me
                    writer.WriteStartElement("entry")
                    entry.ToXML(writer)
                    writer.WriteEndElement()
                Next
                writer.WriteEndElement()
            End Using
            Return sw.ToString()
        End Using
    End Function

    Public Shared Function FromXML(xml As String) As ColleagueList
        If String.IsNullOrEmpty(xml) Then Throw New ArgumentNullException(NameOf(xml))
        Dim doc As New XmlDocument
        doc.LoadXml(xml)
        Dim result As New ColleagueList
        For Each node As XmlNode In doc.DocumentElement.SelectNodes("entry")
            result.Add(ColleagueListEntry.FromXML(node))
        Next
        Return result
    End Function
End Class
