Imports Alberix.IAP.Interface
Imports Alberix.IAP.LicensingObjects
Imports Alberix.IAP.UpdatingObjects

''' <summary>A host's ILicenseManager whose answers a test sets, and that keeps what it is told.</summary>
Public Class TestLicenseManager
    Implements ILicenseManager

    ''' <summary>
    ''' What LoadLocalLicenseData returns; SaveLocalLicenseData and CleanLocalLicenseData overwrite
    ''' it, so a test reads back what the check stored.
    ''' </summary>
    Public LocalData As LicenseInfo
    Public Registers As Boolean
    ''' <summary>
    ''' Returned for both the online and the offline registration request; Nothing stands for a
    ''' cancelled request.
    ''' </summary>
    Public RegistrationData As LicenseInfo
    ''' <summary>
    ''' Every LicenseNotify argument in call order; the tests assert that there was exactly one.
    ''' </summary>
    Public Notified As New List(Of LicenseNotifyArgs)
    Public UpdateMessages As New List(Of eMessages)
    ''' <summary>
    ''' The last procedure handed over by HasUpdates; nothing in this class runs it.
    ''' </summary>
    Public Update As UpdateProcedure

    Public Function LoadLocalLicenseData() As LicenseInfo Implements ILicenseManager.LoadLocalLicenseData
        Return LocalData
    End Function

    Public Sub SaveLocalLicenseData(ByRef lic As LicenseInfo) Implements ILicenseManager.SaveLocalLicenseData
        LocalData = lic
    End Sub

    Public Function CleanLocalLicenseData() As Boolean Implements ILicenseManager.CleanLocalLicenseData
        LocalData = Nothing
        Return True
    End Function

    Public Function LocalLicenseValidation(ByRef lic As LicenseInfo) As Boolean Implements ILicenseManager.LocalLicenseValidation
        ' Passes only a licence with a non-empty key, which is how a local key is told apart from
        ' none.
        Return Not String.IsNullOrEmpty(lic.LicenseKey)
    End Function

    Public Function DesireRegistration() As Boolean Implements ILicenseManager.DesireRegistration
        Return Registers
    End Function

    Public Function RequestOnlineRegistrationData() As LicenseInfo Implements ILicenseManager.RequestOnlineRegistrationData
        Return RegistrationData
    End Function

    Public Function RequestOfflineRegistrationData() As LicenseInfo Implements ILicenseManager.RequestOfflineRegistrationData
        Return RegistrationData
    End Function

    Public Function DesireMandatoryUpdates() As Boolean Implements ILicenseManager.DesireMandatoryUpdates
        ' Throws, so a check that reaches a mandatory update fails the test instead of ending the
        ' test process.
        Throw New InvalidOperationException("a mandatory update ends the process")
    End Function

    Public Sub HasUpdates(ByRef updFunc As UpdateProcedure) Implements ILicenseManager.HasUpdates
        Update = updFunc
    End Sub

    Public Sub LicenseNotify(ByRef args As LicenseNotifyArgs) Implements ILicenseManager.LicenseNotify
        Notified.Add(args)
    End Sub

    Public Sub UpdateNotify(ByRef args As UpdateNotifyArgs) Implements ILicenseManager.UpdateNotify
        UpdateMessages.Add(args.Message)
    End Sub

    Public Sub TerminateApplication() Implements ILicenseManager.TerminateApplication
        ' Throws for the same reason; the check that ends a host runs only through ExampleHost, in
        ' a separate process.
        Throw New InvalidOperationException("TerminateApplication ends the process")
    End Sub

End Class
