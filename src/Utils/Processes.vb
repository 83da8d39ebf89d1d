Imports System.Security.Principal
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Namespace Utils

''' <summary>
''' Checks whether the current user holds the Administrator role and launches processes, either
''' plainly or through the elevation prompt. The two elevated launchers kill the current process
''' after the launch attempt, whether it succeeded or not. So their caller never regains control,
''' and no code after the call runs. Only StartProcess returns to its caller, reporting through a
''' Boolean whether the start call threw.
''' </summary>
Public Class Processes

	''' <summary>
	''' Any failure while reading the Windows identity yields False, so an unknown state is treated
	''' as non-admin.
	''' </summary>
	Public Shared Function IsAdminUser() As Boolean
		Dim isAdmin As Boolean = False
		Try
			Dim user As WindowsIdentity = WindowsIdentity.GetCurrent()
			Dim principal As WindowsPrincipal = New WindowsPrincipal(user)
			isAdmin = principal.IsInRole(WindowsBuiltInRole.Administrator)
		Catch ex As Exception
		End Try
		Return isAdmin
	End Function

	Public Shared Sub RestartWithPrivileges()
		Dim p As Process = Nothing
		Dim pstart As New ProcessStartInfo()
		pstart.FileName = Process.GetCurrentProcess.MainModule.FileName

		' Major version 6 and later use the "runas" verb; earlier systems start the file without
		' it.
		If Environment.OSVersion.Version.Major >= 6 Then
			pstart.Verb = "runas" ' required to prompt for UAC
		End If

		' No command-line arguments are passed on, so the restarted copy does not receive the
		' original arguments.
		pstart.Arguments = ""
		pstart.WindowStyle = ProcessWindowStyle.Normal
		' Shell execute must be on for the Verb to take effect.
		pstart.UseShellExecute = True

		' If the prompt is refused or the start fails, the user is told that administrative rights
		' are needed and that the application is closing.
		Try
			p = Process.Start(pstart)
		Catch ex As Exception
			Dim caption = "Modo administrativo"
			Dim message = ""
			message &= "O programa necessita de poderes administrativos para continuar." & vbNewLine & vbNewLine
			message &= "A terminar a aplicação..."
			MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			If Not p Is Nothing Then p.Dispose()
		End Try
		' Reached on both success and failure; if it was started, the elevated copy takes over
		' from this one.
		Process.GetCurrentProcess.Kill()
	End Sub

	Friend Shared Sub StartProcessWithPrivileges(ByVal filename As String, Optional ByVal arguments As String = "", Optional ByVal workingDirectory As String = "")
		Dim p As Process = Nothing
		Dim pstart As New ProcessStartInfo()
		pstart.FileName = filename
		If (Not String.IsNullOrEmpty(workingDirectory)) Then
			pstart.WorkingDirectory = workingDirectory
		End If
		If Environment.OSVersion.Version.Major >= 6 Then
			pstart.Verb = "runas" ' required to prompt for UAC
		End If
		pstart.Arguments = arguments
		pstart.WindowStyle = ProcessWindowStyle.Normal
		pstart.UseShellExecute = True

		Try
			p = Process.Start(pstart)
		Catch ex As Exception
			' The failure is logged, then shown as message E001 plus the exception text, with the
			' file name as the caption; the current process is killed afterwards anyway.
			IAPManager.WriteLog("Error starting '" & filename & "': " & ex.Message)
			MessageBox.Show(IAPMessagesManager.GetMessage("E001") & vbNewLine & vbNewLine & ex.Message, filename, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			If Not p Is Nothing Then p.Dispose()
		End Try
		Process.GetCurrentProcess.Kill()
	End Sub

	Public Shared Function StartProcess(ByVal filename As String, Optional ByVal arguments As String = "", Optional ByVal workingDirectory As String = "") As Boolean
		Dim returnCode As Boolean = True
		Dim p As Process = Nothing
		Dim pstart As New ProcessStartInfo()
		pstart.FileName = filename
		If (Not String.IsNullOrEmpty(workingDirectory)) Then
			pstart.WorkingDirectory = workingDirectory
		End If
		pstart.Arguments = arguments
		pstart.WindowStyle = ProcessWindowStyle.Normal
		pstart.UseShellExecute = True

		Try
			p = Process.Start(pstart)
			' True only means the start call did not throw; the method does not wait, and
			' disposing p releases this handle, not the started process.
			returnCode = True
		Catch ex As Exception
			returnCode = False
		Finally
			If Not p Is Nothing Then p.Dispose()
		End Try
		Return returnCode
	End Function

End Class

End Namespace
