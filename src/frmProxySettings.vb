''' <summary>
''' A dialog that fills its labels and buttons from localized messages and collects a proxy server,
''' port, user and password. The Save and Cancel buttons set DialogResult. The caller reads
''' ProxySettings afterwards to get a new ProxyProvider built from the text boxes.
''' </summary>
Friend Class frmProxySettings

    Public ReadOnly Property ProxySettings As Global.Alberix.IAP.Utils.ProxyProvider
        Get

            Dim porta As Integer
            ' Empty or non-numeric port text, such as "abc", makes TryParse fail and leaves porta
            ' at 0, which is passed on.
            Integer.TryParse(txtPort.Text, porta)
            Return New Global.Alberix.IAP.Utils.ProxyProvider(txtServer.Text, porta, txtUser.Text, txtPassword.Text)
        End Get
    End Property

    Private Sub frmProxySettings_Load(sender As Object, e As EventArgs) Handles Me.Load


        P001.Text = IAPMessagesManager.GetMessage("P001")
        P002.Text = IAPMessagesManager.GetMessage("P002")
        P003.Text = IAPMessagesManager.GetMessage("P003")
        P004.Text = IAPMessagesManager.GetMessage("P004")
        P005.Text = IAPMessagesManager.GetMessage("P005")
        P006.Text = IAPMessagesManager.GetMessage("P006")

        btnSave.Text = IAPMessagesManager.GetMessage("P007")
        btnCancel.Text = IAPMessagesManager.GetMessage("P008")
        Me.TransparencyKey = Me.BackColor
        Me.TopMost = True


    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        ' On a modal form, this closes the dialog and returns OK from ShowDialog.
        DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub
End Class
