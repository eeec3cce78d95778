<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInst1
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInst1))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnCrea = New System.Windows.Forms.Button()
        Me.txtDirMx = New System.Windows.Forms.TextBox()
        Me.txtRepLoc = New System.Windows.Forms.TextBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.panGo = New System.Windows.Forms.Panel()
        Me.chkVeriSpace = New System.Windows.Forms.CheckBox()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.pbar = New System.Windows.Forms.ProgressBar()
        Me.lblPbWork = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panGo.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(58, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(108, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ATTENZIONE!"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Location = New System.Drawing.Point(17, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(346, 49)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Questo procedimento deve essere eseguito solo da personale specializzato alla pri" & _
            "ma installazione, poichè un uso inappropriato potrebbe portare alla perdita dei " & _
            "dati."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.exclamation
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(20, 15)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 40)
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(17, 173)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(199, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Cartella per la creazione repository locale"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(17, 124)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(179, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Cartella installazione attuale di Belrinor"
        '
        'btnCrea
        '
        Me.btnCrea.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCrea.Location = New System.Drawing.Point(138, 225)
        Me.btnCrea.Name = "btnCrea"
        Me.btnCrea.Size = New System.Drawing.Size(102, 27)
        Me.btnCrea.TabIndex = 5
        Me.btnCrea.Text = "crea repository"
        Me.btnCrea.UseVisualStyleBackColor = True
        '
        'txtDirMx
        '
        Me.txtDirMx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDirMx.Location = New System.Drawing.Point(20, 140)
        Me.txtDirMx.Name = "txtDirMx"
        Me.txtDirMx.ReadOnly = True
        Me.txtDirMx.Size = New System.Drawing.Size(343, 20)
        Me.txtDirMx.TabIndex = 6
        Me.txtDirMx.TabStop = False
        '
        'txtRepLoc
        '
        Me.txtRepLoc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRepLoc.Location = New System.Drawing.Point(20, 189)
        Me.txtRepLoc.Name = "txtRepLoc"
        Me.txtRepLoc.ReadOnly = True
        Me.txtRepLoc.Size = New System.Drawing.Size(343, 20)
        Me.txtRepLoc.TabIndex = 7
        Me.txtRepLoc.TabStop = False
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'panGo
        '
        Me.panGo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panGo.Controls.Add(Me.chkVeriSpace)
        Me.panGo.Controls.Add(Me.btnStop)
        Me.panGo.Controls.Add(Me.pbar)
        Me.panGo.Controls.Add(Me.lblPbWork)
        Me.panGo.Location = New System.Drawing.Point(17, 10)
        Me.panGo.Name = "panGo"
        Me.panGo.Size = New System.Drawing.Size(346, 111)
        Me.panGo.TabIndex = 8
        '
        'chkVeriSpace
        '
        Me.chkVeriSpace.AutoSize = True
        Me.chkVeriSpace.Checked = True
        Me.chkVeriSpace.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVeriSpace.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkVeriSpace.Location = New System.Drawing.Point(222, 85)
        Me.chkVeriSpace.Name = "chkVeriSpace"
        Me.chkVeriSpace.Size = New System.Drawing.Size(102, 17)
        Me.chkVeriSpace.TabIndex = 3
        Me.chkVeriSpace.Text = "Verifica lo spazio"
        Me.chkVeriSpace.UseVisualStyleBackColor = True
        '
        'btnStop
        '
        Me.btnStop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStop.Location = New System.Drawing.Point(120, 78)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(77, 28)
        Me.btnStop.TabIndex = 2
        Me.btnStop.Text = "stop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'pbar
        '
        Me.pbar.ForeColor = System.Drawing.Color.Green
        Me.pbar.Location = New System.Drawing.Point(14, 60)
        Me.pbar.Name = "pbar"
        Me.pbar.Size = New System.Drawing.Size(318, 12)
        Me.pbar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pbar.TabIndex = 1
        '
        'lblPbWork
        '
        Me.lblPbWork.BackColor = System.Drawing.Color.White
        Me.lblPbWork.Location = New System.Drawing.Point(2, 4)
        Me.lblPbWork.Name = "lblPbWork"
        Me.lblPbWork.Size = New System.Drawing.Size(339, 53)
        Me.lblPbWork.TabIndex = 0
        '
        'frmInst1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(382, 262)
        Me.Controls.Add(Me.panGo)
        Me.Controls.Add(Me.txtRepLoc)
        Me.Controls.Add(Me.txtDirMx)
        Me.Controls.Add(Me.btnCrea)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInst1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "prima installazione"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panGo.ResumeLayout(False)
        Me.panGo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnCrea As System.Windows.Forms.Button
    Friend WithEvents txtDirMx As System.Windows.Forms.TextBox
    Friend WithEvents txtRepLoc As System.Windows.Forms.TextBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents panGo As System.Windows.Forms.Panel
    Friend WithEvents pbar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblPbWork As System.Windows.Forms.Label
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents chkVeriSpace As System.Windows.Forms.CheckBox
End Class
