' Writes log lines only while a marker file exists, and opens the licensing form with the given
' license manager, returning the form's status.
Imports Alberix.IAP.Interface
Imports Alberix.IAP.Utils

Public Class IAPManager
    ''' <summary>
    ''' Set once when the class is first used, so logging that continues past midnight stays in the
    ''' starting day's file.
    ''' </summary>
    Private Shared Log As String = Format(Now, "yyyy.MM.dd") & ".txt"
    Private Shared _lock As New Object
    Public Shared AsyncStart As Boolean = True


    Public Shared Sub WriteLog(message As String)
        SyncLock _lock
            If IO.File.Exists(My.Application.Info.DirectoryPath + "\pdbinfo.lck") Then
                LogProvider.WriteLine(Log, Format(Now, "HH:mm:ss.fff") & " > " & message, Text.Encoding.UTF8)
            End If
        End SyncLock
    End Sub

    Public Shared Function Start(ByRef lm As ILicenseManager) As Global.Alberix.IAP.LicensingObjects.LicenseStatus
        Dim f As New frmMain()
        f.lm = lm
        If AsyncStart Then
            f.Show()
        Else
            f.ShowDialog()
        End If

        ' When the form is shown modeless, Show returns at once, so this reads the status before
        ' the user acts.
        Return f.LicStatus
    End Function
End Class
