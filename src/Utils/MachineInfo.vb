Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms

Namespace Utils

''' <summary>
''' Gathers identifying details about the running application and the computer for display or
''' reporting. The assembly name and version come from application info unless the shared override
''' fields hold a non-empty value. Because those fields are shared, setting them affects every
''' instance. The hardware identifiers are not cached: each property read runs a fresh WMI query
''' through the WMI class and may return one of its marker strings instead of a real value.
''' </summary>
Public Class MachineInfo

    ''' <summary>
    ''' An empty string means no override; any non-empty value is returned unchanged by the matching
    ''' property.
    ''' </summary>
    Public Shared AssemblyOverride As String = ""
    Public Shared VersionOverrride As String = ""

    Public ReadOnly Property Assembly
        Get
            If String.IsNullOrEmpty(AssemblyOverride) Then
                Return My.Application.Info.AssemblyName
            Else
                Return AssemblyOverride
            End If
        End Get
    End Property

    Public ReadOnly Property AssemblyVersion
        Get
            If String.IsNullOrEmpty(VersionOverrride) Then
                Return String.Format("{0}.{1}.{2}.{3}", _
                                                   My.Application.Info.Version.Major, _
                                                   My.Application.Info.Version.Minor, _
                                                   My.Application.Info.Version.Build, _
                                                   My.Application.Info.Version.Revision)
            Else
                Return VersionOverrride
            End If
        End Get
    End Property

    Public ReadOnly Property MachineDescription()
        Get
            Dim sb As New StringBuilder
            With sb
                ' Each line ends with vbNewLine, giving six lines such as "Screen: 1920 * 1080";
                ' the size is that of the primary display.
                .AppendFormat("Computer: {0}\{1}{2}", SystemInformation.UserDomainName, My.Computer.Name, vbNewLine)
                .AppendFormat("OSName: {0}{1}", My.Computer.Info.OSFullName, vbNewLine)
                .AppendFormat("OSPlatform: {0}{1}", My.Computer.Info.OSPlatform, vbNewLine)
                .AppendFormat("OSVersion: {0}{1}", My.Computer.Info.OSVersion, vbNewLine)
                .AppendFormat("Culture: {0}{1}", My.Computer.Info.InstalledUICulture, vbNewLine)
                .AppendFormat("Screen: {0} * {1}{2}", My.Computer.Screen.Bounds.Width, My.Computer.Screen.Bounds.Height, vbNewLine)
            End With

            Return sb.ToString()
        End Get
    End Property

    Public ReadOnly Property CpuId
        Get
            Return WMI.CPU_ID()
        End Get
    End Property

    Public ReadOnly Property DiskSerial
        Get
            Return WMI.DISK_SERIAL
        End Get
    End Property

    Public ReadOnly Property MacAddress
        Get
            Return WMI.MAC_ADDRESS()
        End Get
    End Property

End Class

End Namespace
