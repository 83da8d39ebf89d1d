<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.picLaunching = New System.Windows.Forms.PictureBox
        Me.bwStarter = New System.ComponentModel.BackgroundWorker
        Me.picUpdating = New System.Windows.Forms.PictureBox
        Me.picLicensing = New System.Windows.Forms.PictureBox
        Me.bwUpdaterUI = New System.ComponentModel.BackgroundWorker
        Me.lblStatus = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.PictureBox7 = New System.Windows.Forms.PictureBox
        Me.picProgress = New System.Windows.Forms.PictureBox
        Me.bwUpgrade = New System.ComponentModel.BackgroundWorker
        Me.bwLicense = New System.ComponentModel.BackgroundWorker
        CType(Me.picLaunching, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picUpdating, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLicensing, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picLaunching
        '
        Me.picLaunching.BackColor = System.Drawing.Color.Transparent
        Me.picLaunching.BackgroundImage = My.Resources.Resources.loader_launch_gloss
        Me.picLaunching.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.picLaunching.Location = New System.Drawing.Point(232, 60)
        Me.picLaunching.Name = "picLaunching"
        Me.picLaunching.Size = New System.Drawing.Size(32, 32)
        Me.picLaunching.TabIndex = 18
        Me.picLaunching.TabStop = False
        Me.picLaunching.Visible = False
        Me.picLaunching.WaitOnLoad = True
        '
        'bwStarter
        '
        '
        'picUpdating
        '
        Me.picUpdating.BackColor = System.Drawing.Color.Transparent
        Me.picUpdating.BackgroundImage = My.Resources.Resources.loader_update_gloss
        Me.picUpdating.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.picUpdating.Location = New System.Drawing.Point(149, 60)
        Me.picUpdating.Name = "picUpdating"
        Me.picUpdating.Size = New System.Drawing.Size(32, 32)
        Me.picUpdating.TabIndex = 17
        Me.picUpdating.TabStop = False
        Me.picUpdating.Visible = False
        Me.picUpdating.WaitOnLoad = True
        '
        'picLicensing
        '
        Me.picLicensing.BackColor = System.Drawing.Color.Transparent
        Me.picLicensing.BackgroundImage = My.Resources.Resources.loader_key_gloss
        Me.picLicensing.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.picLicensing.Location = New System.Drawing.Point(66, 60)
        Me.picLicensing.Name = "picLicensing"
        Me.picLicensing.Size = New System.Drawing.Size(32, 32)
        Me.picLicensing.TabIndex = 16
        Me.picLicensing.TabStop = False
        Me.picLicensing.Visible = False
        Me.picLicensing.WaitOnLoad = True
        '
        'bwUpdaterUI
        '
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.Color.LightGray
        Me.lblStatus.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.lblStatus.Location = New System.Drawing.Point(12, 105)
        Me.lblStatus.Margin = New System.Windows.Forms.Padding(3)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(306, 18)
        Me.lblStatus.TabIndex = 22
        Me.lblStatus.Text = ". . ."
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.LightGray
        Me.Label3.Location = New System.Drawing.Point(46, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.Label3.Size = New System.Drawing.Size(269, 26)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "Alberix Application Provider v1.0.0"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox7
        '
        Me.PictureBox7.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox7.BackgroundImage = My.Resources.Resources.loader_logo_white
        Me.PictureBox7.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox7.Location = New System.Drawing.Point(7, 5)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(40, 40)
        Me.PictureBox7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox7.TabIndex = 19
        Me.PictureBox7.TabStop = False
        '
        'picProgress
        '
        Me.picProgress.BackColor = System.Drawing.Color.Transparent
        Me.picProgress.BackgroundImage = My.Resources.Resources.loader_bar
        Me.picProgress.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picProgress.Location = New System.Drawing.Point(15, 120)
        Me.picProgress.Margin = New System.Windows.Forms.Padding(0)
        Me.picProgress.Name = "picProgress"
        Me.picProgress.Size = New System.Drawing.Size(300, 10)
        Me.picProgress.TabIndex = 23
        Me.picProgress.TabStop = False
        '
        'bwUpgrade
        '
        '
        'bwLicense
        '
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkGray
        Me.BackgroundImage = My.Resources.Resources.Loader_background
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(330, 137)
        Me.Controls.Add(Me.picProgress)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PictureBox7)
        Me.Controls.Add(Me.picLaunching)
        Me.Controls.Add(Me.picUpdating)
        Me.Controls.Add(Me.picLicensing)
        Me.Controls.Add(Me.lblStatus)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmMain"
        Me.ShowInTaskbar = False
        Me.Text = "Alberix Application Provider"
        CType(Me.picLaunching, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picUpdating, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLicensing, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picLaunching As System.Windows.Forms.PictureBox
    Friend WithEvents bwStarter As System.ComponentModel.BackgroundWorker
    Friend WithEvents picUpdating As System.Windows.Forms.PictureBox
    Friend WithEvents picLicensing As System.Windows.Forms.PictureBox
    Friend WithEvents bwUpdaterUI As System.ComponentModel.BackgroundWorker
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PictureBox7 As System.Windows.Forms.PictureBox
    Friend WithEvents picProgress As System.Windows.Forms.PictureBox
    Friend WithEvents bwUpgrade As System.ComponentModel.BackgroundWorker
    Friend WithEvents bwLicense As System.ComponentModel.BackgroundWorker
End Class
