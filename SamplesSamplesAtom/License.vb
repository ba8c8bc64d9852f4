Imports Web20Tools.Feed.Atom
Imports Web20Tools.ExceptionFramework

Public Class License

    'This method loads the license
    Shared Sub LoadLicense()
        AtomLicenseContext.LoadLicenseInfo("License Key", "License Owner")
    End Sub

End Class
