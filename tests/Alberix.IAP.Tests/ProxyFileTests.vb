Imports System.IO
Imports System.Net
Imports Alberix.IAP.Utils
Imports Xunit

<Collection("service")>
Public Class ProxyFileTests

    ''' <summary>Runs work with the proxy file at file, as the proxy dialog's settings are kept.</summary>
    Private Shared Function WithProxyFile(Of T)(file As String, work As Func(Of T)) As T
        ' ProxyProvider.filename is shared, so Finally puts it back even when the work throws, and
        ' other tests keep the previous file.
        Dim before As String = ProxyProvider.filename
        ProxyProvider.filename = file
        Try
            Return work()
        Finally
            ProxyProvider.filename = before
        End Try
    End Function

    Private Shared Sub SaveIn(file As String, settings As ProxyProvider)
        Assert.True(WithProxyFile(file, AddressOf settings.SaveConfigs))
    End Sub

    <Fact>
    Public Sub TheSavedProxyIsEncryptedAndLoadsBack()
        Dim file As String = Path.Combine(NewFolder("proxy"), "proxydefs.xml")
        SaveIn(file, New ProxyProvider("http://proxy.example", 3128, "ana", "segredo"))
        Dim text As String = IO.File.ReadAllText(file)
        ' Neither the address nor the password appears as plain text in the saved file.
        Assert.DoesNotContain("proxy.example", text)
        Assert.DoesNotContain("segredo", text)

        Dim loaded As ProxyProvider = WithProxyFile(file, AddressOf ProxyProvider.LoadConfigs)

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
        SaveIn(Path.Combine(dir, "proxydefs.xml"), New ProxyProvider("http://localhost", ServicePort, "", ""))

        Dim output As String = Run(Path.Combine(dir, "ExampleHost.exe"), "", NewFolder("tmp"))

        Assert.Contains("Status: Blocked_Machine, registration: None, online: True", output)
    End Sub

End Class
