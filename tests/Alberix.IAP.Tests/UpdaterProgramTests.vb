Imports System.IO
Imports Xunit

Public Class UpdaterProgramTests

    <Fact>
    Public Sub WithNoPackItSaysSoAndEnds()
        Dim dir As String = NewFolder("updater")
        Dim tmp As String = NewFolder("tmp")
        CopyProgram(dir)
        File.WriteAllText(Path.Combine(dir, "pdbinfo.lck"), "")

        Run(Path.Combine(dir, "Alberix.IAP.exe"), "", tmp)

        Dim log As String = ReadLog(dir)
        Assert.Contains("Pack not found!", log)
        Assert.Contains("end updating", log)
    End Sub

End Class
