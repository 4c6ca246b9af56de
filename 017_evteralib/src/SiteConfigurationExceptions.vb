''' <summary>The site configuration server, or the file to import, has no site configuration file.</summary>
Public Class SiteConfigurationFileNotFoundException
    Inherits Exception
    Public Sub New(location As Uri, innerException As Exception)
        MyBase.New(String.Format("No site configuration file at {0}", location), innerException)
    End Sub
End Class

''' <summary>The site configuration file is encrypted and could not be decrypted.</summary>
Public Class SiteConfigurationFileDecryptionException
    Inherits Exception
    Public Sub New(location As Uri, innerException As Exception)
        MyBase.New(String.Format("The site configuration file from {0} could not be decrypted", location), innerException)
    End Sub
End Class
