''' <summary>
''' Class provides support for upgrading old versions of the station settings to the latest version
''' </summary>
Class station_settings_upgrade_14178
    Const ClassNameForLog As String = "station_settings_upgrade_14178"
    ''' <summary>
    ''' The path to the XML file containing the station settings
    ''' </summary>
    Shared Function PathToFile() As String
        Return IO.Path.Combine([lib].MyFolders.ApplicationData(), "station.xml")
    End Function
    ''' <summary>
    ''' Transforms the given settings to the latest version as of June 2009
    ''' </summary>
    ''' <returns>null if the settings are empty or cannot be read, else the settings (unchanged or upgraded)</returns>
    Private Shared Function DoUpgrade(ByVal settings As String) As String
        If String.IsNullOrEmpty(settings) Then
            Return Nothing
        End If
        Dim changed As Boolean = False
        Dim doc As New Xml.XmlDocument
        ' With no resolver, loading never fetches external DTDs or entities the file refers to.
        doc.XmlResolver = Nothing
        Try
            doc.LoadXml(settings)
        Catch ex As Xml.XmlException
            ' Unparsable XML yields Nothing, which Upgrade treats as nothing to do, so the file is
            ' left untouched.
            Return Nothing
        End Try
        'if any changes are made to the navigator, so will the underlying doc
        Dim navDoc As Xml.XPath.XPathNavigator = doc.CreateNavigator
        'modify the MINIMUM required to get the station to work
        'modify anything else required to put the station_settings into a state resembling the default settings
        ''do any migrations on existing content
        Dim existing_switch_iterator As Xml.XPath.XPathNodeIterator = _
            navDoc.Select("station_settings/hardware_switch_list/hardware_switch")
        For Each existing_switch_node As Xml.XPath.XPathNavigator In existing_switch_iterator
            Dim port_name_Node As Xml.XPath.XPathNavigator = _
                    existing_switch_node.SelectSingleNode("port_name")
            If port_name_Node Is Nothing Then
                'no action
            Else
                'make the required changes
                Using w As Xml.XmlWriter = existing_switch_node.PrependChild
                    ' PrependChild inserts before existing children, so port_name "COM3" becomes
                    ' switch_type RS232 followed by a parameter with k=port and v=COM3.
                    w.WriteElementString("switch_type", "RS232")
                    w.WriteStartElement("hardware_switch_connection_parameter_list")
                    w.WriteStartElement("hardware_switch_connection_parameter")
                    w.WriteElementString("k", "port")
                    w.WriteElementString("v", port_name_Node.Value)
                    w.WriteEndElement()
                    w.WriteEndElement()
                End Using
                ' Delete only after the writer is closed; its value has already been copied into
                ' the new parameter.
                port_name_Node.DeleteSelf()
                'remove port_name from re-based XML after finished
                changed = True
            End If
        Next
        Dim HardwareSwitchListNode As Xml.XPath.XPathNavigator = _
            navDoc.SelectSingleNode("station_settings/hardware_switch_list")
        If HardwareSwitchListNode Is Nothing Then
            ' Without a switch list the loop above matched nothing, so there are no edits to keep.
            Return Nothing
        End If
        'find out whether there are the required nodes, and add them if not
        Dim BigGreenButtonNode As Xml.XPath.XPathNavigator = _
            HardwareSwitchListNode.SelectSingleNode("hardware_switch[switch_type='BigGreenButton']")
        If BigGreenButtonNode Is Nothing Then
            Using w As Xml.XmlWriter = HardwareSwitchListNode.AppendChild
                w.WriteStartElement("hardware_switch")
                w.WriteElementString("switch_type", "BigGreenButton")
                w.WriteStartElement("hardware_switch_connection_parameter_list")
                w.WriteEndElement()
                w.WriteElementString("location_name", "SHADOWSCONSOLE") 'most stations are shadows console
                w.WriteEndElement()
            End Using
            changed = True
        End If
        ' Returning the original text rather than OuterXml lets Upgrade's equality check skip
        ' rewriting the file, since OuterXml can differ in formatting even when nothing was
        ' edited.
        If Not changed Then
            Return settings
        End If
        Return doc.OuterXml
    End Function
    ''' <summary>
    ''' upgrades the settings file to the most current version
    ''' (If no exception is thrown)
    ''' </summary>
    Public Shared Sub Upgrade()
        ' Declared outside the Try so the Catch can log the file contents; it is still Nothing if
        ' reading failed.
        Dim existing As String
        Dim log As New [lib].InstallationLog([lib].Constants.PathToInstallationLog)
        log.WriteLine(String.Format("{0}.Upgrade: Begins ...", ClassNameForLog))
        Try
            If Not IO.File.Exists(PathToFile()) Then
                log.WriteLine(String.Format("{0}.Upgrade: File not found so nothing to do!", ClassNameForLog))
                Exit Sub
            End If
            existing = IO.File.ReadAllText(PathToFile)
            Dim newSettings As String = DoUpgrade(existing)
            If String.IsNullOrEmpty(newSettings) Then
                log.WriteLine(String.Format("{0}.Upgrade: DoUpgrade returned null", ClassNameForLog))
                Exit Sub
            End If
            If newSettings = existing Then
                log.WriteLine(String.Format("{0}.Upgrade: DoUpgrade returned unchanged settings", ClassNameForLog))
                Exit Sub
            End If
            IO.File.WriteAllText(PathToFile, newSettings)
            log.WriteLine(String.Format("{0}.Upgrade: DoUpgrade saved enhanced settings", ClassNameForLog))
        Catch ex As Exception
            log.WriteLine(String.Format("{0}.Upgrade: Exception: {1}", ClassNameForLog, ex))
            If Not String.IsNullOrEmpty(existing) Then
                log.WriteLine(String.Format("{0}.Upgrade: existingSettings={1}", ClassNameForLog, existing))
            End If
            Throw
        End Try
    End Sub
End Class
