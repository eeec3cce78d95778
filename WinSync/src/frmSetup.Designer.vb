<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetup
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetup))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtUrl = New System.Windows.Forms.TextBox()
        Me.txtPin = New System.Windows.Forms.TextBox()
        Me.txtContratto = New System.Windows.Forms.TextBox()
        Me.lblResult = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblPathRsync = New System.Windows.Forms.Label()
        Me.btnBrw = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtNomePc = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtProxyPort = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtProxyPwd = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtProxyUser = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtProxyUrl = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.chkAutoRun = New System.Windows.Forms.CheckBox()
        Me.ErrPrvd = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Panel1.SuspendLayout()
        CType(Me.ErrPrvd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 154)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(163, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Indirizzo completo del controllore:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 180)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(79, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Pin provvisorio:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 205)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Contratto:"
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsg.Location = New System.Drawing.Point(11, 7)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(517, 109)
        Me.lblMsg.TabIndex = 3
        Me.lblMsg.Text = "Inizializzazione del client di backup / aggiornamento:"
        '
        'btnOk
        '
        Me.btnOk.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOk.Location = New System.Drawing.Point(334, 415)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(92, 24)
        Me.btnOk.TabIndex = 5
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(431, 415)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(92, 24)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "RINUNCIA"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'txtUrl
        '
        Me.txtUrl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUrl.Location = New System.Drawing.Point(183, 151)
        Me.txtUrl.MaxLength = 200
        Me.txtUrl.Name = "txtUrl"
        Me.txtUrl.Size = New System.Drawing.Size(345, 20)
        Me.txtUrl.TabIndex = 1
        '
        'txtPin
        '
        Me.txtPin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPin.Location = New System.Drawing.Point(183, 177)
        Me.txtPin.MaxLength = 10
        Me.txtPin.Name = "txtPin"
        Me.txtPin.Size = New System.Drawing.Size(118, 20)
        Me.txtPin.TabIndex = 2
        '
        'txtContratto
        '
        Me.txtContratto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtContratto.Location = New System.Drawing.Point(183, 202)
        Me.txtContratto.MaxLength = 50
        Me.txtContratto.Name = "txtContratto"
        Me.txtContratto.Size = New System.Drawing.Size(243, 20)
        Me.txtContratto.TabIndex = 3
        '
        'lblResult
        '
        Me.lblResult.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblResult.Location = New System.Drawing.Point(8, 274)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Size = New System.Drawing.Size(511, 19)
        Me.lblResult.TabIndex = 9
        Me.lblResult.Text = "-"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 226)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(103, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Path comandi rsync:"
        '
        'lblPathRsync
        '
        Me.lblPathRsync.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblPathRsync.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPathRsync.Location = New System.Drawing.Point(9, 243)
        Me.lblPathRsync.Name = "lblPathRsync"
        Me.lblPathRsync.Size = New System.Drawing.Size(479, 21)
        Me.lblPathRsync.TabIndex = 4
        '
        'btnBrw
        '
        Me.btnBrw.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnBrw.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBrw.Location = New System.Drawing.Point(498, 243)
        Me.btnBrw.Name = "btnBrw"
        Me.btnBrw.Size = New System.Drawing.Size(30, 22)
        Me.btnBrw.TabIndex = 12
        Me.btnBrw.Text = "..."
        Me.btnBrw.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(9, 129)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(66, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Nome client:"
        '
        'txtNomePc
        '
        Me.txtNomePc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNomePc.Location = New System.Drawing.Point(183, 126)
        Me.txtNomePc.MaxLength = 10
        Me.txtNomePc.Name = "txtNomePc"
        Me.txtNomePc.Size = New System.Drawing.Size(243, 20)
        Me.txtNomePc.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.txtProxyPort)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.txtProxyPwd)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.txtProxyUser)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.txtProxyUrl)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Location = New System.Drawing.Point(9, 309)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(519, 89)
        Me.Panel1.TabIndex = 15
        '
        'txtProxyPort
        '
        Me.txtProxyPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyPort.Location = New System.Drawing.Point(91, 33)
        Me.txtProxyPort.MaxLength = 5
        Me.txtProxyPort.Name = "txtProxyPort"
        Me.txtProxyPort.Size = New System.Drawing.Size(48, 20)
        Me.txtProxyPort.TabIndex = 1
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(3, 40)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(32, 13)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Porta"
        '
        'txtProxyPwd
        '
        Me.txtProxyPwd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyPwd.Location = New System.Drawing.Point(337, 59)
        Me.txtProxyPwd.MaxLength = 20
        Me.txtProxyPwd.Name = "txtProxyPwd"
        Me.txtProxyPwd.Size = New System.Drawing.Size(172, 20)
        Me.txtProxyPwd.TabIndex = 3
        Me.txtProxyPwd.UseSystemPasswordChar = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(278, 66)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(53, 13)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "Password"
        '
        'txtProxyUser
        '
        Me.txtProxyUser.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyUser.Location = New System.Drawing.Point(91, 59)
        Me.txtProxyUser.MaxLength = 15
        Me.txtProxyUser.Name = "txtProxyUser"
        Me.txtProxyUser.Size = New System.Drawing.Size(181, 20)
        Me.txtProxyUser.TabIndex = 2
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(2, 66)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(39, 13)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Utente"
        '
        'txtProxyUrl
        '
        Me.txtProxyUrl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyUrl.Location = New System.Drawing.Point(92, 7)
        Me.txtProxyUrl.MaxLength = 200
        Me.txtProxyUrl.Name = "txtProxyUrl"
        Me.txtProxyUrl.Size = New System.Drawing.Size(418, 20)
        Me.txtProxyUrl.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 14)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(83, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Eventuale proxy"
        '
        'chkAutoRun
        '
        Me.chkAutoRun.AutoSize = True
        Me.chkAutoRun.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkAutoRun.Location = New System.Drawing.Point(12, 415)
        Me.chkAutoRun.Name = "chkAutoRun"
        Me.chkAutoRun.Size = New System.Drawing.Size(116, 17)
        Me.chkAutoRun.TabIndex = 16
        Me.chkAutoRun.Text = "Avvia in automatico"
        Me.chkAutoRun.UseVisualStyleBackColor = True
        '
        'ErrPrvd
        '
        Me.ErrPrvd.ContainerControl = Me
        '
        'frmSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(540, 447)
        Me.Controls.Add(Me.chkAutoRun)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.txtNomePc)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnBrw)
        Me.Controls.Add(Me.lblPathRsync)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblResult)
        Me.Controls.Add(Me.txtContratto)
        Me.Controls.Add(Me.txtPin)
        Me.Controls.Add(Me.txtUrl)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Inizializzazione e setup"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.ErrPrvd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtUrl As System.Windows.Forms.TextBox
    Friend WithEvents txtPin As System.Windows.Forms.TextBox
    Friend WithEvents txtContratto As System.Windows.Forms.TextBox
    Friend WithEvents lblResult As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblPathRsync As System.Windows.Forms.Label
    Friend WithEvents btnBrw As Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label5 As Windows.Forms.Label
    Friend WithEvents txtNomePc As Windows.Forms.TextBox
    Friend WithEvents Panel1 As Windows.Forms.Panel
    Friend WithEvents Label6 As Windows.Forms.Label
    Friend WithEvents txtProxyUrl As Windows.Forms.TextBox
    Friend WithEvents txtProxyPwd As Windows.Forms.TextBox
    Friend WithEvents Label8 As Windows.Forms.Label
    Friend WithEvents txtProxyUser As Windows.Forms.TextBox
    Friend WithEvents Label7 As Windows.Forms.Label
    Friend WithEvents txtProxyPort As Windows.Forms.TextBox
    Friend WithEvents Label9 As Windows.Forms.Label
    Friend WithEvents chkAutoRun As Windows.Forms.CheckBox
    Friend WithEvents ErrPrvd As Windows.Forms.ErrorProvider
End Class
