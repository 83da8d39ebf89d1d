Imports System.IO
Imports Alberix.IAP.Interface
Imports Alberix.IAP.LicensingObjects
Imports Alberix.IAP.UpdatingObjects

''' <summary>
''' The host's part of the licence check in its plainest form: the local licence data (key, company,
''' contributor, one per line) in license.dat beside the program, and every question asked on the
''' console.
''' </summary>
Public Class ConsoleLicenseManager
    Implements ILicenseManager

    ''' <summary>
    ''' The file is found through the application base directory, so the path does not depend on the
    ''' current working directory.
    ''' </summary>
    Private Shared ReadOnly DataFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "license.dat")

    Public Function LoadLocalLicenseData() As LicenseInfo Implements ILicenseManager.LoadLocalLicenseData
        Try
            ' Expects at least three lines in the order key, company, contributor. A missing file,
            ' fewer lines, or a third line that is not a whole number throws, and the catch turns
            ' that into Nothing, the same as having no licence data.
            Dim lines() As String = File.ReadAllLines(DataFile)
            Return New LicenseInfo With {.LicenseKey = lines(0), .Company = lines(1), .ContributorID = CInt(lines(2))}
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Sub SaveLocalLicenseData(ByRef lic As LicenseInfo) Implements ILicenseManager.SaveLocalLicenseData
        ' Writes the three values in the order LoadLocalLicenseData reads them back, replacing any
        ' earlier file.
        File.WriteAllLines(DataFile, {lic.LicenseKey, lic.Company, lic.ContributorID.ToString()})
    End Sub

    Public Function CleanLocalLicenseData() As Boolean Implements ILicenseManager.CleanLocalLicenseData
        ' File.Delete does not throw when the file is already gone, so a second clean also returns
        ' True; other I/O errors still propagate to the caller.
        File.Delete(DataFile)
        Return True
    End Function

    Public Function LocalLicenseValidation(ByRef lic As LicenseInfo) As Boolean Implements ILicenseManager.LocalLicenseValidation
        ' The only local check is a non-empty key; company and contributor are not looked at.
        Return Not String.IsNullOrEmpty(lic.LicenseKey)
    End Function

    Public Function DesireRegistration() As Boolean Implements ILicenseManager.DesireRegistration
        Return Confirm("Register this installation now?")
    End Function

    Public Function RequestOnlineRegistrationData() As LicenseInfo Implements ILicenseManager.RequestOnlineRegistrationData
        ' Online registration uses the same console prompts as offline registration.
        Return AskLicenseInfo()
    End Function

    Public Function RequestOfflineRegistrationData() As LicenseInfo Implements ILicenseManager.RequestOfflineRegistrationData
        ' An empty key returns Nothing, which cancels this registration path as well.
        Return AskLicenseInfo()
    End Function

    Public Function DesireMandatoryUpdates() As Boolean Implements ILicenseManager.DesireMandatoryUpdates
        Return Confirm("A mandatory update is available. Update now?")
    End Function

    Public Sub HasUpdates(ByRef updFunc As UpdateProcedure) Implements ILicenseManager.HasUpdates
        ' The callback is given this manager, so the update's UpdateNotify messages come back to
        ' this console.
        If Confirm("An update is available. Update now?") Then updFunc(Me)
    End Sub

    Public Sub LicenseNotify(ByRef args As LicenseNotifyArgs) Implements ILicenseManager.LicenseNotify
        Console.WriteLine("LicenseNotify: {0}, registration: {1}, icon: {2}, will terminate: {3}",
                          args.LicenseStatus.Status, args.LicenseStatus.RegistrationStatus, args.Icon, args.WillApplicationTerminate)
    End Sub

    Public Sub UpdateNotify(ByRef args As UpdateNotifyArgs) Implements ILicenseManager.UpdateNotify
        Console.WriteLine("UpdateNotify: {0}", args.Message)
    End Sub

    Public Sub TerminateApplication() Implements ILicenseManager.TerminateApplication
        ' The End statement that follows stops the whole process at once.
        Console.WriteLine("TerminateApplication")
        End
    End Sub

    ''' <summary>Key, company and contributor; an empty key cancels with Nothing.</summary>
    Private Function AskLicenseInfo() As LicenseInfo
        Dim key As String = Ask("Licence key (empty cancels):")
        If String.IsNullOrEmpty(key) Then Return Nothing
        Dim company As String = Ask("Company:")
        Dim contributor As Integer
        ' Input that is not a number leaves contributor at 0, and the registration goes ahead with
        ' it.
        Integer.TryParse(Ask("Contributor number:"), contributor)
        Return New LicenseInfo With {.LicenseKey = key, .Company = company, .ContributorID = contributor}
    End Function

    Private Function Confirm(question As String) As Boolean
        ' Only "y" or "Y" counts as yes; any other answer, including an empty line, declines.
        Return Ask(question & " (y/n)").ToLower() = "y"
    End Function

    Private Function Ask(question As String) As String
        Console.WriteLine(question)
        ' ReadLine returns Nothing when input has ended; treating that as an empty string means a
        ' closed console cancels registration and declines every question.
        Return If(Console.ReadLine(), "").Trim()
    End Function

End Class
