Imports System.IO
Imports System.Net
Imports Xunit

''' <summary>
''' Runs the service stand-in of stubs/ on the port that the test assembly's config names, with an
''' updates folder of its own, and points this process's service address at it while it is up
''' (the test host does not read the test assembly's settings file under Mono).
''' </summary>
Public Class ServiceFixture
    Implements IDisposable

    Public Const Port As Integer = 58084
    Public ReadOnly Updates As String = NewFolder("updates")
    Public Shared ReadOnly ServiceUrl As String = String.Format("http://localhost:{0}/Alberix.IAPService/IAPService.asmx", Port)
    Private stub As Process

    Public Sub New()
        StartService()
        Global.Alberix.IAP.My.MySettings.Default("IAP_REPOSITORY") = ServiceUrl
        Assert.True(Global.Alberix.IAP.IAPService.IsOnline())
    End Sub

    Public Sub StartService(Optional mandatory As Boolean = False)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IAPServiceStub.exe")
        Dim psi As New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}"" {3}", exe, Port, Updates, If(mandatory, "mandatory", "")))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        stub = Process.Start(psi)
        stub.BeginOutputReadLine()
        stub.BeginErrorReadLine()
        For i As Integer = 1 To 100
            Try
                Using r As WebResponse = WebRequest.Create(ServiceUrl).GetResponse()
                    Return
                End Using
            Catch ex As WebException
                Threading.Thread.Sleep(100)
            End Try
        Next
        StopService()
        Throw New TimeoutException("the service stand-in did not answer")
    End Sub

    Public Sub StopService()
        If stub IsNot Nothing AndAlso Not stub.HasExited Then
            stub.Kill()
            stub.WaitForExit()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopService()
    End Sub

End Class

<CollectionDefinition("service")>
Public Class ServiceCollection
    Implements ICollectionFixture(Of ServiceFixture)
End Class
