Option Strict On
Option Explicit On

Imports Alberix.IAP.LicensingObjects
Imports Alberix.IAP.Utils
Imports System.Net
Imports System.Windows.Forms

''' <summary>
''' All calls share the cached _url and _proxy for the life of the process. After the first
''' UrlUpdate, no call probes the service or shows the proxy dialog again.
''' </summary>
Public Class IAPService

    ''' <summary>
    ''' An empty value means the URL is not resolved yet. UrlUpdate fills it from settings
    ''' before it checks the network, so it is set even when offline or after a cancelled proxy
    ''' dialog.
    ''' </summary>
    Private Shared _url As String = ""
    ''' <summary>
    ''' Nothing means the client is left with its default proxy. This is set only after the
    ''' stored proxy, or a user-entered one whose settings file was saved, reached the service.
    ''' </summary>
    Private Shared _proxy As IWebProxy = Nothing

#Region "LOCAL ROUTINES TO MANAGE THE IAPService URL"

    ''' <summary>
    ''' Returns True only if a response came back without any exception. GetResponse throws for
    ''' error status codes, and the cast fails for non-HTTP responses, so both give False.
    ''' Closing the response releases the connection.
    ''' </summary>
    Private Shared Function ExistsUrl(ByVal url As String, Optional ByVal proxy As IWebProxy = Nothing) As Boolean
        Try
            Dim request As WebRequest = WebRequest.Create(url)
            If proxy IsNot Nothing Then request.Proxy = proxy
            Dim response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
            response.Close()
            Return True
        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' The steps run in this order: a direct probe, then a probe with the stored proxy file,
    ''' then a dialog that repeats until a proxy works or the user cancels. Whatever is resolved
    ''' is then copied onto the given client.
    ''' </summary>
    Private Shared Sub UrlUpdate(ByRef iapWS As Global.Alberix.IAP.Alberix.IAP.IAPService)
        IAPManager.WriteLog("URLUPDATE Entering UrlUpdate")
        If String.IsNullOrEmpty(_url) Then

            IAPManager.WriteLog("URLUPDATE _url=null")
            'Setup url
            _url = My.Settings.IAP_REPOSITORY
            'check if exists network connection
            If My.Computer.Network.IsAvailable Then
                IAPManager.WriteLog("URLUPDATE network connection available")
                'Check if exists access to the service
                If ExistsUrl(_url) Then
                    IAPManager.WriteLog("URLUPDATE connectivity to the service OK.")
                    'if yes. no proxy is needed.
                    _proxy = Nothing
                Else
                    IAPManager.WriteLog("URLUPDATE connectivity to the service UNAVAILABLE.")

                    ' This stays Nothing if there is no stored file or loading it throws, so
                    ' the second probe is then just a direct retry.
                    Dim proxy As IWebProxy = Nothing

                    'if no, ever proxy is required to access every uri
                    If System.IO.File.Exists(ProxyProvider.filename) Then
                        IAPManager.WriteLog("URLUPDATE proxy settings detected, loading...")
                        'Try execess to internet using stored proxy settings if exists 
                        Try
                            Dim pp As ProxyProvider = ProxyProvider.LoadConfigs()
                            proxy = pp.Proxy
                            IAPManager.WriteLog("URLUPDATE proxy loaded!")
                        Catch ex As Exception
                            proxy = Nothing
                            IAPManager.WriteLog("URLUPDATE Error loading proxy settings: " & ex.ToString)
                        End Try
                    Else
                        IAPManager.WriteLog("URLUPDATE No proxy settings were found.")
                    End If


                    IAPManager.WriteLog("URLUPDATE testing connectivity to service again.")
                    'cuestionate if service is accessible using the proxy configuration if exists
                    If Not ExistsUrl(_url, proxy) Then

                        IAPManager.WriteLog("URLUPDATE service unreachable, asking user the settings for proxy.")

                        'Accessing the service is relevant forceing the capture of the proxy to access internet potentially required to access the IAP service
                        'Form to obtain proxy settings from the user
                        Dim pp As ProxyProvider = Nothing
                        'flag to handle when user is capable of connecting
                        Dim connected As Boolean = False

                        ' Only a result other than OK leaves this loop with connected False.
                        ' An OK with a proxy that does not work reopens the dialog.
                        Do
                            Dim res As DialogResult
                            Dim f As New frmProxySettings
                            res = f.ShowDialog()

                            If res = DialogResult.OK Then

                                ' pp keeps the last entered settings so that the one that
                                ' worked can be saved after the loop.
                                pp = f.ProxySettings
                                proxy = pp.Proxy

                                IAPManager.WriteLog("URLUPDATE user filled proxy form.")

                                connected = ExistsUrl(_url, proxy)

                                If Not connected Then
                                    IAPManager.WriteLog("URLUPDATE user defined proxy dont work.")
                                End If

                            Else

                                IAPManager.WriteLog("URLUPDATE user calceled proxy form.")
                                Exit Do

                            End If
                        Loop While connected = False

                        'if sucessfull connectivity to the service take settings for the proxy and save it
                        If connected Then

                            ' Both flags stay False if SaveConfigs or the existence check
                            ' throws, and that leads to the restart branch.
                            Dim configSaved As Boolean = False
                            Dim configExists As Boolean = False

                            Try
                                IAPManager.WriteLog("URLUPDATE connection sucessefull. saving settings ...")
                                configSaved = pp.SaveConfigs
                                IAPManager.WriteLog("URLUPDATE saving settings = " & configSaved.ToString)
                                configExists = System.IO.File.Exists(ProxyProvider.filename)
                                IAPManager.WriteLog("URLUPDATE settings file exists = " & configExists.ToString & " " & ProxyProvider.filename)
                            Catch ex As Exception
                                IAPManager.WriteLog("URLUPDATE File error: " + ex.Message)
                            End Try

                            ' The proxy is adopted only when SaveConfigs reports success and
                            ' the file is also found at ProxyProvider.filename.
                            If configSaved And configExists Then

                                'settings saved properly
                                'allowing connection to the service using the proxy configured by the user.
                                _proxy = proxy
                                IAPManager.WriteLog("URLUPDATE user saved correct settings to access the service.")

                            Else

                                'relaunch application with privileges
                                IAPManager.WriteLog("URLUPDATE RestartWithPrivileges.")
                                ' _proxy is left Nothing here, so service calls in this
                                ' process go out without the proxy the user just tested.
                                Processes.RestartWithPrivileges()

                            End If

                        Else

                            ' _url is already set, so the dialog is not offered again in this
                            ' process after a cancel.
                            IAPManager.WriteLog("URLUPDATE no proxy file was generated.")

                        End If


                    Else

                        'the stored proxy reaches the service: use it for every call
                        _proxy = proxy

                    End If

                End If

            Else

                'no acces to internet was detected
                'allowing to work in offline mode
                IAPManager.WriteLog("URLUPDATE no network connection is available")

            End If

        Else

            'url already configured!
            IAPManager.WriteLog("URLUPDATE _url already configured")

        End If

        'matchs settings
        iapWS.Url = _url
        ' The client's proxy is assigned only when one was resolved, so clients that reach the
        ' service directly keep their default proxy.
        If _proxy IsNot Nothing Then
            iapWS.Proxy = _proxy
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Determines if the license manager its accessing to an IAP service or working locally using settings stored in the "settings" 
    ''' file located in the common files IAP directory.
    ''' </summary>
    Public Shared Function IsOnline() As Boolean

        ' Any exception from the call, including an unreachable service, counts as not online.
        Dim res As Boolean = False

        IAPManager.WriteLog("Enter IsOnline")

        Using iapWS As New Global.Alberix.IAP.Alberix.IAP.IAPService

            'matchs proxy settings if necessary
            UrlUpdate(iapWS)

            Try

                res = iapWS.SS()

            Catch ex As Exception

                'error detected. IS NOT ONLINE
                res = False
                IAPManager.WriteLog("Service IsOnline ERROR:" + ex.ToString)

            End Try

        End Using

        Return res

    End Function

    ''' <summary>
    ''' On success the first string returned replaces lic.LicenseKey. A Nothing or empty result,
    ''' or any exception, returns False and leaves the key unchanged.
    ''' </summary>
    Friend Shared Function RegisterOnlineLicense(ByRef lic As LicenseInfo) As Boolean

        Dim res As Boolean = False
        IAPManager.WriteLog("Enter RegisterOnlineLicense")


        Dim mi As New MachineInfo

        Using iapWS As New Global.Alberix.IAP.Alberix.IAP.IAPService

            'matchs proxy settings if necessary
            UrlUpdate(iapWS)

            Try

                Dim a As New Global.Alberix.IAP.Alberix.IAP.RLArgs
                a.Assembly = CStr(mi.Assembly)
                a.Company = lic.Company
                a.ContributorID = lic.ContributorID
                a.Key = lic.LicenseKey
                Dim uresult() As String = iapWS.RL(a)
                If Not uresult Is Nothing AndAlso uresult.Length > 0 Then
                    lic.LicenseKey = uresult(0)

                    res = True
                End If

            Catch ex As Exception

                res = False
                IAPManager.WriteLog("RegisterOnlineLicense ERROR:" + ex.ToString)

            End Try

        End Using

        Return res

    End Function

    ''' <summary>
    ''' This function validate the current license status, registering the machine to firect notification if the user needs to update the local 
    ''' software with a newere version.
    ''' </summary>
    ''' <param name="lic">Current local license information used to perform the verification</param>
    ''' <returns>LicenseStatus with the verification and an updated Update option that could be activated forcing the IAP component to show 
    ''' a "New Version Avalaible" Link.
    ''' </returns>
    Friend Shared Function VerifyOnlineLicense(ByRef lic As LicenseInfo) As LicenseStatus

        ' Returns Nothing when the service returns no tables or any step throws. Otherwise it
        ' returns a status built from four tables.
        Dim ls As LicenseStatus = Nothing
        IAPManager.WriteLog("Enter VerifyOnlineLicense")

        Dim mi As New MachineInfo

        Using iapWS As New Global.Alberix.IAP.Alberix.IAP.IAPService

            'matchs proxy settings if necessary
            UrlUpdate(iapWS)

            Try

                Dim a As New Global.Alberix.IAP.Alberix.IAP.VLArgs
                With a
                    .KEY = lic.LicenseKey
                    .ASSEMBLY = CStr(mi.Assembly)
                    .COMPANY = lic.Company
                    .CONTRIBUTORID = lic.ContributorID
                    .CPU_ID = CStr(mi.CpuId)
                    .DISK_SERIAL = CStr(mi.DiskSerial)
                    .MAC_ADDRESS = CStr(mi.MacAddress)
                    .ASSEMBLY_VERSION = CStr(mi.AssemblyVersion)
                    ' Both mode flags are sent as True on every verification.
                    .IAP_MODE_LICENSE = True
                    .IAP_MODE_UPDATE = True
                    .MACHINE_INFO = CStr(mi.MachineDescription)
                End With

                Dim result As DataSet = iapWS.VL(a)

                ' Only the first table is guarded. Tables 1 to 3 are read by index, so a reply
                ' with fewer than four tables throws, is caught below, and returns Nothing.
                If Not result Is Nothing AndAlso result.Tables.Count > 0 Then

                    'check if active and current license for this machine and find company
                    Dim dtResults As DataTable = result.Tables(0)
                    Dim dtMachines As DataTable = result.Tables(1)
                    Dim dtMachine As DataTable = result.Tables(2)
                    Dim dtCfg As DataTable = result.Tables(3)

                    'Process data obtained from the service
                    ls = New LicenseStatus



                    ' Order matters. Configuration comes first because vLicense compares dates
                    ' against ServiceDate. The two machine checks run after vLicense and can
                    ' only overwrite Status with a block or narrow Updates. vMachine runs
                    ' last, so its block wins.
                    vConfigurations(ls, dtCfg)
                    vLicense(ls, dtResults)
                    vLicenseMachine(ls, dtMachines)
                    vMachine(ls, dtMachine)

                End If

            Catch ex As Exception
                'Assuming no data has been found
                ls = Nothing
                IAPManager.WriteLog("VerifyOnlineLicense ERROR:" + ex.ToString)

            End Try


        End Using

        Return ls

    End Function

    ''' <summary>
    ''' Only the first row is read. On a failed parse, TryParse writes the default into the
    ''' field: ServiceDate becomes Date.MinValue and the counts become 0. With an empty table,
    ''' ServiceDate keeps the local clock value from construction.
    ''' </summary>
    Private Shared Sub vConfigurations(ByRef s As LicenseStatus, ByRef tb As DataTable)

        If tb.Rows.Count > 0 Then
            Dim row As DataRow = tb.Rows(0)

            Date.TryParse(DataRows.Value(row, "SERVICEDATE"), s.ServiceDate)
            Integer.TryParse(DataRows.Value(row, "MACHINECOUNT"), s.MachineCount)
            Integer.TryParse(DataRows.Value(row, "MAXMACHINES"), s.MaxMachinesOnLicense)

        End If

    End Sub

    ''' <summary>
    ''' Status precedence: active or blocked, then Expired if active, then Demo if demo and
    ''' active, then Demo_Expired if demo. Example: an active demo with both dates past ends as
    ''' Demo_Expired. An empty table gives Unregistered.
    ''' </summary>
    Private Shared Sub vLicense(ByRef s As LicenseStatus, ByRef tb As DataTable)

        'start updates
        Dim updates As Boolean = True

        With s

            If tb.Rows.Count > 0 Then


                'gotcha
                Dim row As DataRow = tb.Rows(0)
                .IsServiceOnline = True

                'check license status
                'First check demo
                Dim demo As Boolean
                Dim active As Boolean
                Boolean.TryParse(DataRows.Value(row, "ACTIVE"), active)
                If active Then
                    .Status = eLicenseStatus.Valid
                Else
                    'the license has been blocked
                    .Status = eLicenseStatus.Blocked_License
                End If

                Try

                    ' CDate throws on a missing or unparsable value, and the catch treats that
                    ' as no expiry date.
                    .ExpiresOn = CDate(DataRows.Value(row, "EXPIRES_ON"))
                    If .ExpiresOn.Value < .ServiceDate AndAlso active Then
                        'the license has expired.
                        .Status = eLicenseStatus.Expired
                    End If

                Catch ex As Exception
                    'asumir ilimitada si la fecha no tiene un formato de fecha valido
                    .ExpiresOn = Nothing
                End Try

                Boolean.TryParse(DataRows.Value(row, "DEMO"), demo)
                ' An active demo overwrites Expired, so a past EXPIRES_ON alone does not stop
                ' a demo.
                If demo And active Then
                    .Status = eLicenseStatus.Demo
                End If

                ' This is not gated on active, so it also replaces Blocked_License. An
                ' unparsable DEMO_END_ON becomes Date.MinValue, which is earlier than any
                ' parsed ServiceDate, so the demo reads as expired.
                Date.TryParse(DataRows.Value(row, "DEMO_END_ON"), .DemoEndsOn)
                If demo And .DemoEndsOn < .ServiceDate Then
                    .Status = eLicenseStatus.Demo_Expired
                End If

                ' TryParse writes False on failure, so a missing value disables updates and
                ' the True initial value never survives.
                Boolean.TryParse(DataRows.Value(row, "UPDATABLE"), updates)

                If updates Then
                    .Updates = eUpdateStatus.Active
                Else
                    .Updates = eUpdateStatus.Inactive
                End If

                Try
                    ' This can only downgrade Updates to Expired, even when UPDATABLE was
                    ' false. A missing or unparsable date means no limit.
                    .AllowUpdatesUntil = CDate(DataRows.Value(row, "UPDATABLE_UNTIL"))
                    If .AllowUpdatesUntil.Value < .ServiceDate Then
                        'check for update expiration
                        .Updates = eUpdateStatus.Expired
                    End If
                Catch ex As Exception
                    .AllowUpdatesUntil = Nothing
                End Try

            Else

                'license not found
                .Status = eLicenseStatus.Unregistered

            End If

        End With


    End Sub

    ''' <summary>
    ''' The first row only downgrades. A missing row or an inactive row blocks use on this
    ''' machine.
    ''' </summary>
    Private Shared Sub vLicenseMachine(ByRef s As LicenseStatus, ByRef tb As DataTable)

        With s

            If tb.Rows.Count > 0 Then

                'gotcha
                Dim row As DataRow = tb.Rows(0)


                'check license status
                Dim active As Boolean = False


                Boolean.TryParse(DataRows.Value(row, "ACTIVE"), active)

                If Not active Then
                    'the license has been blocked for this machine
                    .Status = eLicenseStatus.Blocked_License_Use_To_This_Machine
                End If

                'check for end update rights
                Dim updates As Boolean = False

                Boolean.TryParse(DataRows.Value(row, "UPDATABLE"), updates)


                ' Only Active is narrowed, so Expired or Inactive from the licence row is kept
                ' as is.
                Select Case .Updates
                    Case eUpdateStatus.Active
                        'check if license is updatable
                        If Not updates Then
                            .Updates = eUpdateStatus.Inactive
                        End If

                End Select

            Else
                'machine not found for the license
                .Status = eLicenseStatus.Blocked_License_Use_To_This_Machine
            End If

        End With

    End Sub

    ''' <summary>
    ''' Same rules as vLicenseMachine. Because this runs last, Blocked_Machine replaces any
    ''' earlier status, including a machine-use block.
    ''' </summary>
    Private Shared Sub vMachine(ByRef s As LicenseStatus, ByRef tb As DataTable)

        'Customer non registred for this machine

        With s

            If tb.Rows.Count > 0 Then

                'gotcha
                Dim row As DataRow = tb.Rows(0)

                'update validation based in service actual date

                'check license status
                Dim active As Boolean = False


                Boolean.TryParse(DataRows.Value(row, "ACTIVE"), active)

                If Not active Then
                    'the machine has been blocked for this license
                    .Status = eLicenseStatus.Blocked_Machine
                End If

                'check for end update rights
                Dim updates As Boolean = False

                Boolean.TryParse(DataRows.Value(row, "UPDATABLE"), updates)


                Select Case .Updates
                    Case eUpdateStatus.Active
                        'check if Machine is updatable
                        If Not updates Then
                            .Updates = eUpdateStatus.Inactive
                        End If

                End Select

            Else
                'machine not found for the license
                .Status = eLicenseStatus.Blocked_Machine
            End If


        End With

    End Sub

    ''' <summary>
    ''' When the call throws, an empty DataSet is returned, so callers see no updates rather
    ''' than an error.
    ''' </summary>
    Friend Shared Function GetUpdateList(ByRef lic As LicenseInfo, _
                                         Optional ByVal RELEASE_KEY As String = "", _
                                         Optional ByVal FILTER As String = "") As DataSet

        Dim res As New DataSet
        IAPManager.WriteLog("Enter GetUpdateList")

        Dim mi As New MachineInfo

        Using iapWS As New Global.Alberix.IAP.Alberix.IAP.IAPService

            'matchs proxy settings if necessary
            UrlUpdate(iapWS)


            Try

                Dim a As New Global.Alberix.IAP.Alberix.IAP.ULArgs
                With a
                    .KEY = lic.LicenseKey
                    .ASSEMBLY = CStr(mi.Assembly)
                    .RELEASE_KEY = RELEASE_KEY
                    .FILTER = FILTER
                    .CPU_ID = CStr(mi.CpuId)
                    .DISK_SERIAL = CStr(mi.DiskSerial)
                    .MAC_ADDRESS = CStr(mi.MacAddress)
                End With


                'incautamente se espira el tiempo de espera de respuesta del web service por flojera del servidor
                res = iapWS.UL(a)

            Catch ex As TimeoutException

                res = New DataSet
                'Warn about the locked update downloads that implies getting previously updates!!!
                IAPManager.WriteLog("GetUpdateList TIMEOUT ERROR:" + ex.ToString)

            Catch ex As Exception

                res = New DataSet
                IAPManager.WriteLog("GetUpdateList ERROR:" + ex.ToString)

            End Try

        End Using

        Return res

    End Function


End Class
