' Holds settings in an XML file at FullPath, where the root element must be named after the
' concrete class. Load reads that element and hands a navigator positioned on it to the subclass's
' Load(nav), then runs PostLoadValidation. Persist reopens the existing file, or starts a new root
' element, so the subclass's Persist(nav) can write its values into it. The result is written back
' as text. When the verifyXMLForProperSyntax option is set, the text is re-parsed before writing,
' and building it is retried up to three times in total. FileContents and ToXML give raw access to
' the same file without the Load/Persist hooks.
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Xml
Imports System.Xml.XPath

Namespace Configuration

    Public MustInherit Class abstract_settings_file
        Inherits abstract_settings

        ''' <summary>
        ''' Every file operation here (Exists, LastWriteTime, Load, Persist, FileContents, ToXML)
        ''' goes through this path.
        ''' </summary>
        Public MustOverride Function FullPath() As String

        <Flags>
        Protected Enum Options
            None = 0
            verifyXMLForProperSyntax = 1
        End Enum

        Public Function Exists() As Boolean
            Return File.Exists(FullPath)
        End Function

        Public Const MIN_LAST_WRITE_TIME As Date = #01/01/1980#
        ''' <summary>
        ''' Attempting to set the last write time to &lt; MIN_LAST_WRITE_TIME will actually set the
        ''' time to MIN_LAST_WRITE_TIME: this enforces a floor on last written time values
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LastWriteTime As DateTime
            Get
                ' A missing file reports DateTime.MinValue, so OlderThan is true for any later
                ' date and NewerThan is false for every date.
                If Not Exists() Then
                    Return DateTime.MinValue
                Else
                    Return File.GetLastWriteTime(FullPath)
                End If
            End Get
            Set(value As DateTime)
                If value < MIN_LAST_WRITE_TIME Then
                    value = MIN_LAST_WRITE_TIME
                End If
                File.SetLastWriteTime(FullPath, value)
            End Set
        End Property

        Public Function OlderThan(other As DateTime) As Boolean
            Return other > LastWriteTime
        End Function

        Public Function NewerThan(other As DateTime) As Boolean
            Return LastWriteTime > other
        End Function

        ''' <summary>
        ''' Subclasses receive a navigator already on the element named after their type, both when
        ''' loading and when persisting.
        ''' </summary>
        Protected MustOverride Sub Load(nav As XPathNavigator)
        Protected MustOverride Sub Persist(nav As XPathNavigator)
        ''' <summary>
        ''' Runs after Load(nav) in both public Load overloads; the default does nothing.
        ''' </summary>
        Protected Overridable Sub PostLoadValidation()
        End Sub

        Public Sub Load(rdr As TextReader)
            If rdr Is Nothing Then Throw New ArgumentNullException("rdr")

            Dim navRoot = New XPathDocument(rdr).CreateNavigator

            ' Selected from the document root, so the root element must be exactly the class name,
            ' e.g. <global_settings>, or the exception below is thrown.
            Dim nav = navRoot.SelectSingleNode(Me.GetType.Name)
            If nav Is Nothing Then Throw New Exception(String.Format("<{0}> element missing", Me.GetType.Name))
            Load(nav)
            PostLoadValidation()
        End Sub

        Public Sub Load()
            ' Parses straight from FullPath, so the file must exist; Fetch in global_settings
            ' checks Exists before calling this.
            Dim navRoot = New XPathDocument(FullPath).CreateNavigator

            Dim nav = navRoot.SelectSingleNode(Me.GetType.Name)
            If nav Is Nothing Then Throw New Exception(String.Format("<{0}> element missing", Me.GetType.Name))
            Load(nav)
            PostLoadValidation()
        End Sub

        Public Sub Persist()
            If (_options And Options.verifyXMLForProperSyntax) > 0 Then
                ' MAX_ATTEMPTS_TO_PERSIST_XML - 1 = 2 retries, giving at most 3 attempts in all.
                Persist(MAX_ATTEMPTS_TO_PERSIST_XML - 1)    ' allow a number of attempts
            Else
                Persist(0)                              ' just one attempt required
            End If
        End Sub

        Const MAX_ATTEMPTS_TO_PERSIST_XML As Integer = 3

        Private Sub Persist(retriesRemaining As Integer)
            If retriesRemaining < 0 Then
                Throw New ArgumentException("Value < 0", "retriesRemaining")
            End If

            ' Starting from the existing file keeps any elements that Persist(nav) does not touch.
            Dim doc = New XmlDocument
            If Exists() Then
                doc.Load(FullPath)
            Else
                ' With no file yet, a bare root element named after the class is created, matching
                ' what Load selects.
                doc.AppendChild(doc.CreateElement(Me.GetType.Name))
            End If

            Persist(doc.DocumentElement.CreateNavigator)

            Dim documentText = doc.OuterXml

            ' was asked to verify that the XML is properly formed
            ' before persisting
            If (_options And Options.verifyXMLForProperSyntax) > 0 Then

                Dim verifyDoc = New XmlDocument
                Try
                    verifyDoc.LoadXml(documentText)

                    ' ok, properly formed, can safely write
                Catch ex As Exception When retriesRemaining > 0
                    ' XML isn't properly formatted, this is bad news. Try again
                    _myTraceSource.TraceEvent(TraceEventType.Warning, 0, "Problem with the XML I created (will retry): {0}", ex)
                    ' The retry rebuilds the document from disk again; Return stops this call from
                    ' also writing its own unverified text.
                    Persist(retriesRemaining - 1)
                    Return
                Catch ex As Exception
                    _myTraceSource.TraceEvent(TraceEventType.[Error], 0, "Problem creating XML: {0}", ex)
                    ' Once no retries remain, the error is traced and rethrown, and the file on
                    ' disk is left unchanged.
                    Throw
                End Try

            End If

            ' Reached only when verification passed or was not requested.
            File.WriteAllText(FullPath, documentText)
        End Sub

        ''' <summary>
        ''' The trace source is named after the namespace of the runtime type.
        ''' </summary>
        Private _myTraceSource As New TraceSource(Me.GetType.Namespace)

        Public Property FileContents As String
            Get
                ' Returns Nothing for a missing file rather than an empty string.
                If Not Exists() Then Return Nothing
                Using rdr = New StreamReader(FullPath, Encoding.UTF8)
                    Return rdr.ReadToEnd()
                End Using
            End Get
            Set(value As String)
                If value Is Nothing Then
                    Throw New ArgumentNullException("value")
                End If

                ' Overwrites the whole file (append is False) as UTF-8, without checking that the
                ' text is XML.
                Using wtr = New StreamWriter(FullPath, False, Encoding.UTF8)
                    wtr.Write(value)
                End Using
            End Set
        End Property

        ''' <summary>
        ''' Builds the same merged document as Persist, but returns its text without verifying it or
        ''' writing it to disk.
        ''' </summary>
        Public Function ToXML() As String
            Dim doc = New XmlDocument
            If Exists() Then
                doc.Load(FullPath)
            Else
                doc.AppendChild(doc.CreateElement(Me.GetType.Name))
            End If

            Persist(doc.DocumentElement.CreateNavigator)

            Return doc.OuterXml
        End Function

        Private _options As Options

        ''' <summary>
        ''' The options chosen here decide whether Persist verifies and retries.
        ''' </summary>
        Protected Sub New(settingsOptions As Options)
            _options = settingsOptions
        End Sub
    End Class
End Namespace
