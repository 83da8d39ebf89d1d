Imports System.IO
Imports System.Reflection
Imports Alberix.IAP.UpdatingObjects
Imports Alberix.IAP.Utils
Imports Xunit

''' <summary>
''' The updater program, run from _IAPTMP_\ of a host folder as the update check starts it, on a
''' pack that the project's UpdatePackage wrote into the test's temp folder.
''' </summary>
<Collection("service")>
Public Class UpdaterProgramTests

    Private ReadOnly host As String = NewFolder("host")
    Private ReadOnly updater As String = Path.Combine(host, "_IAPTMP_")
    Private ReadOnly tmp As String = NewFolder("tmp")

    Public Sub New()
        CopyProgram(host)
        Directory.CreateDirectory(updater)
        File.Copy(Path.Combine(host, "Alberix.IAP.exe"), Path.Combine(updater, "Alberix.IAP.exe"))
        File.WriteAllText(Path.Combine(updater, "pdbinfo.lck"), "")
        File.WriteAllText(Path.Combine(host, "a.txt"), "old")
    End Sub

    ''' <summary>Writes the pack: one file row for each local path, download address and checksum.</summary>
    Private Sub WritePack(files(,) As String)
        Dim ds As New DataSet
        ds.Tables.Add("PACKAGE").Columns.AddRange({New DataColumn("PACKAGEID"), New DataColumn("MANDATORY")})
        ds.Tables(0).Rows.Add("1", "true")
        ds.Tables.Add("FILES").Columns.AddRange({New DataColumn("LOCALPATH"), New DataColumn("REPOSITORY"), New DataColumn("FILEDATE"), New DataColumn("CHECKSUM")})
        For i As Integer = 0 To files.GetLength(0) - 1
            ds.Tables(1).Rows.Add(files(i, 0), files(i, 1), "2026-01-02T03:04:05", files(i, 2))
        Next
        Dim pack As New UpdatePackage
        Assert.True(pack.LoadPackage(ds))
        Assert.True(pack.SavePackage(Path.Combine(tmp, "Alberix.IAP.iap")))
    End Sub

    Private Function RunUpdater() As String
        Return Run(Path.Combine(updater, "Alberix.IAP.exe"), """" & Path.Combine(host, "ExampleHost.exe") & """ ExampleHost", tmp)
    End Function

    <Fact>
    Public Sub WithNoPackItSaysSoAndEnds()
        RunUpdater()

        Dim log As String = ReadLog(updater)
        Assert.Contains("Pack not found!", log)
        Assert.Contains("end updating", log)
    End Sub

    <Fact>
    Public Sub AFileThatFailsRollsBackTheFilesReplacedBeforeIt()
        File.WriteAllText(Path.Combine(host, "gone.txt"), "kept")
        Using service As New ServiceStandIn(ServicePort + 1)
            File.WriteAllText(Path.Combine(service.Updates, "a.txt"), "new")
            WritePack({{"a.txt", service.Url("updates/a.txt"), Files.GenerateCRC(Path.Combine(service.Updates, "a.txt"))},
                       {"gone.txt", service.Url("updates/gone.txt"), ""}})

            Dim output As String = RunUpdater()

            Assert.Contains("LicenseNotify: LocalReadError", output)
        End Using
        Dim log As String = ReadLog(updater)
        Assert.Contains("Download a.txt OK", log)
        Assert.Contains("Rollback complete.", log)
        Assert.Equal("old", File.ReadAllText(Path.Combine(host, "a.txt")))
        Assert.Equal("kept", File.ReadAllText(Path.Combine(host, "gone.txt")))
        Assert.False(File.Exists(Path.Combine(host, "IAP.upd")))
    End Sub

    <Fact>
    Public Sub AFileThatDiffersFromItsChecksumIsNotInstalled()
        Using service As New ServiceStandIn(ServicePort + 1)
            Dim served As String = Path.Combine(service.Updates, "a.txt")
            File.WriteAllText(served, "new")
            WritePack({{"a.txt", service.Url("updates/a.txt"), Files.GenerateCRC(served)}})
            File.WriteAllText(served, "changed")

            RunUpdater()
        End Using
        Assert.Contains("Download a.txt ERROR", ReadLog(updater))
        Assert.Equal("old", File.ReadAllText(Path.Combine(host, "a.txt")))
    End Sub

    <Fact>
    Public Sub ARollbackGoesOnPastAFileItCannotRestore()
        Dim upd As New UpdatingProvider
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim folder As String = CStr(GetType(UpdatingProvider).GetField("IAPRollbackFolder", flags).GetValue(upd))
        Dim list = CType(GetType(UpdatingProvider).GetField("RollbackList", flags).GetValue(upd), Dictionary(Of String, RollbackFileInfo))
        Directory.CreateDirectory(folder)
        Dim locked As String = Path.Combine(host, "locked.txt")
        File.WriteAllText(locked, "old")
        For Each f As String In {locked, Path.Combine(host, "a.txt")}
            list.Add(f, New RollbackFileInfo(f, folder))
            File.WriteAllText(f, "new")
        Next

        Using File.Open(locked, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Assert.False(CBool(GetType(UpdatingProvider).GetMethod("ExecuteRollback", flags).Invoke(upd, Nothing)))
        End Using
        Assert.Equal("old", File.ReadAllText(Path.Combine(host, "a.txt")))
    End Sub

    <Fact>
    Public Sub APathOutsideTheHostFolderIsRefused()
        Dim outside As String = "outside-" & Guid.NewGuid().ToString("N") & ".txt"
        WritePack({{"..\" & outside, New Uri(Path.Combine(host, "a.txt")).AbsoluteUri, ""}})

        RunUpdater()

        Assert.Contains("path outside application folder", ReadLog(updater))
        Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(host), outside)))
    End Sub

End Class
