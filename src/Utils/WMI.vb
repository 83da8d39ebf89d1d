Imports System
Imports System.Windows.Forms
Imports System.Management

Namespace Utils

''' <summary>
''' Runs WMI queries and extracts identifiers for the processor, a network adapter and the volume of
''' the current drive. Each shared function creates a throwaway WMI instance to call ExecuteQuery
''' and takes the first usable value. When there is no usable value it falls back to a marker
''' string: "error" on any exception, or a "no ..." text when nothing suitable is found. Callers
''' receive plain strings, so these markers are possible results.
''' </summary>
Friend Class WMI

	Public Function ExecuteQuery(ByVal query As String) As List(Of ManagementObject)
		' Results are copied into a list before the collection and searcher are disposed, so the
		' returned objects outlive the query.
		Dim mosearcher As New ManagementObjectSearcher(query)
		Dim moc As ManagementObjectCollection = mosearcher.Get()
		Dim mos As New List(Of ManagementObject)
		Dim item As ManagementObject
		For Each item In moc
			mos.Add(item)
		Next
		moc.Dispose()
		mosearcher.Dispose()
		Return mos
	End Function

	Public Shared Function CPU_ID() As String
		Dim sb As String = ""
		Try
			Dim wmiQuery As String = "SELECT ProcessorId FROM Win32_Processor"
			Dim mos As List(Of ManagementObject) = (New WMI).ExecuteQuery(wmiQuery)
			If (Not mos Is Nothing) AndAlso (mos.Count > 0) Then
				' que diferença faz saber o número do CPU? Se todos os CPU são iguais com estes dados?!
				For Each mo As ManagementObject In mos
					Dim pr As PropertyData = mo.Properties("ProcessorId")
					Dim str As String = pr.Value.ToString()
					' Blank IDs are skipped; if every processor reports a blank ID the result
					' stays "", and a null Value throws and yields "error".
					If (Not String.IsNullOrEmpty(Trim(str))) Then
						sb = Trim(str)
						Exit For
					End If
				Next
			Else
				sb = "no cpu!"
			End If
		Catch ex As Exception
			sb = "error"
		End Try
		Return sb
	End Function

	Public Shared Function MAC_ADDRESS() As String
		Dim sb As String = "no mac!"
		Try
			Dim wmiQuery As String = "SELECT MACAddress FROM Win32_NetworkAdapter WHERE PhysicalAdapter=1"
			' Before major version 6 the query drops the PhysicalAdapter filter and lists all
			' adapters.
			If (Environment.OSVersion.Version.Major < 6) Then
				wmiQuery = "SELECT MACAddress FROM Win32_NetworkAdapter"
			End If
			Dim mos As List(Of ManagementObject) = (New WMI).ExecuteQuery(wmiQuery)
			If (Not mos Is Nothing) AndAlso (mos.Count > 0) Then
				' que diferença faz saber o número da interface? Se todas estão desligadas
				For Each mo As ManagementObject In mos
					Dim pr As PropertyData = mo.Properties("MACAddress")
					Dim str = ""
					' Adapters whose MAC value is null are skipped through the inner Try; if no
					' adapter has a MAC the result stays "no mac!".
					Try
						str = pr.Value.ToString()
					Catch
					End Try
					If (Not String.IsNullOrEmpty(Trim(str))) Then
						sb = Trim(str)
						Exit For
					End If
				Next
			Else
				sb = "no network!"
			End If
		Catch ex As Exception
			sb = "error"
		End Try
		Return sb
	End Function

	Public Shared Function DISK_SERIAL() As String
		Dim sb As String = ""
		Try
			' Takes the drive part of the current directory, e.g. "D:\App" gives "D:", then
			' escapes backslashes and quotes for the WQL string literal.
			Dim drive As String = Left(My.Computer.FileSystem.CurrentDirectory, 2)
			drive = drive.Replace("\", "\\").Replace("'", "\'")
			Dim wmiQuery As String = String.Format("SELECT VolumeSerialNumber FROM Win32_LogicalDisk WHERE DeviceID='{0}'", drive)
			Dim mos As List(Of ManagementObject) = (New WMI).ExecuteQuery(wmiQuery)
			If (Not mos Is Nothing) AndAlso (mos.Count > 0) Then
				' Only the first matching disk is read; a null serial throws and yields "error".
				Dim pr As PropertyData = mos(0).Properties("VolumeSerialNumber")
				sb = pr.Value.ToString()
			Else
				sb = "no disk!"
			End If
		Catch ex As Exception
			sb = "error"
		End Try
		Return sb
	End Function

End Class

End Namespace
