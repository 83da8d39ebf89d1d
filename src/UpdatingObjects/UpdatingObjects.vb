Namespace UpdatingObjects
    ''' <summary>
    ''' Keeps a copy of one file taken before it is overwritten, so the file can be restored if the
    ''' update fails.
    ''' </summary>
    Friend Class RollbackFileInfo

        Private OriginalFilename As String = ""
        Private TempFileName As String = ""

        Public Sub New(originalFileName As String, tempRepository As String)
            Me.OriginalFilename = originalFileName
            If tempRepository.EndsWith("\") Then
                ' The snapshot name is the current tick count in hex plus ".iap", so two snapshots
                ' taken at different moments get different names in the same folder.
                TempFileName = tempRepository & Now.Ticks.ToString("X") & ".iap"
            Else
                TempFileName = tempRepository & "\" & Now.Ticks.ToString("X") & ".iap"
            End If

            ' Creates the rollback folder if needed, so the copy below does not fail on a missing
            ' directory.
            Dim t As New IO.FileInfo(TempFileName)
            If Not t.Directory.Exists Then
                t.Directory.Create()
            End If

            IO.File.Copy(originalFileName, TempFileName, True)
            t = Nothing
            ' The half-second pause also moves Now.Ticks forward, so a snapshot made right after
            ' this one gets a different name.
            Threading.Thread.Sleep(500)
        End Sub

        Public Sub Rollback()
            IAPManager.WriteLog("Rolling back file '" & OriginalFilename & "'")
            Dim oCrc As String = Utils.Files.GenerateCRC(OriginalFilename)
            Dim tCrc As String = Utils.Files.GenerateCRC(TempFileName)
            ' Equal CRCs mean the file still holds its pre-update content, so no copy is needed;
            ' otherwise the snapshot is copied back over the file.
            If tCrc.Equals(oCrc) Then
                IAPManager.WriteLog("CRC check says that no rollback is need for '" & OriginalFilename & "'")
            Else
                IAPManager.WriteLog("CRC check indicates the need to rollback '" & OriginalFilename & "'")
                IO.File.Copy(TempFileName, OriginalFilename, True)
            End If
        End Sub

    End Class

    Public Class UpdateNotifyArgs
        Public Message As eMessages
    End Class

    Friend Class UpdatePackage

        ''' <summary>
        ''' Declared without a type, this field holds an Object; LoadPackage stores a Long in it.
        ''' </summary>
        Public PACKAGEID
        Public TITLE As String
        Public ACTIVE As Boolean
        Public MANDATORY As Boolean = False
        Public FEATURES As String = ""
        Public FILES As New List(Of UpdatePackageFile)
        ''' <summary>
        ''' Holds the DataSet of the last load; PackageBody serialises it, so SavePackage has
        ''' content only after a LoadPackage call.
        ''' </summary>
        Private ds As DataSet = Nothing


        ''' <summary>
        ''' Shared by all instances, so reading and writing package files never overlap across
        ''' packages.
        ''' </summary>
        Private Shared _lock As New Object

        Public Function LoadPackage(ByRef ds As DataSet) As Boolean
            Dim success As Boolean = True
            Me.ds = ds
            ' A Nothing DataSet or one with no tables skips the parse and still returns True with
            ' FILES left as it was.
            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                Try
                    Dim dtm As DataTable = Me.ds.Tables(0)
                    ' Table 0 holds the package header and table 1 the file list. A set with only
                    ' one table throws here, and the catch returns False.
                    Dim dtr As DataTable = Me.ds.Tables(1)

                    Dim drm As DataRow = dtm.Rows(0)

                    Dim sPACKID As String = Utils.DataRows.Value(drm, "PACKAGEID")
                    Dim lPACKID As Long = PACKAGEID   '(just for preserve the type.. long in this case)
                    ' TryParse sets lPACKID to 0 when the text is not a number, so a bad id
                    ' becomes 0 rather than an error.
                    Long.TryParse(sPACKID, lPACKID)   'Try convert (just in case)
                    PACKAGEID = lPACKID

                    TITLE = Utils.DataRows.Value(drm, "TITLE")
                    ' Boolean.TryParse leaves False on unreadable text, so a missing or malformed
                    ' flag reads as inactive or not mandatory.
                    Boolean.TryParse(Utils.DataRows.Value(drm, "ACTIVE"), ACTIVE)
                    Boolean.TryParse(Utils.DataRows.Value(drm, "MANDATORY"), MANDATORY)
                    FEATURES = Utils.DataRows.Value(drm, "FEATURES")

                    ' Clearing first means a reload replaces the file list instead of appending to
                    ' it.
                    FILES.Clear()
                    Dim f As UpdatePackageFile
                    For Each dfr As DataRow In dtr.Rows
                        f = New UpdatePackageFile
                        With f
                            ' FILEID and FILEDATE fall back to 0 and DateTime.MinValue when their
                            ' text does not parse.
                            Long.TryParse(Utils.DataRows.Value(dfr, "FILEID"), .FILEID)
                            DateTime.TryParse(Utils.DataRows.Value(dfr, "FILEDATE"), .FILEDATE)
                            .LOCALPATH = Utils.DataRows.Value(dfr, "LOCALPATH")
                            .REPOSITORY = Utils.DataRows.Value(dfr, "REPOSITORY")
                            .CHECKSUM = Utils.DataRows.Value(dfr, "CHECKSUM")
                        End With
                        FILES.Add(f)
                    Next

                Catch ex As Exception
                    success = False
                End Try

            End If
            Return success
        End Function

        Public Function LoadPackage(filename As String) As Boolean
            Dim success As Boolean = True
            SyncLock _lock
                Try
                    Dim strxml As String
                    ' The package file is encrypted text; it is decrypted to XML, read into a
                    ' DataSet and handed to the DataSet overload. Any failure along the way, such
                    ' as a missing file, returns False.
                    Using sr As New IO.StreamReader(filename, True)
                        strxml = Utils.SecurityProvider.Decrypt(sr.ReadToEnd)
                    End Using

                    Dim tr As IO.TextReader = New IO.StringReader(strxml)
                    Dim ds As New DataSet
                    ds.ReadXml(tr)
                    success = LoadPackage(ds)
                Catch ex As Exception
                    success = False
                End Try
            End SyncLock

            Return success
        End Function

        Private Function PackageBody() As String
            ' Throws when no DataSet has been loaded; SavePackage catches that and returns False.
            Return Utils.SecurityProvider.Encrypt(ds.GetXml)
        End Function

        Public Function SavePackage(filename As String) As Boolean
            Dim success As Boolean = True
            SyncLock _lock

                Try
                    ' Opens with append set to False, so an existing package file is overwritten.
                    Using sw As New IO.StreamWriter(filename, False, System.Text.Encoding.UTF8)
                        With sw
                            .Write(PackageBody)
                            .Flush()
                            .Close()
                        End With
                    End Using

                Catch ex As Exception
                    success = False
                End Try
            End SyncLock

            Return success
        End Function

    End Class

    Friend Class UpdatePackageFile
        Public FILEID As Long
        Public REPOSITORY As String
        Public LOCALPATH As String
        Public FILEDATE As DateTime
        Public CHECKSUM As String
    End Class

    Friend Class UpdatingProvider

        Public Event UpdateStatus(value As Integer, max As Integer, status As String)

        Public ReleaseKey As String = ""
        Public Filter As String = ""
        ''' <summary>
        ''' Maps each file's download token to the snapshot taken before that file was overwritten;
        ''' ExecuteRollback walks it to restore files.
        ''' </summary>
        Private RollbackList As New Dictionary(Of String, RollbackFileInfo)

        Private IAPRollbackFolder As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\IAPRollback\"

        ''' <summary>
        ''' The update package is written here, in the user temp folder, by the host process and
        ''' read back by PerformUpdate.
        ''' </summary>
        Private IAPFile As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\Alberix.IAP.iap"
        Private IAPUpdater As String = "Alberix.IAP.exe"
        ''' <summary>
        ''' "Alberix.IAP", the process name used to find and kill leftover updater instances.
        ''' </summary>
        Public IAPProcess As String = IAPUpdater.Replace(".exe", "")

        Private _tempFolder As String = "_IAPTMP_\"

        Private applicationFolder As String = My.Application.Info.DirectoryPath & "\"      'Folder where my application (this dll) is installed
        ''' <summary>
        ''' The updater is copied into this subfolder of the application folder and run from there.
        ''' </summary>
        Private updateFolder As String = applicationFolder & _tempFolder

        ''' <summary>
        ''' The lock file exists only while PerformUpdate is running; DoUpdate refuses to start
        ''' while it is present.
        ''' </summary>
        Private lockFile As String = applicationFolder & "IAP.upd"              'Simple file to mark if the application is already in use.

        ''' <summary>
        ''' This sub is used to initiate the update routine.
        ''' Also responsable for clean all environment.
        ''' </summary>
        Friend Sub Start(ByRef lm As [Interface].ILicenseManager, ByRef lic As LicensingObjects.LicenseInfo)
            'Normal get update list process

            'clean old processes
            Dim bCleanProc As Boolean = CleanProcesses(IAPProcess)
            ' Any leftover updater process is killed before a new package is written.
            IAPManager.WriteLog(String.Format("Cleaning process ({0}) = {1}", IAPProcess, bCleanProc))

            'clean old iap file
            Dim bDeleteIAPFile As Boolean = DeleteIAPFile()
            ' The old package file is removed so a stale package is never installed.
            IAPManager.WriteLog(String.Format("Deleting iap file = {0}", bDeleteIAPFile))

            'Got into update process ONLY if CleanProcesses and DeleteIAPFile is everything ok
            If bCleanProc And bDeleteIAPFile Then

                IAPManager.WriteLog("Getting update list...")

                ' GetUpdateList swallows service errors and returns an empty package, so a failed
                ' request looks the same as having no updates and leaves this method without doing
                ' anything more.
                RaiseEvent UpdateStatus(100, 100, IAPMessagesManager.GetMessage("U001"))
                Dim pack As UpdatePackage = GetUpdateList(lic)
                If pack.FILES.Count > 0 Then
                    'if the exists files online to updt
                    IAPManager.WriteLog(String.Format("Files available = {0}", pack.FILES.Count))
                    IAPManager.WriteLog("Checking need for updates...")
                    ' An update is needed when any listed file is missing locally or has a
                    ' different CRC.
                    If NeedUpdate(pack) Then
                        'if need update.. do save the file to execute
                        IAPManager.WriteLog("Update need... creating iap")
                        ' A failed save is only logged; the flow still goes on to ask about or
                        ' start the update.
                        Dim saved As Boolean = CreateIAPFile(pack)
                        If saved Then
                            IAPManager.WriteLog("Iap created.")
                        Else
                            IAPManager.WriteLog("Iap creation error.")
                        End If

                        ' For a mandatory package, a refusal ends the application through the
                        ' host's TerminateApplication, with End as a backstop.
                        If pack.MANDATORY Then
                            'if update is mandatory, force the update without wait the consent.
                            If lm.DesireMandatoryUpdates() Then
                                IAPManager.WriteLog("User accept mandatory updates.")
                                DoUpdate(lm)
                            Else
                                'User rejected mandatory update.
                                '   1. Notify
                                '   2. Terminate Application
                                IAPManager.WriteLog("User refused mandatory updates! Terminating aplication.")
                                lm.TerminateApplication()
                                End
                            End If
                        Else
                            IAPManager.WriteLog("Notifying non mandatory updates.")
                            'only notify exit. user can click in update link later.
                            lm.HasUpdates(AddressOf DoUpdate)
                        End If

                    Else
                        'if dont need update... clean workspace
                        IAPManager.WriteLog("Dont need updates.")
                        ' Nothing to install, so any leftover lock file is removed.
                        CleanWorkspace()
                    End If
                End If
            Else
                'Error on cleaning process and deleting the update file.
                MessageBox.Show("could not delete iap file")
            End If
        End Sub

        ''' <summary>
        ''' Returns False if any matching process could not be killed; the remaining processes are
        ''' still tried.
        ''' </summary>
        Private Function CleanProcesses(processName As String) As Boolean
            Dim success As Boolean = True
            Dim p() As Process = Process.GetProcessesByName(processName)
            For Each pl As Process In p
                Try
                    pl.Kill()
                Catch ex As Exception
                    success = False
                End Try
            Next
            Return success
        End Function

        Private Function DeleteIAPFile() As Boolean
            Dim success As Boolean = True
            ' A missing file counts as success.
            If IO.File.Exists(Me.IAPFile) Then
                Try
                    IO.File.Delete(Me.IAPFile)
                Catch ex As Exception
                    success = False
                End Try
            End If

            Return success
        End Function

        Private Function CreateIAPFile(ByRef uPack As UpdatePackage) As Boolean
            Return uPack.SavePackage(Me.IAPFile)
        End Function

        Private Function GetUpdateList(ByRef lic As LicensingObjects.LicenseInfo) As UpdatePackage

            Dim uPack As New UpdatePackage

            Try
                Dim ds As DataSet = IAPService.GetUpdateList(lic, Me.ReleaseKey, Me.Filter)
                uPack.LoadPackage(ds)
            Catch ex As Exception
            End Try

            Return uPack
        End Function

        Private Function NeedUpdate(ByRef uPack As UpdatePackage) As Boolean
            Dim success As Boolean = False
            For Each uf As UpdatePackageFile In uPack.FILES
                ' Joins the application folder and LOCALPATH with exactly one backslash whether or
                ' not LOCALPATH starts with one.
                Dim f As String = applicationFolder.TrimEnd("\") & "\" & uf.LOCALPATH.TrimStart("\")
                Dim cs As String
                If IO.File.Exists(f) Then
                    cs = Utils.Files.GenerateCRC(f)
                    ' The loop does not stop at the first change, but one missing or changed file
                    ' is enough to return True.
                    If Not cs.Equals(uf.CHECKSUM) Then
                        success = True
                    End If
                Else
                    success = True
                End If
            Next
            Return success
        End Function

        Friend Sub LaunchInstaller()
            ' Runs the updater copy placed in the temporary folder by SetupWorkspace.
            Dim ProgramFileName As String = updateFolder & Me.IAPUpdater
            ' The entry assembly is the host's exe; under Mono the main module is the runtime itself.
            Dim Args As String = """" & System.Reflection.Assembly.GetEntryAssembly().Location & """ """ & System.Diagnostics.Process.GetCurrentProcess.ProcessName & """"
            ' A full path: under Mono the new process changes to this folder without mapping "\".
            Utils.Processes.StartProcessWithPrivileges(ProgramFileName, Args, IO.Path.GetFullPath(updateFolder))
        End Sub

        Public Sub DoUpdate(ByRef lm As [Interface].ILicenseManager)

            ' A lock file seen in any of three checks over about one second means another update
            ' is running, so the host is told and nothing else happens.
            If IsAlreadyUpdating() Then
                'STOP and notify
                'Logging is disabled.

                Dim notify As New UpdateNotifyArgs
                notify.Message = eMessages.Application_Already_Updating
                lm.UpdateNotify(notify) 'Send a message to the hosted apps.
                Exit Sub
            Else
                IAPManager.WriteLog("Application isn't on update by others.")
            End If

            ' The workspace has to be prepared before launching. If preparation fails, for example
            ' because the folder cannot be written, the host is notified and the application is
            ' restarted with elevated privileges.
            If Me.SetupWorkspace() Then
                IAPManager.WriteLog("Setup workspace. launching installer...")
                Me.LaunchInstaller()
            Else
                IAPManager.WriteLog("Couldn't setup workspace, requesting privileges...")

                'ERROR on Workspace setup
                '   1.  log current session and shutdown.
                '   2.  Restart the same aplication with privileges
                Dim notify As New UpdateNotifyArgs
                notify.Message = eMessages.Privilege_Request_To_Start_Application
                lm.UpdateNotify(notify)
                RequestPrivileges()
                Exit Sub
            End If
        End Sub

        Private Sub RequestPrivileges()
            Utils.Processes.RestartWithPrivileges()
        End Sub

        Public Sub PerformUpdate()

            ' When this runs from the updater copy, DirectoryPath is the temporary folder.
            ' Removing "_IAPTMP_\" from the application folder gives its parent: for example,
            ' C:\App\_IAPTMP_\ becomes C:\App\. The lock file is then placed back in the real
            ' application folder.
            updateFolder = My.Application.Info.DirectoryPath & "\"      'Folder where my application (this dll) is installed
            applicationFolder = applicationFolder.Replace(_tempFolder, "")
            lockFile = applicationFolder & "IAP.upd"              'Simple file to mark if the application is already in use.

            'Start doing the update: create LOCK file with any content
            IAPManager.WriteLog("Creating lock...")
            Lock_Create()

            'Creating Rollback process
            IAPManager.WriteLog("Setting up rollback folder...")
            ' Rollback has to be set up before the pack is loaded or any file is touched. If it
            ' cannot be, no file is changed.
            If Me.SetupRollback() Then

                IAPManager.WriteLog("Rollback folder OK.")

                'loading update pack
                Dim pack As New UpdatePackage
                IAPManager.WriteLog("Loading pack...")
                If pack.LoadPackage(Me.IAPFile) Then

                    IAPManager.WriteLog("Pack loaded. Processing pack...")
                    'Pack loaded: keep a backup of each file to update, then change the file
                    If ProcessPack(pack) Then
                        IAPManager.WriteLog("Update complete!")
                        RaiseEvent UpdateStatus(100, 100, IAPMessagesManager.GetMessage("U002"))
                    Else
                        'Rolling back on error
                        If ExecuteRollback() Then
                            IAPManager.WriteLog("Rollback complete.")
                            RaiseEvent UpdateStatus(0, 100, IAPMessagesManager.GetMessage("U003"))
                            ' The five-second pauses after each failure keep the status message
                            ' visible before the workspace is cleaned.
                            Threading.Thread.Sleep(5000)
                        Else
                            IAPManager.WriteLog("Rollback incomplete.")
                            'ERR: Unable to rollback!
                            RaiseEvent UpdateStatus(0, 100, IAPMessagesManager.GetMessage("U004"))
                            Threading.Thread.Sleep(5000)
                        End If
                    End If

                Else
                    IAPManager.WriteLog("Pack not found!")
                    'ERR on loading update pack, the file isn't found
                    RaiseEvent UpdateStatus(0, 100, IAPMessagesManager.GetMessage("U005"))
                    Threading.Thread.Sleep(5000)
                End If

            Else
                IAPManager.WriteLog("Couldn't create a restauring point.")
                'ERR: can't setup rollback directory.
                RaiseEvent UpdateStatus(0, 100, IAPMessagesManager.GetMessage("U006"))
                Threading.Thread.Sleep(5000)
            End If

            'Clean workspace
            IAPManager.WriteLog("Cleaning workspace...")
            ' This runs on every path, so the lock is released whether the update succeeded, was
            ' rolled back, or never started.
            CleanWorkspace()
            IAPManager.WriteLog("Workspace deleted.")
        End Sub

        Private Function SetupWorkspace() As Boolean
            Dim success As Boolean = True
            'ensure that the old version is cleaned
            If (IO.Directory.Exists(Me.updateFolder)) Then
                Try
                    ' Any earlier workspace is deleted recursively so no files from an older
                    ' update remain.
                    IO.Directory.Delete(Me.updateFolder, True)
                Catch ex As Exception
                    success = False
                End Try
            End If

            If success Then
                Try

                    IO.Directory.CreateDirectory(updateFolder)

                    Dim exeorig As String = applicationFolder & IAPUpdater
                    Dim exefilename As String = updateFolder & IAPUpdater

                    ' Runs the updater from a copy, so the file in the application folder is not
                    ' the one executing and can itself be replaced.
                    IO.File.Copy(exeorig, exefilename, True)

                Catch ex As Exception
                    IAPManager.WriteLog("workspace " & ex.Message)
                    success = False
                End Try
            End If

            Return success
        End Function

        Private Function IsAlreadyUpdating() As Boolean
            Dim success As Boolean = False
            ' Each check is combined with Or, so a lock seen at any of the three moments makes the
            ' result True.
            success = Lock_Exists() Or success
            System.Threading.Thread.Sleep(500)
            success = Lock_Exists() Or success
            System.Threading.Thread.Sleep(500)
            success = Lock_Exists() Or success
            Return success
        End Function

        Private Sub CleanWorkspace()
            IAPManager.WriteLog("Cleaning lock " & lockFile)
            Lock_Delete()
        End Sub

        Private Function SetupRollback() As Boolean
            Dim success As Boolean = True
            ' Starting a new update discards the snapshots of the previous one along with its
            ' folder.
            RollbackList.Clear()

            Try
                If IO.Directory.Exists(IAPRollbackFolder) Then
                    IO.Directory.Delete(IAPRollbackFolder, True)
                End If

                IO.Directory.CreateDirectory(IAPRollbackFolder)

            Catch ex As Exception
                success = False
            End Try

            Return success
        End Function

        Private Function ExecuteRollback() As Boolean
            Dim success As Boolean = True
            Try
                ' If the rollback folder no longer exists, nothing is restored and True is
                ' returned.
                If IO.Directory.Exists(IAPRollbackFolder) Then

                    For Each rd As RollbackFileInfo In RollbackList.Values
                        Try
                            ' A failure on one file is recorded but does not stop the remaining
                            ' files from being restored.
                            rd.Rollback()
                        Catch ex As Exception
                            success = False
                        End Try
                    Next

                End If
            Catch ex As Exception
                success = False
            End Try
            Return success
        End Function


        Private Function ProcessPack(uPack As UpdatePackage) As Boolean
            Dim success As Boolean = True
            Dim ct = 0

            For Each uf As UpdatePackageFile In uPack.FILES
                IAPManager.WriteLog("Downloading " & uf.LOCALPATH & " ...")
                RaiseEvent UpdateStatus(ct, uPack.FILES.Count, IAPMessagesManager.GetMessage("U007") & " " & uf.LOCALPATH)

                'Download file
                Dim trying As Byte = 0
                Dim iterationSuccess As Boolean = True
                ' The token is fixed before the retry loop, so all attempts for one file reuse the
                ' same temporary name and the same rollback key.
                Dim token As String = GetUniqueFileName()
                Do
                    If Not iterationSuccess Then
                        'wait 1 sec before re-try
                        System.Threading.Thread.Sleep(1000)
                    End If

                    iterationSuccess = ProcessFile(uf, token)
                    If iterationSuccess Then Exit Do
                    trying = trying + 1
                Loop While trying < 3

                If Not iterationSuccess Then
                    ' One failed file makes the whole pack fail, but the remaining files are still
                    ' processed.
                    success = False    'overall success... if at some moment be failed, report that
                End If
                IAPManager.WriteLog("Download " & uf.LOCALPATH & " " & IIf(iterationSuccess, "OK", "ERROR") & " ...")

                ct = ct + 1  'for progres bar
            Next

            Return success
        End Function

        Private Function GetUniqueFileName() As String
            ' The 100 ms pause moves the tick count forward, so consecutive tokens differ.
            System.Threading.Thread.Sleep(100)
            Return Now.Ticks.ToString("X") & ".iap"
        End Function

        Private Function ProcessFile(ByRef f As UpdatePackageFile, filetoken As String) As Boolean
            Dim success As Boolean = True
            Dim tempFileName As String = updateFolder & filetoken
            Dim destFile As String
            If f.LOCALPATH.StartsWith("\") Then
                ' A leading backslash is dropped, so "\bin\a.dll" and "bin\a.dll" both resolve
                ' under the application folder.
                destFile = applicationFolder & f.LOCALPATH.Substring(1)
            Else
                destFile = applicationFolder & f.LOCALPATH
            End If

            ' Paths that resolve outside the application folder, such as through "..\", are
            ' refused before anything is downloaded or written.
            If Not IsInsideApplicationFolder(destFile) Then
                IAPManager.WriteLog("Error processing file " & f.LOCALPATH & " -> path outside application folder")
                Return False
            End If

            Dim downlFile As Boolean = True
            RaiseEvent UpdateStatus(0, 0, IAPMessagesManager.GetMessage("U008") & " " & f.LOCALPATH)
            If IO.File.Exists(destFile) Then
                'Have a file with the same name. check the cs to determine the need to download

                Try
                    ' A file that already has the expected CRC is not downloaded, and the method
                    ' returns True.
                    downlFile = Not Utils.Files.GenerateCRC(destFile) = f.CHECKSUM
                Catch ex As Exception
                    IAPManager.WriteLog("Error processing file " & f.LOCALPATH & " -> " & ex.Message)
                    Return False
                End Try

            End If

            If downlFile Then
                Dim wc As New System.Net.WebClient
                Try
                    RaiseEvent UpdateStatus(0, 0, IAPMessagesManager.GetMessage("U009") & " " & f.LOCALPATH)

                    Dim fi As New IO.FileInfo(tempFileName)
                    If Not fi.Directory.Exists Then fi.Directory.Create()
                    wc.DownloadFile(f.REPOSITORY, tempFileName)
                    ' The downloaded file must match the package checksum before it may replace
                    ' anything.
                    If Not Utils.Files.GenerateCRC(tempFileName).Equals(f.CHECKSUM) Then
                        Throw New Exception("IAP Update, checksum mismatch")
                    End If
                    fi.CreationTime = f.FILEDATE
                    fi.LastWriteTime = f.FILEDATE
                    fi = Nothing

                    fi = New IO.FileInfo(destFile)
                    If Not fi.Directory.Exists Then fi.Directory.Create()
                    fi = Nothing

                    If (IO.File.Exists(destFile)) Then
                        'make a rollback file
                        Dim rb As New RollbackFileInfo(destFile, IAPRollbackFolder)
                        If Not RollbackList.ContainsKey(filetoken) Then
                            RollbackList.Add(filetoken, rb)
                        End If
                    End If

                    ' MoveFile copies the downloaded file over the destination; the temporary file
                    ' is then deleted here.
                    If Not MoveFile(tempFileName, destFile) Then
                        Throw New Exception("IAP Updade, Unable to move file")
                    Else
                        IO.File.Delete(tempFileName)
                        success = True
                    End If

                Catch ex As Exception
                    IAPManager.WriteLog("Error processing file " & f.LOCALPATH & " -> " & ex.Message)
                    success = False
                Finally
                    wc.Dispose()
                End Try

            End If
            Return success
        End Function

        Private Function IsInsideApplicationFolder(path As String) As Boolean
            Try
                Dim baseFull As String = IO.Path.GetFullPath(applicationFolder)
                If Not baseFull.EndsWith(IO.Path.DirectorySeparatorChar) Then baseFull &= IO.Path.DirectorySeparatorChar
                Dim full As String = IO.Path.GetFullPath(path)
                ' The base path ends with a separator, so a sibling such as C:\AppX is not taken
                ' as inside C:\App. Case is ignored when comparing.
                Return full.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Copies rather than moves, overwriting the destination. On failure it retries every 500
        ''' ms, up to 21 attempts in all, about ten seconds, which gives a file that is still locked
        ''' time to be released.
        ''' </summary>
        Private Function MoveFile(tempFileName As String, destFile As String, Optional Trys As Integer = 0) As Boolean
            Try
                IO.File.Copy(tempFileName, destFile, True)
                Return True
            Catch ex As Exception
                IAPManager.WriteLog("movefile " & ex.Message)

                If Trys < 20 Then
                    Threading.Thread.Sleep(500)
                    Return MoveFile(tempFileName, destFile, Trys + 1)
                End If

                Return False
            End Try

        End Function

        Private Sub Lock_Create()
            ' Opens in append mode, so the file is created if missing and its content does not
            ' matter; only its existence is checked.
            Using sw As New IO.StreamWriter(lockFile, True)
                sw.Write("IAP:LOCK")
                sw.Close()
            End Using
        End Sub

        Private Function Lock_Exists() As Boolean
            Return IO.File.Exists(lockFile)
        End Function

        Private Sub Lock_Delete()
            If IO.File.Exists(lockFile) Then
                IO.File.Delete(lockFile)
            End If
        End Sub

    End Class

End Namespace
