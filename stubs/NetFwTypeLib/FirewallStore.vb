' Stand-in for the Windows Firewall COM library (NetFwTypeLib): the machine's firewall state.
Imports System.IO

''' <summary>
''' The state lives in one XML file, so that an install and a later uninstall in another process see
''' the same rules: the file named by the NETFWTYPELIB_STORE environment variable, else
''' NetFwTypeLib/firewall.xml in the machine's application-data folder. Every call reads it afresh
''' and every change writes it back. Its root holds the settings (enabled, modifyState,
''' currentProfile, exceptionsNotAllowed; a fresh machine has the firewall on and open to change)
''' and one rule element per rule.
''' </summary>
Friend Module FirewallStore
    Private ReadOnly Property FileName As String
        Get
            Dim name = Environment.GetEnvironmentVariable("NETFWTYPELIB_STORE")
            If String.IsNullOrEmpty(name) Then name = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "NetFwTypeLib", "firewall.xml")
            Return Path.GetFullPath(name)
        End Get
    End Property

    Function Load() As XElement
        If File.Exists(FileName) Then Return XElement.Load(FileName)
        Return <firewall/>
    End Function

    Sub Save(state As XElement)
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        state.Save(FileName)
    End Sub

    Function Setting(name As String, defaultValue As String) As String
        Return If(Load().Attribute(name)?.Value, defaultValue)
    End Function

    Function RulesWhere(state As XElement, attribute As String, value As String) As IEnumerable(Of XElement)
        Return state.Elements("rule").Where(Function(r) String.Equals(r.Attribute(attribute)?.Value, value, StringComparison.OrdinalIgnoreCase))
    End Function
End Module
