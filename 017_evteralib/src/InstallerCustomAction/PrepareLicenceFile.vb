Imports System.IO

Namespace InstallerCustomAction

''' <summary>
'''
''' Uses
''' System.IO
''' </summary>
Public Class PrepareLicenceFile

    Private Shared ReadOnly myTrace As New TraceSource(GetType(PrepareLicenceFile).FullName)

    Private Shared Sub FromActivationCode(code As String)
        myTrace.TraceInformation("FromActivationCode")
        Dim t As ActivationCodeType1 = ActivationCodeTypeDetector.Detect(code)
        ' A TypeId below 1 means the code was not recognised. Throwing makes OnInstall return
        ' 1603.
        If t.TypeId < 1 Then
            Throw New Exception(String.Format("Invalid property {0}", "ACTIVATIONCODE"))
        End If

        ' Only the site id comes from the code. The rest of the licence comes from FetchLicence.
        Dim l As New Licence With {
            .SiteId = New SiteId(t.SiteId)
        }
        Dim ls As New LicenceServer()
        l = ls.FetchLicence(l)
        ' The site config password from the code is stamped with the current UTC time.
        l.SetSiteConfigPassword(t.ConfigSitePassword, DateTime.UtcNow)
        l.Persist()
        myTrace.TraceInformation("FromActivationCode: seeded licence: {0}", l.ToString)
    End Sub

    Private Shared Sub CopyLicenceFile(inputFileName As String)
        myTrace.TraceInformation("CopyLicenceFile, inputFileName={0}", inputFileName)

        Using f As New FileStream(inputFileName, FileMode.Open, FileAccess.Read)
            Dim lp As New Licence

            lp.Load(f, Licence.ProtectionMeasure.LocalStorage)
            myTrace.TraceInformation("CopyLicenceFile: source: {0}", lp.ToString)

            If Licence.Fetch().Exists Then
                myTrace.TraceInformation("CopyLicenceFile: local: {0}", Licence.Fetch().ToString)
                ' The local licence is kept only if it is for the same site and newer. A licence
                ' for a different site, or an older or equal one, is replaced by the shipped file.
                If Licence.Fetch().SiteId.Equals(lp.SiteId) AndAlso Licence.Fetch().NewerThan(lp) Then
                    myTrace.TraceInformation("CopyLicenceFile: Local licence file already exists and is newer than source")
                    Return
                End If
            Else
                myTrace.TraceInformation("CopyLicenceFile: No local licence")
            End If

            lp.Persist()
        End Using
        myTrace.TraceInformation("CopyLicenceFile: Success")
    End Sub

    Public Shared Function OnInstall(sourceDirectoryName As String, activationCode As String) As Integer
        Try
            myTrace.TraceInformation("PrepareLicence. sourceDirectoryName={0}", sourceDirectoryName)
            myTrace.TraceInformation("PrepareLicence. activationCode={0}", If(String.IsNullOrEmpty(activationCode), "<none>", "<provided>"))

            ' Try the ACTIVATIONCODE msi parameter.
            ' If this parameter is specified and has a valid value then it is assumed to be an installer paramter.
            ' .. in this case, ignore any licence file present in the package (its ignorance is justified
            ' because installation-from-code is WAN install, and licence files are usually distributed
            ' by means of a media transfer)
            If (Not String.IsNullOrEmpty(activationCode)) Then
                FromActivationCode(activationCode)
                Return 0
            End If

            ' Check for a pre-existing licence file and set it up.
            Dim licenceFileNames() As String = {
                Path.Combine(sourceDirectoryName, "licence.dat"),
                Path.Combine(sourceDirectoryName, "license.dat")
            }
            ' "licence.dat" is checked before "license.dat", and the first file that exists is
            ' used.
            Dim licenceFileName As String = Array.Find(licenceFileNames, Function(fname) File.Exists(fname))

            If (licenceFileName IsNot Nothing) Then
                CopyLicenceFile(licenceFileName)
                Return 0
            End If

            ' With no code and no file, any existing licence is left alone and the install still
            ' succeeds.
            myTrace.TraceInformation("PrepareLicence.  Licence file left well alone")

            Return 0

        Catch ex As Exception
            myTrace.TraceEvent(TraceEventType.Error, 0, ex.ToString)
            Return 1603
        End Try
    End Function
End Class
End Namespace
