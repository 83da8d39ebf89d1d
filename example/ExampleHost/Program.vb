Imports Alberix.IAP
Imports Alberix.IAP.Interface

''' <summary>
''' An example host: checks its licence through IAPManager.Start, prints the result and ends.
''' </summary>
Public Module Program

    <STAThread>
    Public Sub Main()
        Dim lm As ILicenseManager = New ConsoleLicenseManager()
        IAPManager.AsyncStart = False
        Dim status As LicensingObjects.LicenseStatus = IAPManager.Start(lm)
        Console.WriteLine("Status: {0}, registration: {1}, online: {2}, CanExecute: {3}",
                          status.Status, status.RegistrationStatus, status.IsServiceOnline, status.CanExecute)
    End Sub

End Module
