Option Explicit On
Option Strict On
Imports Alberix.IAP.LicensingObjects
Imports Alberix.IAP.[Interface]
Imports System.Windows.Forms

''' <summary>
''' Runs the startup licence check and reports progress as steps 1 to 4 out of 5.
''' </summary>
Friend Class LicensingProvider

    Public Event UpdateStatus(ByVal value As Integer, ByVal max As Integer, ByVal status As String)

    Public License As LicenseInfo = Nothing

    ''' <summary>
    ''' This may run again recursively after local data is saved or cleaned. Each nested run
    ''' reloads the local data from scratch and replaces the caller's result.
    ''' </summary>
    Public Function Start(ByRef lm As ILicenseManager) As LicenseStatus

        Dim result As New LicenseStatus

        'Staring Local License Data Retrieval
        RaiseEvent UpdateStatus(1, 5, IAPMessagesManager.GetMessage("L001"))
        Dim local As LicenseInfo = lm.LoadLocalLicenseData

        If Not local Is Nothing Then

            'has valid local license data
            RaiseEvent UpdateStatus(2, 5, IAPMessagesManager.GetMessage("L002"))

            'Validating Local License Data
            If lm.LocalLicenseValidation(local) And Not String.IsNullOrEmpty(local.LicenseKey) Then

                RaiseEvent UpdateStatus(3, 5, IAPMessagesManager.GetMessage("L003"))
                'Local License Data Valid

                'Check if ONLINE
                If IAPService.IsOnline Then

                    RaiseEvent UpdateStatus(4, 5, IAPMessagesManager.GetMessage("L004"))

                    'ONLINE, communicating with service to verify license
                    ProcessOnlineLicenseValidation(lm, local, result)

                Else

                    ' Status keeps its Unregistered default and IsServiceOnline is False, so
                    ' CanExecute is False for a valid local licence while offline.
                    RaiseEvent UpdateStatus(4, 5, IAPMessagesManager.GetMessage("L005"))

                    'OFFLINE
                    With result
                        'signal that no online verification has been obtained
                        .IsServiceOnline = False
                        'Update control is inactive
                        .Updates = eUpdateStatus.Inactive
                    End With

                    'Notify the user that ther cant execute because of a missing relationship between the 
                    'license and the current execution machine
                    Dim n As New LicenseNotifyArgs
                    n.LicenseStatus = result
                    n.Icon = MessageBoxIcon.Error
                    'provide local license data to register the machine online
                    n.LicenseInfo = local

                    lm.LicenseNotify(n)

                End If


            Else
                'USER DESIRES TO USE AN UNREGISTERED INSTALLATION

                'DEPENDING ON USERS AGRESSION DETERMINE IF HE WILL BE ASKED
                'OR IF HE WILL BE REGISTERED
                If lm.DesireRegistration Then

                    result.RegistrationStatus = eRegistrationStatus.Accept

                    'Check if online register.
                    If IAPService.IsOnline Then

                        'TRY TO REGISTER ONLINE
                        ProcessOnlineRegistration(lm, result)

                    Else

                        'TRY TO REGISTER OFFLINE
                        ProcessOfflineRegistration(lm, result)

                    End If


                Else

                    'INFO: User has cancelled the registration process
                    result.RegistrationStatus = eRegistrationStatus.Refused
                    'force restore status. cannot execute
                    result.Status = eLicenseStatus.Unregistered

                    'Notify the user that ther cant execute because of a missing relationship between the 
                    'license and the current execution machine
                    Dim n As New LicenseNotifyArgs
                    n.LicenseStatus = result
                    n.Icon = MessageBoxIcon.Exclamation
                    'no need any local data
                    n.LicenseInfo = Nothing

                    lm.LicenseNotify(n)

                End If

            End If


        Else
            'Can not continue
            'Warning the user about the missing file even if exists but it cannot be deserialized.

            'Notify the user that ther cant execute because of a missing relationship between the 
            'license and the current execution machine
            Dim n As New LicenseNotifyArgs
            ' This covers local data that is missing or could not be loaded.
            result.Status = eLicenseStatus.LocalReadError
            n.LicenseStatus = result
            n.Icon = MessageBoxIcon.Error
            'no need any local data
            n.LicenseInfo = Nothing

            lm.LicenseNotify(n)


        End If

        Me.License = local
        Return result

    End Function

    ''' <summary>
    ''' status is replaced by the service result, and replaced again if a nested Start runs.
    ''' </summary>
    Private Sub ProcessOnlineLicenseValidation(ByRef lm As ILicenseManager, ByRef localData As LicenseInfo, ByRef status As LicenseStatus)

        'Execution is allowed
        'Online verify license status
        status = IAPService.VerifyOnlineLicense(localData)

        If Not status.CanExecute Then
            'Trapping the error has not sense if there is no support.

            Select Case status.Status

            Case eLicenseStatus.Expired, _
                    eLicenseStatus.Demo_Expired, _
                    eLicenseStatus.Blocked_Machine, _
                    eLicenseStatus.Blocked_License_Use_To_This_Machine

                'Error conditions. User must not be able to continue.
                Dim n As New LicenseNotifyArgs
                n.LicenseStatus = status
                n.Icon = MessageBoxIcon.Error
                n.LicenseInfo = localData
                lm.LicenseNotify(n)

            Case eLicenseStatus.Unregistered, _
                    eLicenseStatus.Blocked_License
                'Error conditions. User must not be able to continue.
                'clean local and ask for a new license key
                Dim bClean As Boolean = lm.CleanLocalLicenseData
                Dim n As New LicenseNotifyArgs
                n.LicenseStatus = status
                n.Icon = MessageBoxIcon.Error
                n.LicenseInfo = Nothing
                lm.LicenseNotify(n)

                'if the cleanup was succeddfull reset system and restart locensing
                If bClean Then
                    'reset system
                    status = Start(lm)
                End If


            ' Any other non-runnable status ends the process. End stops it at once, so nothing
            ' after it in this method runs.
            Case Else 'Panic as default.

                Dim n As New LicenseNotifyArgs
                n.LicenseStatus = status
                n.Icon = MessageBoxIcon.Error
                n.WillApplicationTerminate = True
                n.LicenseInfo = localData
                lm.LicenseNotify(n)

                'terminate system
                lm.TerminateApplication()
                End

            End Select

        Else

            'we are allowed to continue.
            Dim n As New LicenseNotifyArgs
            n.LicenseStatus = status
            n.Icon = MessageBoxIcon.Information
            n.LicenseInfo = localData
            lm.LicenseNotify(n)

        End If

    End Sub

    ''' <summary>
    ''' Complete is set on the nested result whatever that run decided. Its Status still
    ''' controls CanExecute.
    ''' </summary>
    Private Sub ProcessOfflineRegistration(ByRef lm As ILicenseManager, ByRef status As LicenseStatus)

        'INFO: attemting to register and product. no service online
        status.IsServiceOnline = False 'already false

        ' Nothing means the user cancelled or gave no usable data. That path returns as
        ' Aborted instead of terminating.
        Dim l As LicenseInfo = lm.RequestOfflineRegistrationData
        If Not l Is Nothing Then

            'save the local information retrieved from the service
            lm.SaveLocalLicenseData(l)

            'restart system with all actions
            status = Start(lm)
            'replace registration status by
            status.RegistrationStatus = eRegistrationStatus.Complete


        Else

            'INFO: the user could not provide the proper information needed to register
            'or cancelled the registration process.
            status.Status = eLicenseStatus.Unregistered
            status.RegistrationStatus = eRegistrationStatus.Aborted
            'This condition allows continue in unregistered mode

            'Notify the user that ther cant execute because of a missing relationship between the 
            'license and the current execution machine
            Dim n As New LicenseNotifyArgs
            n.LicenseStatus = status
            n.Icon = MessageBoxIcon.Exclamation
            'user has clicked in cancel button. no need any local data
            n.LicenseInfo = Nothing

            lm.LicenseNotify(n)

        End If

    End Sub

    Private Sub ProcessOnlineRegistration(ByRef lm As ILicenseManager, ByRef status As LicenseStatus)

        'INFO: attemting to register and product. service online
        status.IsServiceOnline = True

        Dim l As LicenseInfo = lm.RequestOnlineRegistrationData
        If Not l Is Nothing Then


            ' A failed online registration ends the process, while a cancel before it returns
            ' as Aborted.
            If IAPService.RegisterOnlineLicense(l) Then
                'save the local information retrieved from the service
                lm.SaveLocalLicenseData(l)

                'restart system with all actions
                status = Start(lm)
                'replace registration status by
                status.RegistrationStatus = eRegistrationStatus.Complete
            Else
                'INFO: the user could not provide the proper information needed to register
                'or cancelled the registration process.
                status.Status = eLicenseStatus.Unregistered
                status.RegistrationStatus = eRegistrationStatus.Incomplete

                'Notify the user that ther cant execute because of a missing relationship between the 
                'license and the current execution machine
                Dim n As New LicenseNotifyArgs
                n.LicenseStatus = status
                n.WillApplicationTerminate = True
                n.Icon = MessageBoxIcon.Error
                'provide the license data the user entered
                n.LicenseInfo = l

                lm.LicenseNotify(n)
                lm.TerminateApplication()
                End

            End If


        Else

            'INFO: the user could not provide the proper information needed to register
            'or cancelled the registration process.
            status.Status = eLicenseStatus.Unregistered
            status.RegistrationStatus = eRegistrationStatus.Aborted
            'This condition allows continue in unregistered mode

            'Notify the user that ther cant execute because of a missing relationship between the 
            'license and the current execution machine
            Dim n As New LicenseNotifyArgs
            n.LicenseStatus = status
            n.Icon = MessageBoxIcon.Exclamation
            'user has clicked in cancel button. no need any local data
            n.LicenseInfo = Nothing

            lm.LicenseNotify(n)


        End If

    End Sub

End Class
