Imports System.IO
Imports System.Net
Imports Alberix.IAP.Utils
Imports Xunit

<Collection("service")>
Public Class ProxyFileTests

    ''' <summary>Saves settings to the proxy file in dir, as the proxy dialog's settings are saved.</summary>
    Private Shared Function SaveIn(dir As String, settings As ProxyProvider) As String
        Dim before As String = ProxyProvider.filename
        ProxyProvider.filename = Path.Combine(dir, "proxydefs.xml")
        Try
            Assert.True(settings.SaveConfigs())
            Return ProxyProvider.filename
        Finally
            ProxyProvider.filename = before
        End Try
    End Function

    <Fact>
    Public Sub TheSavedProxyIsEncryptedAndLoadsBack()
        Dim file As String = SaveIn(NewFolder("proxy"), New ProxyProvider("http://proxy.example", 3128, "ana", "segredo"))
        Dim text As String = IO.File.ReadAllText(file)
        Assert.DoesNotContain("proxy.example", text)
        Assert.DoesNotContain("segredo", text)

        Dim before As String = ProxyProvider.filename
        ProxyProvider.filename = file
        Dim loaded As ProxyProvider = ProxyProvider.LoadConfigs()
        ProxyProvider.filename = before

        Assert.Equal({"http://proxy.example", "3128", "ana", "segredo"}, {loaded.Address, loaded.Port.ToString(), loaded.User, loaded.Pass})
        Dim proxy As WebProxy = CType(loaded.Proxy, WebProxy)
        Assert.Equal(New Uri("http://proxy.example:3128"), proxy.Address)
        Assert.Equal("ana", CType(proxy.Credentials, NetworkCredential).UserName)
    End Sub

    <Fact>
    Public Sub AStoredProxyThatReachesTheServiceIsUsedWithoutAsking()
        Dim dir As String = NewFolder("host")
        CopyProgram(dir)
        Dim config As String = Path.Combine(dir, "ExampleHost.exe.config")
        IO.File.WriteAllText(config, IO.File.ReadAllText(config).Replace("localhost:", "iap.invalid:"))
        IO.File.WriteAllLines(Path.Combine(dir, "license.dat"), {"KEY-1", "ACME", "7"})
        SaveIn(dir, New ProxyProvider("http://localhost", ServicePort, "", ""))

        Dim output As String = Run(Path.Combine(dir, "ExampleHost.exe"), "", NewFolder("tmp"))

        Assert.Contains("Status: Blocked_Machine, registration: None, online: True", output)
    End Sub

End Class
