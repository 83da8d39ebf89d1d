Imports System.IO
Imports System.Windows.Forms
Imports Alberix.IAP
Imports Alberix.IAP.Interface
Imports Alberix.IAP.LicensingObjects
Imports Xunit

''' <summary>
''' Each outcome of the licence check at a host's start, through LicensingProvider as frmMain runs it
''' (in the test host, frmMain would take itself for the updater: the host's assembly is not the
''' entry one), and through the example host where the check ends the process.
''' </summary>
<Collection("service")>
Public Class LicenceCheckTests

    Private ReadOnly service As ServiceFixture

    Public Sub New(service As ServiceFixture)
        Me.service = service
    End Sub

    Private Shared Function Start(lm As ILicenseManager) As LicenseStatus
        Return New LicensingProvider().Start(lm)
    End Function

    ''' <summary>Runs the check with the service stopped, as a host whose service went away.</summary>
    Private Function StartOffline(lm As ILicenseManager) As LicenseStatus
        ' Stopped before the check and restarted in Finally, so later tests of the collection find
        ' the service answering even when the check throws.
        service.StopService()
        Try
            Return Start(lm)
        Finally
            service.StartService()
        End Try
    End Function

    <Fact>
    Public Sub NoLocalDataIsALocalReadError()
        ' LocalData stays Nothing, so LoadLocalLicenseData gives the check no local data at all.
        Dim lm As New TestLicenseManager

        Dim status As LicenseStatus = Start(lm)

        Assert.Equal(eLicenseStatus.LocalReadError, status.Status)
        Assert.Equal(MessageBoxIcon.Error, lm.Notified.Single().Icon)
        Assert.False(status.CanExecute)
    End Sub

    <Fact>
    Public Sub NoKeyAndRegistrationDeclinedIsRefused()
        ' A company but no key, and Registers is False, so the host declines when it is asked to
        ' register.
        Dim lm As New TestLicenseManager With {.LocalData = New LicenseInfo With {.Company = "ACME"}}

        Dim status As LicenseStatus = Start(lm)

        Assert.Equal(eRegistrationStatus.Refused, status.RegistrationStatus)
        Assert.Equal(eLicenseStatus.Unregistered, status.Status)
        Assert.Equal(MessageBoxIcon.Exclamation, lm.Notified.Single().Icon)
    End Sub

    <Fact>
    Public Sub OnlineRegistrationRefusedByTheServiceEndsTheHost()
        Dim dir As String = NewFolder("host")
        CopyProgram(dir)
        File.WriteAllLines(Path.Combine(dir, "license.dat"), {"", "ACME", "7"})

        ' The host reads these lines from standard input: a yes, then a key, a company and a
        ' contributor number.
        Dim output As String = Run(Path.Combine(dir, "ExampleHost.exe"), "", NewFolder("tmp"), "y" & vbLf & "ACT-1" & vbLf & "ACME" & vbLf & "7" & vbLf)

        Assert.Contains("LicenseNotify: Unregistered, registration: Incomplete, icon: Error, will terminate: True", output)
        Assert.Contains("TerminateApplication", output)
        ' With no Status: line, the process ended at TerminateApplication before it reported a
        ' status.
        Assert.DoesNotContain("Status:", output)
        Assert.Equal("", File.ReadAllLines(Path.Combine(dir, "license.dat"))(0))
    End Sub

    <Fact>
    Public Sub OfflineRegistrationIsSavedAndCheckedAgain()
        ' With the service stopped, the registration data returned for the offline request is what
        ' SaveLocalLicenseData must store.
        Dim lm As New TestLicenseManager With {.LocalData = New LicenseInfo With {.Company = "ACME"}, .Registers = True,
                                               .RegistrationData = New LicenseInfo With {.LicenseKey = "OFF-1", .Company = "ACME"}}

        Dim status As LicenseStatus = StartOffline(lm)

        Assert.Equal(eRegistrationStatus.Complete, status.RegistrationStatus)
        Assert.Equal("OFF-1", lm.LocalData.LicenseKey)
        Assert.False(status.IsServiceOnline)
        Assert.Equal("OFF-1", lm.Notified.Single().LicenseInfo.LicenseKey)
    End Sub

    <Fact>
    Public Sub OfflineRegistrationCancelledIsAborted()
        ' RegistrationData stays Nothing, so the offline request returns nothing and registration
        ' ends as Aborted.
        Dim lm As New TestLicenseManager With {.LocalData = New LicenseInfo With {.Company = "ACME"}, .Registers = True}

        Dim status As LicenseStatus = StartOffline(lm)

        Assert.Equal(eRegistrationStatus.Aborted, status.RegistrationStatus)
        Assert.Equal(eLicenseStatus.Unregistered, status.Status)
        Assert.Null(lm.Notified.Single().LicenseInfo)
    End Sub

    <Fact>
    Public Sub LocalKeyOnlineIsRefusedByTheService()
        Dim local As New LicenseInfo With {.LicenseKey = "KEY-1", .Company = "ACME", .ContributorID = 7}
        Dim lm As New TestLicenseManager With {.LocalData = local}

        Dim status As LicenseStatus = Start(lm)

        Assert.Equal(eLicenseStatus.Blocked_Machine, status.Status)
        Assert.True(status.IsServiceOnline)
        Assert.False(status.CanExecute)
        Assert.Same(local, lm.Notified.Single().LicenseInfo)
        ' Same instance: the refused licence is neither replaced nor cleaned from the local data.
        Assert.Same(local, lm.LocalData)
    End Sub

    <Fact>
    Public Sub LocalKeyOfflineCannotRunAndStopsUpdates()
        ' A key that cannot be checked online is not enough to run, and updates are turned off.
        Dim lm As New TestLicenseManager With {.LocalData = New LicenseInfo With {.LicenseKey = "KEY-1", .Company = "ACME"}}

        Dim status As LicenseStatus = StartOffline(lm)

        Assert.False(status.IsServiceOnline)
        Assert.Equal(eUpdateStatus.Inactive, status.Updates)
        Assert.False(status.CanExecute)
        Assert.Equal(MessageBoxIcon.Error, lm.Notified.Single().Icon)
    End Sub

End Class
