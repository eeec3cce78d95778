<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSync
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSync))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RipristinaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.StatoBackupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatoAggiornamentiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.EseguiSubitoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AggiornamentiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChiudiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimerCore = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblSito = New System.Windows.Forms.Label()
        Me.lblID = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblRsync = New System.Windows.Forms.Label()
        Me.btnBackup = New System.Windows.Forms.Button()
        Me.mnuEleBackup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnLinkStatoBk = New System.Windows.Forms.Button()
        Me.btnStatoAgg = New System.Windows.Forms.Button()
        Me.lblMsgs = New System.Windows.Forms.Label()
        Me.lblProcess = New System.Windows.Forms.Label()
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.AzioniToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NascondiQuestaFinestraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.InstallaChiavePubblicaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VerificaChiavePubblicaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ForzaLetturaConfigurazioneOraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatoDelleAttivitàToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChiudiWinSyncToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ImpostazioniGeneraliToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.of1 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnAggiorna = New System.Windows.Forms.Button()
        Me.mnuEleAgg = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnDoc = New System.Windows.Forms.Button()
        Me.mnuDoc = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ErrDisplay = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.CheckStart = New System.Windows.Forms.CheckBox()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.mnuMain.SuspendLayout()
        CType(Me.ErrDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.NotifyIcon1.BalloonTipText = "Procedura trasferimento dati ed allineamento archivi" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.NotifyIcon1.BalloonTipTitle = "WinSync"
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "WinSync"
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RipristinaToolStripMenuItem, Me.ToolStripMenuItem2, Me.StatoBackupToolStripMenuItem, Me.StatoAggiornamentiToolStripMenuItem, Me.ToolStripMenuItem3, Me.EseguiSubitoToolStripMenuItem, Me.AggiornamentiToolStripMenuItem, Me.ToolStripMenuItem7, Me.ChiudiToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(208, 154)
        '
        'RipristinaToolStripMenuItem
        '
        Me.RipristinaToolStripMenuItem.Name = "RipristinaToolStripMenuItem"
        Me.RipristinaToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.RipristinaToolStripMenuItem.Text = "Apri pannello di controllo"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(204, 6)
        '
        'StatoBackupToolStripMenuItem
        '
        Me.StatoBackupToolStripMenuItem.Name = "StatoBackupToolStripMenuItem"
        Me.StatoBackupToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.StatoBackupToolStripMenuItem.Text = "Stato backup"
        '
        'StatoAggiornamentiToolStripMenuItem
        '
        Me.StatoAggiornamentiToolStripMenuItem.Name = "StatoAggiornamentiToolStripMenuItem"
        Me.StatoAggiornamentiToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.StatoAggiornamentiToolStripMenuItem.Text = "Stato aggiornamenti"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(204, 6)
        '
        'EseguiSubitoToolStripMenuItem
        '
        Me.EseguiSubitoToolStripMenuItem.Name = "EseguiSubitoToolStripMenuItem"
        Me.EseguiSubitoToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.EseguiSubitoToolStripMenuItem.Text = "Esegui subito:"
        '
        'AggiornamentiToolStripMenuItem
        '
        Me.AggiornamentiToolStripMenuItem.Name = "AggiornamentiToolStripMenuItem"
        Me.AggiornamentiToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.AggiornamentiToolStripMenuItem.Text = "Aggiornamenti"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(204, 6)
        '
        'ChiudiToolStripMenuItem
        '
        Me.ChiudiToolStripMenuItem.Name = "ChiudiToolStripMenuItem"
        Me.ChiudiToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.ChiudiToolStripMenuItem.Text = "Termina WinSync"
        '
        'TimerCore
        '
        Me.TimerCore.Interval = 1000
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Identificativo:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(3, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Sito riferimento:"
        '
        'lblSito
        '
        Me.lblSito.BackColor = System.Drawing.SystemColors.Info
        Me.lblSito.Location = New System.Drawing.Point(105, 59)
        Me.lblSito.Name = "lblSito"
        Me.lblSito.Size = New System.Drawing.Size(431, 13)
        Me.lblSito.TabIndex = 3
        Me.lblSito.Text = "."
        '
        'lblID
        '
        Me.lblID.BackColor = System.Drawing.SystemColors.Window
        Me.lblID.Location = New System.Drawing.Point(105, 35)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(45, 13)
        Me.lblID.TabIndex = 4
        Me.lblID.Text = "0"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 82)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Rsync server:"
        '
        'lblRsync
        '
        Me.lblRsync.BackColor = System.Drawing.SystemColors.Info
        Me.lblRsync.Location = New System.Drawing.Point(105, 82)
        Me.lblRsync.Name = "lblRsync"
        Me.lblRsync.Size = New System.Drawing.Size(431, 13)
        Me.lblRsync.TabIndex = 6
        Me.lblRsync.Text = "."
        '
        'btnBackup
        '
        Me.btnBackup.ContextMenuStrip = Me.mnuEleBackup
        Me.btnBackup.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBackup.Location = New System.Drawing.Point(6, 134)
        Me.btnBackup.Name = "btnBackup"
        Me.btnBackup.Size = New System.Drawing.Size(82, 26)
        Me.btnBackup.TabIndex = 8
        Me.btnBackup.Text = "esegui..."
        Me.btnBackup.UseVisualStyleBackColor = True
        '
        'mnuEleBackup
        '
        Me.mnuEleBackup.Name = "mnuEleBackup"
        Me.mnuEleBackup.Size = New System.Drawing.Size(61, 4)
        '
        'btnLinkStatoBk
        '
        Me.btnLinkStatoBk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLinkStatoBk.Location = New System.Drawing.Point(363, 134)
        Me.btnLinkStatoBk.Name = "btnLinkStatoBk"
        Me.btnLinkStatoBk.Size = New System.Drawing.Size(82, 26)
        Me.btnLinkStatoBk.TabIndex = 10
        Me.btnLinkStatoBk.Text = "stato backup"
        Me.btnLinkStatoBk.UseVisualStyleBackColor = True
        '
        'btnStatoAgg
        '
        Me.btnStatoAgg.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStatoAgg.Location = New System.Drawing.Point(451, 134)
        Me.btnStatoAgg.Name = "btnStatoAgg"
        Me.btnStatoAgg.Size = New System.Drawing.Size(82, 26)
        Me.btnStatoAgg.TabIndex = 11
        Me.btnStatoAgg.Text = "stato agg.nti"
        Me.btnStatoAgg.UseVisualStyleBackColor = True
        '
        'lblMsgs
        '
        Me.lblMsgs.BackColor = System.Drawing.SystemColors.Info
        Me.lblMsgs.Location = New System.Drawing.Point(3, 104)
        Me.lblMsgs.Name = "lblMsgs"
        Me.lblMsgs.Size = New System.Drawing.Size(533, 14)
        Me.lblMsgs.TabIndex = 13
        Me.lblMsgs.Text = "--"
        '
        'lblProcess
        '
        Me.lblProcess.BackColor = System.Drawing.SystemColors.Info
        Me.lblProcess.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblProcess.Location = New System.Drawing.Point(156, 35)
        Me.lblProcess.Name = "lblProcess"
        Me.lblProcess.Size = New System.Drawing.Size(157, 13)
        Me.lblProcess.TabIndex = 14
        Me.lblProcess.Text = "-"
        Me.lblProcess.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AzioniToolStripMenuItem})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(538, 24)
        Me.mnuMain.TabIndex = 15
        Me.mnuMain.Text = "MenuStrip1"
        '
        'AzioniToolStripMenuItem
        '
        Me.AzioniToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NascondiQuestaFinestraToolStripMenuItem, Me.ToolStripMenuItem5, Me.InstallaChiavePubblicaToolStripMenuItem, Me.VerificaChiavePubblicaToolStripMenuItem, Me.ToolStripMenuItem1, Me.ForzaLetturaConfigurazioneOraToolStripMenuItem, Me.StatoDelleAttivitàToolStripMenuItem, Me.ToolStripMenuItem6, Me.ChiudiWinSyncToolStripMenuItem, Me.ToolStripMenuItem4, Me.ImpostazioniGeneraliToolStripMenuItem})
        Me.AzioniToolStripMenuItem.Name = "AzioniToolStripMenuItem"
        Me.AzioniToolStripMenuItem.Size = New System.Drawing.Size(69, 20)
        Me.AzioniToolStripMenuItem.Text = "Strumenti"
        '
        'NascondiQuestaFinestraToolStripMenuItem
        '
        Me.NascondiQuestaFinestraToolStripMenuItem.Name = "NascondiQuestaFinestraToolStripMenuItem"
        Me.NascondiQuestaFinestraToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.NascondiQuestaFinestraToolStripMenuItem.Text = "Nascondi questa finestra"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(237, 6)
        '
        'InstallaChiavePubblicaToolStripMenuItem
        '
        Me.InstallaChiavePubblicaToolStripMenuItem.Name = "InstallaChiavePubblicaToolStripMenuItem"
        Me.InstallaChiavePubblicaToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.InstallaChiavePubblicaToolStripMenuItem.Text = "Installa chiave privata"
        '
        'VerificaChiavePubblicaToolStripMenuItem
        '
        Me.VerificaChiavePubblicaToolStripMenuItem.Name = "VerificaChiavePubblicaToolStripMenuItem"
        Me.VerificaChiavePubblicaToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.VerificaChiavePubblicaToolStripMenuItem.Text = "Verifica chiave e registra rsync"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(237, 6)
        '
        'ForzaLetturaConfigurazioneOraToolStripMenuItem
        '
        Me.ForzaLetturaConfigurazioneOraToolStripMenuItem.Name = "ForzaLetturaConfigurazioneOraToolStripMenuItem"
        Me.ForzaLetturaConfigurazioneOraToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.ForzaLetturaConfigurazioneOraToolStripMenuItem.Text = "Forza lettura configurazione ora"
        '
        'StatoDelleAttivitàToolStripMenuItem
        '
        Me.StatoDelleAttivitàToolStripMenuItem.Name = "StatoDelleAttivitàToolStripMenuItem"
        Me.StatoDelleAttivitàToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.StatoDelleAttivitàToolStripMenuItem.Text = "Stato delle attività"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(237, 6)
        '
        'ChiudiWinSyncToolStripMenuItem
        '
        Me.ChiudiWinSyncToolStripMenuItem.Name = "ChiudiWinSyncToolStripMenuItem"
        Me.ChiudiWinSyncToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.ChiudiWinSyncToolStripMenuItem.Text = "Termina WinSync"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(237, 6)
        '
        'ImpostazioniGeneraliToolStripMenuItem
        '
        Me.ImpostazioniGeneraliToolStripMenuItem.Name = "ImpostazioniGeneraliToolStripMenuItem"
        Me.ImpostazioniGeneraliToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.ImpostazioniGeneraliToolStripMenuItem.Text = "Impostazioni generali"
        '
        'btnAggiorna
        '
        Me.btnAggiorna.ContextMenuStrip = Me.mnuEleAgg
        Me.btnAggiorna.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAggiorna.Location = New System.Drawing.Point(94, 134)
        Me.btnAggiorna.Name = "btnAggiorna"
        Me.btnAggiorna.Size = New System.Drawing.Size(82, 26)
        Me.btnAggiorna.TabIndex = 16
        Me.btnAggiorna.Text = "opzioni..."
        Me.btnAggiorna.UseVisualStyleBackColor = True
        '
        'mnuEleAgg
        '
        Me.mnuEleAgg.Name = "mnuEleBackup"
        Me.mnuEleAgg.Size = New System.Drawing.Size(61, 4)
        '
        'btnDoc
        '
        Me.btnDoc.ContextMenuStrip = Me.mnuEleAgg
        Me.btnDoc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDoc.Location = New System.Drawing.Point(182, 134)
        Me.btnDoc.Name = "btnDoc"
        Me.btnDoc.Size = New System.Drawing.Size(82, 26)
        Me.btnDoc.TabIndex = 17
        Me.btnDoc.Text = "documenti"
        Me.btnDoc.UseVisualStyleBackColor = True
        Me.btnDoc.Visible = False
        '
        'mnuDoc
        '
        Me.mnuDoc.Name = "mnuDoc"
        Me.mnuDoc.Size = New System.Drawing.Size(61, 4)
        '
        'ErrDisplay
        '
        Me.ErrDisplay.ContainerControl = Me
        '
        'CheckStart
        '
        Me.CheckStart.AutoSize = True
        Me.CheckStart.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CheckStart.Location = New System.Drawing.Point(450, 34)
        Me.CheckStart.Name = "CheckStart"
        Me.CheckStart.Size = New System.Drawing.Size(86, 17)
        Me.CheckStart.TabIndex = 18
        Me.CheckStart.Text = "Start threads"
        Me.CheckStart.UseVisualStyleBackColor = True
        '
        'frmSync
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(538, 164)
        Me.Controls.Add(Me.btnDoc)
        Me.Controls.Add(Me.mnuMain)
        Me.Controls.Add(Me.lblMsgs)
        Me.Controls.Add(Me.lblRsync)
        Me.Controls.Add(Me.CheckStart)
        Me.Controls.Add(Me.btnAggiorna)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblSito)
        Me.Controls.Add(Me.btnBackup)
        Me.Controls.Add(Me.lblID)
        Me.Controls.Add(Me.lblProcess)
        Me.Controls.Add(Me.btnLinkStatoBk)
        Me.Controls.Add(Me.btnStatoAgg)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ShowInTaskbar = False
        Me.MainMenuStrip = Me.mnuMain
        Me.MaximizeBox = False
        Me.Name = "frmSync"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WinSync"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        CType(Me.ErrDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RipristinaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChiudiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimerCore As System.Windows.Forms.Timer
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents lblSito As Label
    Friend WithEvents lblID As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents lblRsync As Label
    Friend WithEvents btnBackup As Button
    Friend WithEvents btnLinkStatoBk As Button
    Friend WithEvents btnStatoAgg As Button
    Friend WithEvents lblMsgs As Label
    Friend WithEvents lblProcess As Label
    Friend WithEvents mnuMain As MenuStrip
    Friend WithEvents AzioniToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InstallaChiavePubblicaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VerificaChiavePubblicaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents mnuEleBackup As ContextMenuStrip
    Friend WithEvents of1 As OpenFileDialog
    Friend WithEvents ForzaLetturaConfigurazioneOraToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents btnAggiorna As Button
    Friend WithEvents mnuEleAgg As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Friend WithEvents StatoBackupToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents StatoAggiornamentiToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As ToolStripSeparator
    Friend WithEvents EseguiSubitoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NascondiQuestaFinestraToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem6 As ToolStripSeparator
    Friend WithEvents ChiudiWinSyncToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AggiornamentiToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As ToolStripSeparator
    Friend WithEvents StatoDelleAttivitàToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents btnDoc As Button
    Friend WithEvents mnuDoc As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem4 As ToolStripSeparator
    Friend WithEvents ImpostazioniGeneraliToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ErrDisplay As ErrorProvider
    Friend WithEvents CheckStart As CheckBox
End Class
