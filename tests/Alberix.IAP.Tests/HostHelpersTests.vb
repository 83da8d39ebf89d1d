Imports System.IO
Imports Alberix.IAP.Utils
Imports Xunit

Public Class HostHelpersTests

    <Fact>
    Public Sub SaveFileWritesTheBytesAndStartProcessTellsWhetherItStarted()
        Dim target As String = Path.Combine(NewFolder("files"), "saved.bin")
        Dim bytes() As Byte = {1, 2, 3, 250}

        Assert.True(Files.SaveFile(bytes, target))
        Assert.Equal(bytes, File.ReadAllBytes(target))

        Assert.True(Processes.StartProcess("/bin/true"))
        ' The path lies inside a newly created empty folder, so no such program exists and
        ' StartProcess has to report False rather than throw.
        Assert.False(Processes.StartProcess(Path.Combine(NewFolder("none"), "missing-program")))
    End Sub

End Class
