<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInstallKey
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInstallKey))
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblPathKey = New System.Windows.Forms.Label
        Me.btnBrowseFile = New System.Windows.Forms.Button
        Me.lblDest = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtIPsrv = New System.Windows.Forms.TextBox
        Me.btnLookupDns = New System.Windows.Forms.Button
        Me.lblIP = New System.Windows.Forms.Label
        Me.btnInstall = New System.Windows.Forms.Button
        Me.of1 = New System.Windows.Forms.OpenFileDialog
        Me.lblErrors = New System.Windows.Forms.Label
        Me.chkAllFlag = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblDestKey = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "File chiave:"
        '
        'lblPathKey
        '
        Me.lblPathKey.BackColor = System.Drawing.SystemColors.Window
        Me.lblPathKey.Location = New System.Drawing.Point(4, 20)
        Me.lblPathKey.Name = "lblPathKey"
        Me.lblPathKey.Size = New System.Drawing.Size(470, 16)
        Me.lblPathKey.TabIndex = 1
        '
        'btnBrowseFile
        '
        Me.btnBrowseFile.BackColor = System.Drawing.SystemColors.Control
        Me.btnBrowseFile.Location = New System.Drawing.Point(482, 20)
        Me.btnBrowseFile.Name = "btnBrowseFile"
        Me.btnBrowseFile.Size = New System.Drawing.Size(20, 16)
        Me.btnBrowseFile.TabIndex = 2
        Me.btnBrowseFile.Text = "*"
        Me.btnBrowseFile.UseVisualStyleBackColor = False
        '
        'lblDest
        '
        Me.lblDest.BackColor = System.Drawing.SystemColors.Window
        Me.lblDest.Location = New System.Drawing.Point(4, 90)
        Me.lblDest.Name = "lblDest"
        Me.lblDest.Size = New System.Drawing.Size(470, 16)
        Me.lblDest.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(2, 74)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(138, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Destinazione chiave server:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(2, 110)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Rsync server:"
        '
        'txtIPsrv
        '
        Me.txtIPsrv.Location = New System.Drawing.Point(4, 125)
        Me.txtIPsrv.Name = "txtIPsrv"
        Me.txtIPsrv.Size = New System.Drawing.Size(243, 20)
        Me.txtIPsrv.TabIndex = 6
        '
        'btnLookupDns
        '
        Me.btnLookupDns.BackColor = System.Drawing.SystemColors.Control
        Me.btnLookupDns.Location = New System.Drawing.Point(254, 125)
        Me.btnLookupDns.Name = "btnLookupDns"
        Me.btnLookupDns.Size = New System.Drawing.Size(60, 24)
        Me.btnLookupDns.TabIndex = 7
        Me.btnLookupDns.Text = "lookup ->"
        Me.btnLookupDns.UseVisualStyleBackColor = False
        '
        'lblIP
        '
        Me.lblIP.BackColor = System.Drawing.SystemColors.Window
        Me.lblIP.Location = New System.Drawing.Point(320, 128)
        Me.lblIP.Name = "lblIP"
        Me.lblIP.Size = New System.Drawing.Size(154, 16)
        Me.lblIP.TabIndex = 8
        '
        'btnInstall
        '
        Me.btnInstall.BackColor = System.Drawing.SystemColors.Control
        Me.btnInstall.Enabled = False
        Me.btnInstall.Location = New System.Drawing.Point(353, 181)
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(120, 25)
        Me.btnInstall.TabIndex = 9
        Me.btnInstall.Text = "installa"
        Me.btnInstall.UseVisualStyleBackColor = False
        '
        'of1
        '
        Me.of1.FileName = "OpenFileDialog1"
        '
        'lblErrors
        '
        Me.lblErrors.BackColor = System.Drawing.SystemColors.Info
        Me.lblErrors.Location = New System.Drawing.Point(4, 158)
        Me.lblErrors.Name = "lblErrors"
        Me.lblErrors.Size = New System.Drawing.Size(469, 17)
        Me.lblErrors.TabIndex = 11
        '
        'chkAllFlag
        '
        Me.chkAllFlag.AutoSize = True
        Me.chkAllFlag.Checked = True
        Me.chkAllFlag.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAllFlag.Location = New System.Drawing.Point(5, 189)
        Me.chkAllFlag.Name = "chkAllFlag"
        Me.chkAllFlag.Size = New System.Drawing.Size(179, 17)
        Me.chkAllFlag.TabIndex = 12
        Me.chkAllFlag.Text = "Installa anche la chiave comune"
        Me.chkAllFlag.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(1, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(141, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Destinazione chiave privata:"
        '
        'lblDestKey
        '
        Me.lblDestKey.BackColor = System.Drawing.SystemColors.Window
        Me.lblDestKey.Location = New System.Drawing.Point(4, 55)
        Me.lblDestKey.Name = "lblDestKey"
        Me.lblDestKey.Size = New System.Drawing.Size(470, 16)
        Me.lblDestKey.TabIndex = 14
        '
        'frmInstallKey
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(506, 211)
        Me.Controls.Add(Me.lblDestKey)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.chkAllFlag)
        Me.Controls.Add(Me.lblErrors)
        Me.Controls.Add(Me.btnInstall)
        Me.Controls.Add(Me.lblIP)
        Me.Controls.Add(Me.btnLookupDns)
        Me.Controls.Add(Me.txtIPsrv)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblDest)
        Me.Controls.Add(Me.btnBrowseFile)
        Me.Controls.Add(Me.lblPathKey)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInstallKey"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Installazione chiave privata"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblPathKey As System.Windows.Forms.Label
    Friend WithEvents btnBrowseFile As System.Windows.Forms.Button
    Friend WithEvents lblDest As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtIPsrv As System.Windows.Forms.TextBox
    Friend WithEvents btnLookupDns As System.Windows.Forms.Button
    Friend WithEvents lblIP As System.Windows.Forms.Label
    Friend WithEvents btnInstall As System.Windows.Forms.Button
    Friend WithEvents of1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblErrors As System.Windows.Forms.Label
    Friend WithEvents chkAllFlag As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblDestKey As System.Windows.Forms.Label
End Class
