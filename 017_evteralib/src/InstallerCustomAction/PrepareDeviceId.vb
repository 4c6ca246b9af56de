Imports evtera.[lib].Configuration
Imports System.Diagnostics
Imports System.Net.NetworkInformation
Imports System.Xml
Imports System.Xml.XPath

Namespace InstallerCustomAction
    ''' <summary>
    ''' Makes sure the station settings XML file has a non-empty device_id element, then rewrites
    ''' the file only when its content changed. OnInstall creates an instance and calls Upgrade.
    ''' Upgrade reads the file and passes the text to UpgradeContent, which returns Nothing for
    ''' empty or non-XML input, returns the original text if an id is already there, or returns the
    ''' text with an id put in.
    ''' </summary>
    Public Class PrepareDeviceId
        Private Shared ReadOnly myTrace As TraceSource = New TraceSource(GetType(PrepareDeviceId).FullName)

        Private Shared Function PathToFile() As String
            Return System.IO.Path.Combine(MyFolders.ApplicationData(), "station.xml")
        End Function

        ''' <summary>Adds a device_id setting to the station settings if it has none</summary>
        Private Function UpgradeContent(ByVal settings As String) As String
            ' Nothing here tells Upgrade to leave the file alone.
            If String.IsNullOrEmpty(settings) Then Return Nothing
            ' Load the configuration file.
            Dim doc As New XmlDocument()
            Try
                doc.LoadXml(settings)
            Catch e As XmlException
                Return Nothing  ' Not an XML
            End Try

            ' Already has a device_id setting?
            Dim nav As XPathNavigator = doc.CreateNavigator()
            ' The path is relative to the document node, so it matches only when station_settings
            ' is the root element.
            Dim selected As XPathNavigator = nav.SelectSingleNode("station_settings/device_id")
            ' An empty device_id element counts as missing. The empty element is given the new
            ' value in place.
            If selected IsNot Nothing AndAlso selected.Value <> String.Empty Then
                myTrace.TraceInformation("UpgradeContent: station.xml already contains a device_id setting")
                ' Returning the same string lets Upgrade see that nothing changed and skip the
                ' write.
                Return settings
            End If

            Dim network As MyNetwork = MyNetwork.GetInstance()
            Dim id As String
            ' When StationId equals PhysicalAddress.None, a random id is used instead of the
            ' network address.
            If network.StationId.Equals(PhysicalAddress.None) Then
                ' Pick one at random
                id = station_settings.RandomDeviceId().ToString
                myTrace.TraceInformation("UpgradeContent: New device_id {0} allocated at random", id)
            Else
                id = network.StationId.ToString
                myTrace.TraceInformation("UpgradeContent: New device_id {0} from 1st available NIC", id)
            End If

            If selected IsNot Nothing Then
                ' An existing but empty element is filled in place, so the document never ends up
                ' with two device_id elements.
                selected.SetValue(id)
            Else
                Dim xmlDeviceId As XmlElement = doc.CreateElement("device_id")
                xmlDeviceId.InnerText = id
                ' The new element goes last under the root element.
                doc.DocumentElement.AppendChild(xmlDeviceId)
            End If
            ' OuterXml serializes the whole document again, so the formatting can differ from the
            ' original even where the data is the same.
            Return doc.OuterXml
        End Function

        Public Sub Upgrade()
            myTrace.TraceInformation("Upgrade: Begins ...")
            If Not IO.File.Exists(PathToFile) Then
                myTrace.TraceInformation("Upgrade: File not found so nothing to do!")
                Exit Sub
            End If
            Dim origContent As String = IO.File.ReadAllText(PathToFile)
            Dim upgradedContent As String = UpgradeContent(origContent)
            ' Nothing and empty text both mean the file is missing, unreadable as XML or empty,
            ' and it is left as it is.
            If String.IsNullOrEmpty(upgradedContent) Then
                myTrace.TraceInformation("Upgrade: UpgradeContent returned null")
                Exit Sub
            End If
            ' Skipping the write keeps the file untouched when it already has an id.
            If upgradedContent = origContent Then
                myTrace.TraceInformation("Upgrade: UpgradeContent returned unchanged settings")
                Exit Sub
            End If
            IO.File.WriteAllText(PathToFile, upgradedContent)
            myTrace.TraceInformation("Upgrade: saved enhanced settings")
        End Sub

        ''' <summary>Adds a device id to the station settings file</summary>
        Public Shared Function OnInstall() As Integer
            Try
                ' UpgradeContent and Upgrade are instance methods, so a throwaway instance is
                ' needed.
                Dim prep As New PrepareDeviceId
                prep.Upgrade()
                myTrace.TraceInformation("Success")
                Return 0
            Catch ex As Exception
                myTrace.TraceEvent(TraceEventType.Error, 0, ex.ToString)
                ' Any exception from reading, parsing or writing is logged, and the call then
                ' returns 1603 instead of 0.
                Return 1603
            End Try
        End Function

    End Class
End Namespace
