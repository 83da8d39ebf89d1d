<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProxySettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProxySettings))
        Me.P001 = New System.Windows.Forms.Label()
        Me.P002 = New System.Windows.Forms.Label()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.MaskedTextBox()
        Me.P003 = New System.Windows.Forms.Label()
        Me.P005 = New System.Windows.Forms.Label()
        Me.P006 = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.P004 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'P001
        '
        Me.P001.BackColor = System.Drawing.Color.Transparent
        Me.P001.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P001.ForeColor = System.Drawing.Color.LightGray
        Me.P001.Location = New System.Drawing.Point(12, 12)
        Me.P001.Name = "P001"
        Me.P001.Padding = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.P001.Size = New System.Drawing.Size(311, 26)
        Me.P001.TabIndex = 23
        Me.P001.Text = "Foi detectada uma proxy!"
        Me.P001.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'P002
        '
        Me.P002.BackColor = System.Drawing.Color.Transparent
        Me.P002.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P002.ForeColor = System.Drawing.Color.LightGray
        Me.P002.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.P002.Location = New System.Drawing.Point(12, 41)
        Me.P002.Margin = New System.Windows.Forms.Padding(3)
        Me.P002.Name = "P002"
        Me.P002.Size = New System.Drawing.Size(311, 132)
        Me.P002.TabIndex = 24
        Me.P002.Text = resources.GetString("P002.Text")
        Me.P002.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtServer
        '
        Me.txtServer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtServer.BackColor = System.Drawing.Color.White
        Me.txtServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServer.ForeColor = System.Drawing.Color.Black
        Me.txtServer.Location = New System.Drawing.Point(12, 198)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(245, 20)
        Me.txtServer.TabIndex = 0
        '
        'txtPort
        '
        Me.txtPort.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtPort.BackColor = System.Drawing.Color.White
        Me.txtPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPort.ForeColor = System.Drawing.Color.Black
        Me.txtPort.Location = New System.Drawing.Point(263, 198)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(60, 20)
        Me.txtPort.TabIndex = 1
        '
        'txtUser
        '
        Me.txtUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtUser.BackColor = System.Drawing.Color.White
        Me.txtUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUser.ForeColor = System.Drawing.Color.Black
        Me.txtUser.Location = New System.Drawing.Point(12, 243)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(152, 20)
        Me.txtUser.TabIndex = 2
        '
        'txtPassword
        '
        Me.txtPassword.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtPassword.BackColor = System.Drawing.Color.White
        Me.txtPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPassword.ForeColor = System.Drawing.Color.Black
        Me.txtPassword.Location = New System.Drawing.Point(171, 243)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(35)
        Me.txtPassword.Size = New System.Drawing.Size(152, 20)
        Me.txtPassword.TabIndex = 3
        '
        'P003
        '
        Me.P003.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.P003.AutoSize = True
        Me.P003.BackColor = System.Drawing.Color.Transparent
        Me.P003.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P003.ForeColor = System.Drawing.Color.LightGray
        Me.P003.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.P003.Location = New System.Drawing.Point(9, 179)
        Me.P003.Margin = New System.Windows.Forms.Padding(3)
        Me.P003.Name = "P003"
        Me.P003.Size = New System.Drawing.Size(78, 13)
        Me.P003.TabIndex = 29
        Me.P003.Text = "Servidor proxy"
        '
        'P005
        '
        Me.P005.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.P005.AutoSize = True
        Me.P005.BackColor = System.Drawing.Color.Transparent
        Me.P005.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P005.ForeColor = System.Drawing.Color.LightGray
        Me.P005.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.P005.Location = New System.Drawing.Point(9, 224)
        Me.P005.Margin = New System.Windows.Forms.Padding(3)
        Me.P005.Name = "P005"
        Me.P005.Size = New System.Drawing.Size(51, 13)
        Me.P005.TabIndex = 30
        Me.P005.Text = "Utilizador"
        '
        'P006
        '
        Me.P006.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.P006.AutoSize = True
        Me.P006.BackColor = System.Drawing.Color.Transparent
        Me.P006.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P006.ForeColor = System.Drawing.Color.LightGray
        Me.P006.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.P006.Location = New System.Drawing.Point(168, 224)
        Me.P006.Margin = New System.Windows.Forms.Padding(3)
        Me.P006.Name = "P006"
        Me.P006.Size = New System.Drawing.Size(53, 13)
        Me.P006.TabIndex = 31
        Me.P006.Text = "Password"
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.White
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatAppearance.BorderColor = System.Drawing.Color.Gainsboro
        Me.btnCancel.FlatAppearance.BorderSize = 2
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.ForeColor = System.Drawing.Color.Black
        Me.btnCancel.Location = New System.Drawing.Point(248, 272)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancelar"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.White
        Me.btnSave.FlatAppearance.BorderColor = System.Drawing.Color.Gainsboro
        Me.btnSave.FlatAppearance.BorderSize = 2
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSave.ForeColor = System.Drawing.Color.Black
        Me.btnSave.Location = New System.Drawing.Point(165, 272)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 5
        Me.btnSave.Text = "Gravar"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'P004
        '
        Me.P004.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.P004.AutoSize = True
        Me.P004.BackColor = System.Drawing.Color.Transparent
        Me.P004.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P004.ForeColor = System.Drawing.Color.LightGray
        Me.P004.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.P004.Location = New System.Drawing.Point(260, 179)
        Me.P004.Margin = New System.Windows.Forms.Padding(3)
        Me.P004.Name = "P004"
        Me.P004.Size = New System.Drawing.Size(33, 13)
        Me.P004.TabIndex = 33
        Me.P004.Text = "Porta"
        '
        'frmProxySettings
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkGray
        Me.BackgroundImage = Global.Alberix.IAP.My.Resources.Resources.Loader_background
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(335, 307)
        Me.Controls.Add(Me.P004)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.P006)
        Me.Controls.Add(Me.P005)
        Me.Controls.Add(Me.P003)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUser)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.txtServer)
        Me.Controls.Add(Me.P002)
        Me.Controls.Add(Me.P001)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmProxySettings"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Definições Proxy"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents P001 As System.Windows.Forms.Label
    Friend WithEvents P002 As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.MaskedTextBox
    Friend WithEvents P003 As System.Windows.Forms.Label
    Friend WithEvents P005 As System.Windows.Forms.Label
    Friend WithEvents P006 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents P004 As System.Windows.Forms.Label
End Class
