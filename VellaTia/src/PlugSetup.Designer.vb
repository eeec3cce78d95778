<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PlugSetup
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
        Me.components = New System.ComponentModel.Container
        Me.chkBackup = New System.Windows.Forms.CheckBox
        Me.txtDirRep = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.DirBrw = New System.Windows.Forms.FolderBrowserDialog
        Me.lstExclude = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnDirRep = New System.Windows.Forms.Button
        Me.btnPex = New System.Windows.Forms.Button
        Me.btnMex = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.ErrDataEntry = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.btnPathBelrinor = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtRepoSrc = New System.Windows.Forms.TextBox
        Me.btnRepoSrc = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        CType(Me.ErrDataEntry, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkBackup
        '
        Me.chkBackup.AutoSize = True
        Me.chkBackup.Checked = True
        Me.chkBackup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBackup.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkBackup.Location = New System.Drawing.Point(18, 128)
        Me.chkBackup.Name = "chkBackup"
        Me.chkBackup.Size = New System.Drawing.Size(285, 17)
        Me.chkBackup.TabIndex = 0
        Me.chkBackup.Text = "Esegui sempre backup prima di applicare aggiornamenti"
        Me.chkBackup.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkBackup.UseVisualStyleBackColor = True
        '
        'txtDirRep
        '
        Me.txtDirRep.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDirRep.Location = New System.Drawing.Point(18, 95)
        Me.txtDirRep.Name = "txtDirRep"
        Me.txtDirRep.Size = New System.Drawing.Size(413, 20)
        Me.txtDirRep.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.txtDirRep, "Indicare il percorso dove eseguire un backup di sicurezza prima di applicare l'ag" & _
                "giornamento")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 72)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(138, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Cartella per backup versioni"
        '
        'lstExclude
        '
        Me.lstExclude.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstExclude.FormattingEnabled = True
        Me.lstExclude.Location = New System.Drawing.Point(18, 186)
        Me.lstExclude.Name = "lstExclude"
        Me.lstExclude.Size = New System.Drawing.Size(413, 119)
        Me.lstExclude.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.lstExclude, "Inserire le cartelle da escludere, come ad esempio quella delle copie interne o d" & _
                "egli archivi di esercizio")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 163)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(109, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Escludere / dati locali"
        '
        'btnDirRep
        '
        Me.btnDirRep.BackColor = System.Drawing.Color.Silver
        Me.btnDirRep.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDirRep.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDirRep.Location = New System.Drawing.Point(158, 67)
        Me.btnDirRep.Name = "btnDirRep"
        Me.btnDirRep.Size = New System.Drawing.Size(26, 22)
        Me.btnDirRep.TabIndex = 5
        Me.btnDirRep.Text = "+"
        Me.btnDirRep.UseVisualStyleBackColor = False
        '
        'btnPex
        '
        Me.btnPex.BackColor = System.Drawing.Color.Silver
        Me.btnPex.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPex.Location = New System.Drawing.Point(158, 158)
        Me.btnPex.Name = "btnPex"
        Me.btnPex.Size = New System.Drawing.Size(26, 22)
        Me.btnPex.TabIndex = 6
        Me.btnPex.Text = "+"
        Me.btnPex.UseVisualStyleBackColor = False
        '
        'btnMex
        '
        Me.btnMex.BackColor = System.Drawing.Color.Silver
        Me.btnMex.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMex.Location = New System.Drawing.Point(215, 158)
        Me.btnMex.Name = "btnMex"
        Me.btnMex.Size = New System.Drawing.Size(26, 22)
        Me.btnMex.TabIndex = 7
        Me.btnMex.Text = "-"
        Me.btnMex.UseVisualStyleBackColor = False
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.Silver
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.Location = New System.Drawing.Point(342, 311)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(89, 22)
        Me.btnSave.TabIndex = 8
        Me.btnSave.Text = "Salva"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'ErrDataEntry
        '
        Me.ErrDataEntry.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.AlwaysBlink
        Me.ErrDataEntry.ContainerControl = Me
        '
        'btnPathBelrinor
        '
        Me.btnPathBelrinor.BackColor = System.Drawing.Color.Silver
        Me.btnPathBelrinor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPathBelrinor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPathBelrinor.Location = New System.Drawing.Point(274, 151)
        Me.btnPathBelrinor.Name = "btnPathBelrinor"
        Me.btnPathBelrinor.Size = New System.Drawing.Size(157, 29)
        Me.btnPathBelrinor.TabIndex = 9
        Me.btnPathBelrinor.Text = "imposta directory di Belrinor"
        Me.btnPathBelrinor.UseVisualStyleBackColor = False
        Me.btnPathBelrinor.Visible = False
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ToolTipTitle = "Informazioni:"
        '
        'txtRepoSrc
        '
        Me.txtRepoSrc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRepoSrc.Location = New System.Drawing.Point(18, 36)
        Me.txtRepoSrc.Name = "txtRepoSrc"
        Me.txtRepoSrc.Size = New System.Drawing.Size(413, 20)
        Me.txtRepoSrc.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.txtRepoSrc, "Indicare il percorso da dove provengono gli aggiornamenti ricevuti per la procedur" & _
                "a")
        '
        'btnRepoSrc
        '
        Me.btnRepoSrc.BackColor = System.Drawing.Color.Silver
        Me.btnRepoSrc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRepoSrc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRepoSrc.Location = New System.Drawing.Point(158, 8)
        Me.btnRepoSrc.Name = "btnRepoSrc"
        Me.btnRepoSrc.Size = New System.Drawing.Size(26, 22)
        Me.btnRepoSrc.TabIndex = 12
        Me.btnRepoSrc.Text = "+"
        Me.btnRepoSrc.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 13)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Repository locale"
        '
        'PlugSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(453, 345)
        Me.Controls.Add(Me.btnRepoSrc)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtRepoSrc)
        Me.Controls.Add(Me.btnPathBelrinor)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnMex)
        Me.Controls.Add(Me.btnPex)
        Me.Controls.Add(Me.btnDirRep)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lstExclude)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtDirRep)
        Me.Controls.Add(Me.chkBackup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PlugSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PlugSetup"
        CType(Me.ErrDataEntry, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkBackup As System.Windows.Forms.CheckBox
    Friend WithEvents txtDirRep As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DirBrw As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lstExclude As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnDirRep As System.Windows.Forms.Button
    Friend WithEvents btnPex As System.Windows.Forms.Button
    Friend WithEvents btnMex As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents ErrDataEntry As System.Windows.Forms.ErrorProvider
    Friend WithEvents btnPathBelrinor As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnRepoSrc As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtRepoSrc As System.Windows.Forms.TextBox
End Class
