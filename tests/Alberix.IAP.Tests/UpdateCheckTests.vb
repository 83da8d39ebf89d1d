Imports System.IO
Imports Alberix.IAP.UpdatingObjects
Imports Xunit

''' <summary>
''' The update check as frmMain runs it behind a Valid licence, in UpdateCheckHost started in a host
''' folder of its own, against a service stand-in that serves a folder of new files.
''' </summary>
<Collection("service")>
Public Class UpdateCheckTests

    Private Const Port As Integer = ServicePort + 1
    Private ReadOnly host As String = NewFolder("host")
    Private ReadOnly tmp As String = NewFolder("tmp")

    Public Sub New()
        CopyProgram(host, Port)
        File.WriteAllText(Path.Combine(host, "a.txt"), "old")
    End Sub

    Private Function Check(service As ServiceStandIn, answers As String) As String
        File.WriteAllText(Path.Combine(service.Updates, "a.txt"), "new")
        Return Run(Path.Combine(host, "UpdateCheckHost.exe"), "", tmp, answers)
    End Function

    Private ReadOnly Property Pack As String
        Get
            Return Path.Combine(tmp, "Alberix.IAP.iap")
        End Get
    End Property

    <Fact>
    Public Sub NothingDiffersWritesNoPackAndCleansTheWorkspace()
        File.WriteAllText(Path.Combine(host, "a.txt"), "new")
        File.WriteAllText(Path.Combine(host, "IAP.upd"), "IAP:LOCK")
        Using service As New ServiceStandIn(Port, mandatory:=True)
            Dim output As String = Check(service, "")

            Assert.Contains("Update check done", output)
            Assert.DoesNotContain("update is available", output)
        End Using
        Assert.False(File.Exists(Pack))
        Assert.False(File.Exists(Path.Combine(host, "IAP.upd")))
    End Sub

    <Fact>
    Public Sub AnUpdateThatIsNotMandatoryIsHandedToTheHost()
        Using service As New ServiceStandIn(Port)
            Dim output As String = Check(service, "n" & vbLf)

            Assert.Contains("An update is available. Update now?", output)
            Assert.Contains("Update check done", output)
        End Using
        Dim written As New UpdatePackage
        Assert.True(written.LoadPackage(Pack))
        Assert.Equal("a.txt", written.FILES.Single().LOCALPATH)
        Assert.False(Directory.Exists(Path.Combine(host, "_IAPTMP_")))
    End Sub

    <Fact>
    Public Sub AMandatoryUpdateRefusedEndsTheHost()
        Using service As New ServiceStandIn(Port, mandatory:=True)
            Dim output As String = Check(service, "n" & vbLf)

            Assert.Contains("TerminateApplication", output)
            Assert.DoesNotContain("Update check done", output)
        End Using
        Assert.False(Directory.Exists(Path.Combine(host, "_IAPTMP_")))
    End Sub

    <Fact>
    Public Sub AnUpdateIsRefusedWhileAnotherHoldsTheLock()
        File.WriteAllText(Path.Combine(host, "IAP.upd"), "IAP:LOCK")
        Using service As New ServiceStandIn(Port, mandatory:=True)
            Dim output As String = Check(service, "y" & vbLf)

            Assert.Contains("UpdateNotify: Application_Already_Updating", output)
        End Using
        Assert.False(Directory.Exists(Path.Combine(host, "_IAPTMP_")))
        Assert.Equal("old", File.ReadAllText(Path.Combine(host, "a.txt")))
    End Sub

    <Fact>
    Public Sub AMandatoryUpdateAcceptedRunsTheUpdaterThatRestartsTheHost()
        Using service As New ServiceStandIn(Port, mandatory:=True)
            Directory.CreateDirectory(Path.Combine(service.Updates, "sub"))
            File.WriteAllText(Path.Combine(service.Updates, "sub", "b.txt"), "b")

            Dim output As String = Check(service, "y" & vbLf)

            Assert.Equal(1, output.Split({"A mandatory update is available"}, StringSplitOptions.None).Length - 1)
            Assert.Contains("Update check done", output)
        End Using
        Assert.True(File.Exists(Path.Combine(host, "_IAPTMP_", "Alberix.IAP.exe")))
        Assert.Equal("new", File.ReadAllText(Path.Combine(host, "a.txt")))
        Assert.Equal("b", File.ReadAllText(Path.Combine(host, "sub", "b.txt")))
        Assert.Equal("old", File.ReadAllText(Directory.GetFiles(Path.Combine(tmp, "IAPRollback")).Single()))
    End Sub

End Class
