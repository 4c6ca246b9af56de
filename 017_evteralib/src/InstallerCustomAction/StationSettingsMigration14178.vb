' Installer step that upgrades station.xml in the application data folder to a newer switch
' layout. Execute reads the file, passes the text to DoUpgrade and writes the result back only
' when it is non-empty and differs from the input. DoUpgrade rewrites each hardware switch that
' has a port_name into an RS232 switch holding the port as a key/value parameter. It also appends
' a BigGreenButton switch at SHADOWSCONSOLE when none exists. A second run finds no port_name and
' an existing button, so it changes nothing. OnInstall returns 0, or 1603 on any exception.
Imports System.IO
Imports System.Xml

Namespace InstallerCustomAction

' Design goals

' -	Make existing config switch-aware so that existing configs don’t break when dealing with newer station monitor

' -	Add the shadows console switch to the configuration so that existing installations immediately pick up the new console, too

Public Class StationSettingsMigration14178

    Private Shared ReadOnly myTrace As New TraceSource(GetType(StationSettingsMigration14178).FullName)

    Public Sub New()
        'N/A
    End Sub
    Private Shared Function PathToFile() As String
        Return Path.Combine(MyFolders.ApplicationData, "station.xml")
    End Function

    Private Shared Function DoUpgrade(settings As String) As String

        ' Empty or unparsable input gives Nothing, which Execute treats as nothing to write.
        If String.IsNullOrEmpty(settings) Then
            Return Nothing
        End If
        Dim touched As Boolean = False
        Dim doc As New XmlDocument
        Try
            doc.LoadXml(settings)
        Catch ex As XmlException
            Return Nothing
        End Try

        Dim navi As XPath.XPathNavigator = doc.CreateNavigator()
        Dim com_iter As XPath.XPathNodeIterator = navi.Select("station_settings/hardware_switch_list/hardware_switch")

        For Each node As XPath.XPathNavigator In com_iter
            Dim port As XPath.XPathNavigator = node.SelectSingleNode("port_name")
            If (port Is Nothing) Then
                Continue For
            End If
            ' The new elements go first in the switch. For example, a switch holding port_name
            ' COM3 gains switch_type RS232 and a parameter list holding k=port, v=COM3.
            Using writer As XmlWriter = node.PrependChild()
                writer.WriteElementString("switch_type", "RS232")
                writer.WriteStartElement("hardware_switch_connection_parameter_list")
                writer.WriteStartElement("hardware_switch_connection_parameter")
                writer.WriteElementString("k", "port")
                writer.WriteElementString("v", port.Value)
                writer.WriteEndElement()             ' hardware_switch_connection_parameter
                writer.WriteEndElement()             ' hardware_switch_connection_parameter_list
            End Using
            ' The old element is removed only after its value is copied at the writer, and its
            ' absence is what makes later runs skip this switch.
            port.DeleteSelf()
            touched = True

        Next

        Dim hw_switch_list As XPath.XPathNavigator = navi.SelectSingleNode("station_settings/hardware_switch_list")
        ' Without a switch list no switch was rewritten above, so Nothing means nothing is saved.
        If hw_switch_list Is Nothing Then
            Return Nothing
        End If
        ' Matches a switch whose switch_type child text is BigGreenButton, so the console switch
        ' is never added twice.
        Dim vs_element As XPath.XPathNavigator = hw_switch_list.SelectSingleNode("hardware_switch[switch_type='BigGreenButton']")
        If vs_element Is Nothing Then
            Using writer As XmlWriter = hw_switch_list.AppendChild()
                writer.WriteStartElement("hardware_switch")
                writer.WriteElementString("switch_type", "BigGreenButton")
                writer.WriteStartElement("hardware_switch_connection_parameter_list")
                ' The console switch has no connection parameters, so an empty list is written.
                writer.WriteEndElement()
                writer.WriteElementString("location_name", "SHADOWSCONSOLE")
                writer.WriteEndElement() ' hardware_switch
            End Using
            touched = True
        End If

        If (Not touched) Then
            ' The original text is returned rather than doc.OuterXml, which may be formatted
            ' differently, so that Execute's equality check skips the write.
            Return settings
        End If

        Return doc.OuterXml
    End Function

    Private Sub Execute()
        myTrace.TraceInformation("Execute: Begins ...")

        If (Not IO.File.Exists(PathToFile())) Then
            ' Settings file does not exist: do nuttin'
            myTrace.TraceInformation("Execute: File not found so nothing to do!")
            Return
        End If

        Dim settings As String = File.ReadAllText(PathToFile())
        Dim newSettings As String = DoUpgrade(settings)

        If String.IsNullOrEmpty(newSettings) Then
            myTrace.TraceInformation("Execute: DoUpgrade returned null")
        ElseIf newSettings = settings Then
            myTrace.TraceInformation("Execute: DoUpgrade returned unchanged settings")
        Else
            File.WriteAllText(PathToFile(), newSettings)
            myTrace.TraceInformation("Execute: DoUpgrade saved enhanced settings")
        End If
    End Sub

    Public Shared Function OnInstall() As Integer
        Try
            Dim m As New StationSettingsMigration14178
            m.Execute()

            myTrace.TraceInformation("Success")
            Return 0

        Catch ex As Exception
            myTrace.TraceEvent(TraceEventType.Error, 0, ex.ToString)
            Return 1603
        End Try
    End Function
End Class
End Namespace
