Imports System.IO
Imports System.Net
Imports Alberix.IAP.Utils
Imports Xunit

Public Class ProxyFileTests

    <Fact>
    Public Sub TheSavedProxyIsEncryptedAndLoadsBack()
        Dim before As String = ProxyProvider.filename
        ProxyProvider.filename = Path.Combine(NewFolder("proxy"), "proxydefs.xml")
        Try
            Assert.True(New ProxyProvider("http://proxy.example", 3128, "ana", "segredo").SaveConfigs())
            Dim text As String = File.ReadAllText(ProxyProvider.filename)
            Assert.DoesNotContain("proxy.example", text)
            Assert.DoesNotContain("segredo", text)

            Dim loaded As ProxyProvider = ProxyProvider.LoadConfigs()

            Assert.Equal({"http://proxy.example", "3128", "ana", "segredo"}, {loaded.Address, loaded.Port.ToString(), loaded.User, loaded.Pass})
            Dim proxy As WebProxy = CType(loaded.Proxy, WebProxy)
            Assert.Equal(New Uri("http://proxy.example:3128"), proxy.Address)
            Assert.Equal("ana", CType(proxy.Credentials, NetworkCredential).UserName)
        Finally
            ProxyProvider.filename = before
        End Try
    End Sub

End Class
