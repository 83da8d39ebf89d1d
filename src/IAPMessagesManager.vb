' Looks up localized message text by key from the IAPMessages resources, using the current
' thread's culture.
Imports System.Resources
Imports System.Threading

Friend Class IAPMessagesManager

    Friend Shared Function GetMessage(key As String) As String
        Return My.Resources.IAPMessages.ResourceManager.GetString(key, Thread.CurrentThread.CurrentCulture)
    End Function

End Class
