Imports Alberix.IAP.Interface
Imports Alberix.IAP.LicensingObjects
Imports Alberix.IAP.UpdatingObjects
Imports ExampleHost

''' <summary>
''' A host that runs the update check as frmMain runs it after a Valid licence, which the service
''' stand-in never grants: the tests start it in a host folder of their own.
''' </summary>
Public Module Program

    <STAThread>
    Public Sub Main()
        Dim lm As ILicenseManager = New ConsoleLicenseManager()
        Dim upd As New UpdatingProvider
        upd.Start(lm, New LicenseInfo With {.LicenseKey = "KEY-1", .Company = "ACME"})
        Console.WriteLine("Update check done")
    End Sub

End Module
