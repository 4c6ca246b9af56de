Imports System.IO
Imports evtera.lib
Imports evtera.lib.Configuration
Imports evtera.lib.InstallerCustomAction
Imports Xunit

''' <summary>
''' Each test gets a data folder of its own (MyFolders.ApplicationData follows XDG_DATA_HOME here)
''' with no licence in it. No test makes a valid licence or a complete activation code.
''' </summary>
<Collection("ApplicationData")>
Public Class LicenceTests
    Inherits InTempFolders

    <Fact>
    Public Sub NoLicenceOrOneWithOnlyASiteIdIsRefused()
        ' Fetch returns an object even with no file, and that object counts as expired with an
        ' empty site id.
        Dim none = Licence.Fetch()
        Assert.False(none.Exists)
        Assert.False(none.IsValid)
        Assert.True(none.HasExpired)
        Assert.Equal(SiteId.Empty, none.SiteId)

        ' licence.dat beside the package holding only a site id, as the installer leaves it when the server fails
        Dim siteOnly As New Licence With {.SiteId = New SiteId("010001")}
        ' The package folder is made inside the test's own data folder.
        Dim package = Directory.CreateDirectory(Path.Combine(MyFolders.ApplicationData, "package")).FullName
        File.WriteAllBytes(Path.Combine(package, "license.dat"), siteOnly.ToBytes(Licence.ProtectionMeasure.LocalStorage))
        ' Nothing as the activation code returns 0 and stores the licence found in the package
        ' folder.
        Assert.Equal(0, PrepareLicenceFile.OnInstall(package, Nothing))

        Dim stored As New Licence
        ' The stored file is read directly with LocalStorage protection, bypassing Fetch's cache.
        Using f = File.OpenRead(Licence.FullPath)
            stored.Load(f, Licence.ProtectionMeasure.LocalStorage)
        End Using
        ' The leading zero of "010001" is dropped when stored.
        Assert.Equal("10001", stored.SiteId.Value)
        Assert.False(stored.IsValid)
        Assert.False(stored.IsComplete)
        ' The same stored bytes do not parse under ProtectionMeasure.All.
        Assert.Throws(Of FormatException)(Function() Licence.FromBytes(File.ReadAllBytes(Licence.FullPath), Licence.ProtectionMeasure.All))
    End Sub

    <Fact>
    Public Sub EmptyMalformedOrIncompleteActivationCodesAreRefused()
        ' Spaces and a hyphen alone count as an empty code. A '!' is an invalid character, and
        ' seven digits is an invalid length.
        Assert.Throws(Of EmptyActivationCodeException)(Function() ActivationCodeTypeDetector.Detect(" - "))
        Assert.Throws(Of InvalidCharsInActivationCodeException)(Function() ActivationCodeTypeDetector.Detect("01000!"))
        Assert.Throws(Of InvalidLengthActivationCodeException)(Function() ActivationCodeTypeDetector.Detect("0100012"))
        ' The characters and length are acceptable, but the code is still refused.
        Assert.Throws(Of InvalidActivationCodeException)(Function() ActivationCodeTypeDetector.Detect("ABCDEF"))
        ' A site id alone is detected with a TypeId below 1. OnInstall then returns 1603 and
        ' writes no licence.
        Assert.True(ActivationCodeTypeDetector.Detect("010001").TypeId < 1)
        Assert.Equal(1603, PrepareLicenceFile.OnInstall(MyFolders.ApplicationData, "010001"))
        Assert.False(Licence.Fetch().Exists)
    End Sub

    <Fact>
    Public Sub TheLicenceServerStandInRefusesAndTheSiteFileSettingPersists()
        Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' The search walks up from the binaries to the folder holding
        ' stubs/LicenceServer/refusal.txt.
        Do Until File.Exists(Path.Combine(dir.FullName, "stubs", "LicenceServer", "refusal.txt"))
            dir = dir.Parent
        Loop
        Dim refusal As New Uri(Path.Combine(dir.FullName, "stubs", "LicenceServer", "refusal.txt"))
        File.WriteAllText(global_settings.Fetch.FullPath, $"<global_settings><download_licence_from>{refusal}</download_licence_from></global_settings>")
        ' The cache is dropped so that Fetch reads the file just written.
        global_settings.ForceRefresh()

        ' the installer's /SITEFILE step
        global_settings.Fetch.DownloadSiteConfigurationFrom = New Uri(Path.Combine(MyFolders.ApplicationData, "{siteid}.xml"))
        global_settings.Fetch.Persist()
        global_settings.ForceRefresh()
        Assert.Equal(refusal, global_settings.Fetch.DownloadLicenceFrom)

        ' The refusal surfaces as an exception whose message names the site.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() New LicenceServer().FetchLicence(New Licence With {.SiteId = New SiteId("10001")}))
        Assert.Contains("refused site 10001", ex.Message)

        Dim siteOnly As New Licence With {.SiteId = New SiteId("10001")}
        ' The site id is persisted so that SiteConfigurationServer can fill {siteid}. Site 10001
        ' gives <data>/10001.xml.
        siteOnly.Persist()
        Dim server As New SiteConfigurationServer(DateTime.MinValue)
        Assert.Equal(Path.Combine(MyFolders.ApplicationData, "10001.xml"), server.URI.LocalPath)
        ' Data throws a not-found exception while no file exists at that path.
        Assert.Throws(Of SiteConfigurationFileNotFoundException)(Function() server.Data)
        File.WriteAllText(server.URI.LocalPath, "not the XML of a site")
        ' Plain text at that path cannot be decrypted. The Uri constructor reads the same file.
        Assert.Throws(Of SiteConfigurationFileDecryptionException)(Function() New SiteConfigurationServer(server.URI).Data)
    End Sub
End Class
