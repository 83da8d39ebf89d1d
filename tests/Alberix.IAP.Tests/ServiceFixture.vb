Imports System.Net
Imports Xunit

''' <summary>The service stand-in of stubs/, run on a port of the tests with an updates folder of its own.</summary>
Public Class ServiceStandIn
    Implements IDisposable

    Public ReadOnly Port As Integer
    Public ReadOnly Updates As String = NewFolder("updates")
    Private ReadOnly mandatory As Boolean
    Private stub As Process

    Public Sub New(port As Integer, Optional mandatory As Boolean = False)
        Me.Port = port
        Me.mandatory = mandatory
        StartService()
    End Sub

    Public ReadOnly Property Url(Optional path As String = "IAPService.asmx") As String
        Get
            Return String.Format("http://localhost:{0}/Alberix.IAPService/{1}", Port, path)
        End Get
    End Property

    Public Sub StartService()
        Dim exe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IAPServiceStub.exe")
        Dim psi As New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}"" {3}", exe, Port, Updates, If(mandatory, "mandatory", "")))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        stub = Process.Start(psi)
        stub.BeginOutputReadLine()
        stub.BeginErrorReadLine()
        For i As Integer = 1 To 100
            Try
                Using r As WebResponse = WebRequest.Create(Url).GetResponse()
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
        If Not stub.HasExited Then
            stub.Kill()
            stub.WaitForExit()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopService()
    End Sub

End Class

''' <summary>
''' The service of the tests that run in this process: the setting that points the client at it is
''' set here, since the test host does not read the test assembly's settings file under Mono.
''' </summary>
Public Class ServiceFixture
    Inherits ServiceStandIn

    Public Sub New()
        MyBase.New(ServicePort)
        Global.Alberix.IAP.My.MySettings.Default("IAP_REPOSITORY") = Url
        Assert.True(Global.Alberix.IAP.IAPService.IsOnline())
    End Sub

End Class

<CollectionDefinition("service")>
Public Class ServiceCollection
    Implements ICollectionFixture(Of ServiceFixture)
End Class
