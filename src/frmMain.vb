' A small form slides in at the bottom-right of the screen and runs either a license check or an
' update on a background worker, while a second worker animates the stage icons. The work worker
' writes the current stage under uiLock. bwUpdaterUI polls that stage every 500 ms and toggles the
' icons through the marshalling helpers, so the active stage's icon blinks. Progress and status
' text come from the UpdateStatus events of both providers. On completion the form sets
' Terminating to stop the polling loop, slides out and closes; after an update it first restarts
' the executable named by the first command-line argument and then ends the process.
Imports System.IO
Imports System.ComponentModel
Imports Alberix.IAP.LicensingObjects
Imports Alberix.IAP.UpdatingObjects

Friend Class frmMain
    Friend WithEvents lm As [Interface].ILicenseManager

    Private WithEvents upd As New UpdatingProvider
    Private WithEvents lic As New LicensingProvider

    ''' <summary>
    ''' Stays Nothing until bwLicense_DoWork stores the result of lic.Start, so LicStatus returns
    ''' Nothing on the upgrade path or if read earlier.
    ''' </summary>
    Private status As LicenseStatus = Nothing

    Friend ReadOnly Property LicStatus() As LicenseStatus
        Get
            Return status
        End Get
    End Property

    ''' <summary>
    ''' True once GETIN has finished, so each slide runs only from the opposite state and a repeated
    ''' call does nothing.
    ''' </summary>
    Private IsOpening As Boolean = False
    Public Sub GETIN()
        If Not IsOpening Then
            Me.Left = My.Computer.Screen.WorkingArea.Width
            Me.Top = My.Computer.Screen.WorkingArea.Height - Me.Height - 3

            ' Adding 0.1 ten times gives a double just under 1, so the loop makes eleven steps;
            ' for a form 300 wide the last step puts Left at WorkingArea.Width - 303, a 3-pixel
            ' margin matching the Top offset.
            Dim i As Double = 0.0
            While i <= 1
                System.Threading.Thread.Sleep(10)
                Me.Left = My.Computer.Screen.WorkingArea.Width - (CInt((Me.Width + 3) * i))
                Me.Top = My.Computer.Screen.WorkingArea.Height - Me.Height - 3
                Me.Refresh()
                i += 0.1
            End While
            IsOpening = True
        End If
    End Sub
    Public Sub GETOUT()
        If IsOpening Then
            Me.Left = My.Computer.Screen.WorkingArea.Width - Me.Width - 3
            Me.Top = My.Computer.Screen.WorkingArea.Height - Me.Height - 3

            Dim i As Double = 0.0
            While i <= 1
                System.Threading.Thread.Sleep(10)
                ' Abs(1 - i) runs from 1 down to about 0, reversing GETIN until Left reaches the
                ' working-area width and the form is off-screen.
                Me.Left = My.Computer.Screen.WorkingArea.Width - (CInt((Me.Width + 3) * System.Math.Abs(1 - i)))
                Me.Top = My.Computer.Screen.WorkingArea.Height - Me.Height - 3
                Me.Refresh()
                i += 0.1
            End While
            IsOpening = False
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Guards uiStage, which SetStage writes from worker threads and the UI thread while
    ''' bwUpdaterUI reads it.
    ''' </summary>
    Private uiLock As New Object
    Private uiStage As UIStage = UIStage.Starting

    ''' <summary>
    ''' Shared slot that ExecuteSub reads on the UI thread; Invoke blocks until the call finishes,
    ''' so each assignment is consumed before the next one.
    ''' </summary>
    Private SubProcedure As SubDelegate = Nothing

    Private Delegate Sub SubDelegate()
    Private Delegate Sub SetPercentage(ByRef sender As PictureBox, ByVal val As Double)
    Private Delegate Sub SetBoolean(ByRef sender As PictureBox, ByVal val As Boolean)
    Private Delegate Sub SetText(ByRef sender As Label, ByVal val As String)

    ''' <summary>
    ''' ObjectDisposedException is swallowed here and in the other helpers, so a worker still
    ''' running after the form has closed ends quietly.
    ''' </summary>
    Private Sub ExecuteSub()
        Try
            If InvokeRequired Then
                Dim d As New SubDelegate(AddressOf ExecuteSub)
                Invoke(d)
            Else
                If SubProcedure IsNot Nothing Then
                    SubProcedure.Invoke()
                End If
            End If
        Catch ex As ObjectDisposedException
        End Try
    End Sub
    Private Sub PictureVisible(ByRef sender As PictureBox, ByVal val As Boolean)
        Try
            ' Asks the form, not the picture: a picture that was never shown has no handle yet, so
            ' it would not ask for Invoke and its window would be made on the worker thread.
            If InvokeRequired Then
                Dim d As New SetBoolean(AddressOf PictureVisible)
                Invoke(d, New Object() {sender, val})
            Else
                sender.Visible = val
            End If
        Catch ex As ObjectDisposedException
        End Try
    End Sub
    Private Sub ProgressPercentage(ByRef sender As PictureBox, ByVal val As Double)
        Try
            If sender.InvokeRequired Then
                Dim d As New SetPercentage(AddressOf ProgressPercentage)
                Invoke(d, New Object() {sender, val})
            Else
                ' Maps a fraction onto the 300-pixel bar: 0.5 gives 150, 1.4 is clamped to 300,
                ' and -0.2 or 0 gives 0.
                Select Case val
                    Case Is <= 0
                        sender.Width = 0
                    Case 0 To 1
                        sender.Width = CInt((val * 300))
                    Case Is > 1
                        sender.Width = 300
                End Select
            End If
        Catch ex As ObjectDisposedException
        End Try
    End Sub
    Private Sub SetLabelText(ByRef sender As Label, ByVal val As String)
        Try
            If sender.InvokeRequired Then
                Dim d As New SetText(AddressOf SetLabelText)
                Invoke(d, New Object() {sender, val})
            Else
                sender.Text = val
            End If
        Catch ex As ObjectDisposedException
        End Try
    End Sub
    ''' <summary>
    ''' Serves both providers. With value 3 and max 12 the bar becomes 0.25 × 300 = 75; a max of
    ''' zero or less leaves the bar unchanged, and an empty status keeps the old text. Refresh and
    ''' DoEvents run on whichever thread raised the event.
    ''' </summary>
    Private Sub UpdateStatus(ByVal value As Integer, ByVal max As Integer, ByVal status As String) Handles upd.UpdateStatus, lic.UpdateStatus
        If max > 0 Then
            ProgressPercentage(picProgress, value / max)
        End If
        If Not String.IsNullOrEmpty(status) Then
            SetLabelText(lblStatus, status)
        End If
        Me.Refresh()
        Application.DoEvents()
    End Sub

    Private Sub bwUpdaterUI_DoWork(ByVal sender As Object, _
                                   ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwUpdaterUI.DoWork
        Dim running As Boolean = True

        Do
            Dim stage As UIStage

            SyncLock uiLock
                stage = uiStage
            End SyncLock

            ' Toggling the current stage's icon on each 500 ms pass makes it blink once a second,
            ' while icons of earlier stages are forced visible.
            Select Case stage
                Case UIStage.Starting
                    PictureVisible(picLicensing, False)
                    PictureVisible(picUpdating, False)
                    PictureVisible(picLaunching, False)

                    SubProcedure = AddressOf picLicensing.Refresh : ExecuteSub()
                    SubProcedure = AddressOf picUpdating.Refresh : ExecuteSub()
                    SubProcedure = AddressOf picLaunching.Refresh : ExecuteSub()
                Case UIStage.Licensing
                    ' Visible is read here directly on the worker thread; only the write is
                    ' marshalled.
                    PictureVisible(picLicensing, Not picLicensing.Visible)
                    SubProcedure = AddressOf picLicensing.Refresh : ExecuteSub()
                Case UIStage.Updating
                    PictureVisible(picLicensing, True)
                    PictureVisible(picUpdating, Not picUpdating.Visible)
                    SubProcedure = AddressOf picUpdating.Refresh : ExecuteSub()
                Case UIStage.Launching
                    SetLabelText(lblStatus, IAPMessagesManager.GetMessage("F001"))
                    PictureVisible(picLicensing, True)
                    PictureVisible(picUpdating, True)
                    PictureVisible(picLaunching, Not picLaunching.Visible)
                    SubProcedure = AddressOf picLaunching.Refresh : ExecuteSub()
                ' The loop ends after one more 500 ms sleep.
                Case UIStage.Terminating
                    running = False
            End Select

            System.Threading.Thread.Sleep(500)
        Loop While running
    End Sub
    Private Sub bwUpdaterUI_RunWorkerCompleted(ByVal sender As Object, _
                                               ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwUpdaterUI.RunWorkerCompleted
    End Sub

    Private Sub SetStage(ByVal stage As UIStage)
        SyncLock uiLock
            uiStage = stage
        End SyncLock
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Pixels in the back colour are drawn transparent, so only the form's other content shows.
        TransparencyKey = BackColor
        ' A shared setting that switches off the cross-thread check for every control in the
        ' process, not just this form.
        Control.CheckForIllegalCrossThreadCalls = False

        Dim v As Version = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version()
        ' Shows Major.Minor.Build only; Revision is left out.
        Label3.Text = ("Alberix Application Provider v" & v.Major.ToString() & "." & v.Minor.ToString() & "." & v.Build.ToString())

        ' The stage is set before the UI worker starts, so its first pass hides all three icons;
        ' GETIN blocks the UI thread while it slides in.
        SetStage(UIStage.Starting)
        GETIN()
        bwUpdaterUI.RunWorkerAsync()

        IAPManager.WriteLog("Starting frmMain")
    End Sub

    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' A process whose assembly name matches upd.IAPProcess is the updater and runs bwUpgrade;
        ' any other runs licensing.
        If My.Application.Info.AssemblyName.Equals(upd.IAPProcess) Then
            IAPManager.WriteLog("running upgrade async")
            bwUpgrade.RunWorkerAsync()
        Else
            IAPManager.WriteLog("running licensing async")
            bwLicense.RunWorkerAsync()
        End If

        Me.Refresh()
    End Sub

    ''' <summary>
    ''' lm must be assigned before the form is shown. Otherwise the exception goes to
    ''' RunWorkerCompleted as e.Error, which that handler ignores, and the form still closes.
    ''' </summary>
    Private Sub bwLicense_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwLicense.DoWork
        SetStage(UIStage.Licensing)
        If lm IsNot Nothing Then
            IAPManager.WriteLog("validating license...")
            status = lic.Start(lm)
            IAPManager.WriteLog("license with status " & status.Status.ToString())

            ' Updates run only when updates are Active and the license is Valid or Demo; every
            ' outcome still reaches Launching.
            If status.Updates = eUpdateStatus.Active Then
                Select Case status.Status
                    Case eLicenseStatus.Valid, eLicenseStatus.Demo
                        SetStage(UIStage.Updating)
                        IAPManager.WriteLog("updates are active and verifying updates...")
                        upd.Start(lm, lic.License)
                End Select
            End If
            SetStage(UIStage.Launching)
            ' Holds the worker for two seconds so the Launching icon blinks and the launch message
            ' is seen before the form closes.
            System.Threading.Thread.Sleep(2000)
        Else
            Throw New Exception("Missing ILicenseManager object")
        End If
    End Sub
    Private Sub bwLicense_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwLicense.RunWorkerCompleted
        ' Runs on the UI thread after the work ends and stops the polling loop before the
        ' slide-out.
        SetStage(UIStage.Terminating)
        IAPManager.WriteLog("end licensing")
        GETOUT()
        Me.Close()
    End Sub

    Private Sub bwUpgrade_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwUpgrade.DoWork
        SetStage(UIStage.Updating)
        IAPManager.WriteLog("updating...")
        upd.PerformUpdate()
        SetStage(UIStage.Launching)
        System.Threading.Thread.Sleep(2000)
    End Sub
    Private Sub bwUpgrade_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwUpgrade.RunWorkerCompleted
        IAPManager.WriteLog("end updating")
        ' The update error is logged only; the restart below is attempted anyway.
        If e.Error IsNot Nothing Then IAPManager.WriteLog("update error: " & e.Error.Message)
        Try
            ' With no command-line arguments, the index fails inside the Try, the failure is
            ' logged, and shutdown continues.
            IAPManager.WriteLog("restarting application '" & My.Application.CommandLineArgs(0) & "'")

            Dim fInfo As New FileInfo(My.Application.CommandLineArgs(0))

            ' Only an existing file with a .exe extension, matched case-insensitively, is started,
            ' with its own folder as the working directory.
            If fInfo.Exists AndAlso fInfo.Extension.ToLower().Equals(".exe") Then
                Dim pInfo As New ProcessStartInfo
                With pInfo
                    .WorkingDirectory = fInfo.DirectoryName
                    .FileName = fInfo.FullName
                End With
                Process.Start(pInfo)
                ' Blocks the UI thread for two seconds after the new process starts, before the
                ' slide-out.
                System.Threading.Thread.Sleep(2000)
            End If
        Catch ex As Exception
            IAPManager.WriteLog("when restarting application: " & ex.Message)
        End Try


        SetStage(UIStage.Terminating)
        GETOUT()
        ' The End statement that follows stops the whole process at once, so nothing runs after
        ' this handler.
        Me.Close()
        End
    End Sub
End Class
