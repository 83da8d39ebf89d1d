Imports System.IO

''' <summary>
''' Runs a built program of the project as a separate process, in a folder of the test's own.
''' </summary>
Friend Module Programs

    ''' <summary>The port of the service that the licence tests share.</summary>
    Friend Const ServicePort As Integer = 58084

    ''' <summary>A new empty folder under the system temp folder.</summary>
    Friend Function NewFolder(name As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "iaptests", name & "-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>
    ''' Copies the programs and the libraries beside the test assembly into dir, with the hosts'
    ''' settings pointed at the service stand-in on the given port.
    ''' </summary>
    Friend Sub CopyProgram(dir As String, Optional port As Integer = ServicePort)
        Dim here As String = AppDomain.CurrentDomain.BaseDirectory
        For Each f As String In Directory.GetFiles(here, "*.exe").Concat(Directory.GetFiles(here, "System.*.dll"))
            File.Copy(f, Path.Combine(dir, Path.GetFileName(f)), True)
        Next
        Dim config As String = File.ReadAllText(Path.Combine(here, "ExampleHost.exe.config")).Replace("localhost:58083", "localhost:" & port)
        For Each host As String In {"ExampleHost", "UpdateCheckHost"}
            File.WriteAllText(Path.Combine(dir, host & ".exe.config"), config)
        Next
    End Sub

    ''' <summary>
    ''' Runs mono on exe with args, TMPDIR set to tmp, standard input fed from input, and returns
    ''' what it wrote; fails the test when it does not end within the time.
    ''' </summary>
    Friend Function Run(exe As String, args As String, tmp As String, Optional input As String = "",
                        Optional seconds As Integer = 120) As String
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & args)
        psi.WorkingDirectory = Path.GetDirectoryName(exe)
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        psi.EnvironmentVariables("TMPDIR") = tmp
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            Dim err = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEndAsync()
            p.StandardInput.Write(input)
            p.StandardInput.Close()
            ' The output ends when every process that inherited it has ended too.
            If Not p.WaitForExit(seconds * 1000) OrElse Not Threading.Tasks.Task.WaitAll({out, err}, seconds * 1000) Then
                If Not p.HasExited Then p.Kill()
                Throw New TimeoutException(exe & " did not end")
            End If
            Return out.Result & err.Result
        End Using
    End Function

    ''' <summary>The dated log files that the program wrote in dir, joined.</summary>
    Friend Function ReadLog(dir As String) As String
        Return String.Concat(Directory.GetFiles(dir, "????.??.??.txt").Select(Function(f) File.ReadAllText(f)))
    End Function

End Module
