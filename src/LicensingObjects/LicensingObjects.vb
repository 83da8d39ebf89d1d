' Plain data holders that carry license data, the verification result and notification details
' between the licensing steps. LicenseStatus also decides from its own fields whether the
' application may run.
Imports System.Windows.Forms

Namespace LicensingObjects

    Public Class LicenseInfo

        Public LicenseKey As String
        Public Company As String
        Public ContributorID As Integer = 0

    End Class

    Public Class LicenseNotifyArgs

        Public LicenseStatus As LicenseStatus
        Public LicenseInfo As LicenseInfo
        Public Icon As MessageBoxIcon
        Public WillApplicationTerminate As Boolean = False

    End Class

    Public Class LicenseStatus

        Public RegistrationStatus As eRegistrationStatus = eRegistrationStatus.None
        Public MachineCount As Integer = 0
        Public MaxMachinesOnLicense As Integer = 0
        ''' <summary>
        ''' Starts as the local clock at creation; expiry and demo dates are compared against this
        ''' value.
        ''' </summary>
        Public ServiceDate As Date = Now
        Public IsServiceOnline As Boolean = True
        Public Status As eLicenseStatus = eLicenseStatus.Unregistered
        Public Updates As eUpdateStatus = eUpdateStatus.Active
        Public ExpiresOn As DateTime?
        Public DemoEndsOn As Date = Nothing
        Public AllowUpdatesUntil As DateTime?

        Public ReadOnly Property CanExecute() As Boolean
            Get
                ' True only when Status is Demo or Valid and the service was reached, so a Valid
                ' status with IsServiceOnline False still gives False.
                Select Case Status
                    Case eLicenseStatus.Demo, eLicenseStatus.Valid
                        'check connection to the licensing service
                        Return IsServiceOnline

                    Case Else
                        Return False
                End Select
            End Get
        End Property

    End Class

End Namespace
