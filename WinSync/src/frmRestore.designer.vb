<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRestore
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRestore))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblScegliDir = New System.Windows.Forms.LinkLabel()
        Me.chkOrigine = New System.Windows.Forms.CheckBox()
        Me.txtDirDest = New System.Windows.Forms.TextBox()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.txtMask = New System.Windows.Forms.TextBox()
        Me.chkByFile = New System.Windows.Forms.CheckBox()
        Me.splListe = New System.Windows.Forms.SplitContainer()
        Me.tv1 = New System.Windows.Forms.TreeView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ComandiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EseguiUnaSimulazioneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EseguiIlRispristinoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EsciToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.pb1 = New System.Windows.Forms.ProgressBar()
        Me.bgRun = New System.ComponentModel.BackgroundWorker()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.splListe.Panel1.SuspendLayout()
        Me.splListe.Panel2.SuspendLayout()
        Me.splListe.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.lblScegliDir)
        Me.Panel1.Controls.Add(Me.chkOrigine)
        Me.Panel1.Controls.Add(Me.txtDirDest)
        Me.Panel1.Location = New System.Drawing.Point(1, 369)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(575, 42)
        Me.Panel1.TabIndex = 0
        '
        'lblScegliDir
        '
        Me.lblScegliDir.AutoSize = True
        Me.lblScegliDir.Location = New System.Drawing.Point(3, 3)
        Me.lblScegliDir.Name = "lblScegliDir"
        Me.lblScegliDir.Size = New System.Drawing.Size(64, 13)
        Me.lblScegliDir.TabIndex = 2
        Me.lblScegliDir.TabStop = True
        Me.lblScegliDir.Text = "Ripristina in:"
        '
        'chkOrigine
        '
        Me.chkOrigine.AutoSize = True
        Me.chkOrigine.Location = New System.Drawing.Point(73, 3)
        Me.chkOrigine.Name = "chkOrigine"
        Me.chkOrigine.Size = New System.Drawing.Size(175, 17)
        Me.chkOrigine.TabIndex = 0
        Me.chkOrigine.Text = "Ripristina nel percorso di origine"
        Me.chkOrigine.UseVisualStyleBackColor = True
        '
        'txtDirDest
        '
        Me.txtDirDest.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtDirDest.Location = New System.Drawing.Point(0, 22)
        Me.txtDirDest.Name = "txtDirDest"
        Me.txtDirDest.Size = New System.Drawing.Size(575, 20)
        Me.txtDirDest.TabIndex = 1
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.Controls.Add(Me.txtMask)
        Me.Panel3.Controls.Add(Me.chkByFile)
        Me.Panel3.Location = New System.Drawing.Point(1, 27)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(575, 45)
        Me.Panel3.TabIndex = 3
        '
        'txtMask
        '
        Me.txtMask.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtMask.Location = New System.Drawing.Point(0, 25)
        Me.txtMask.Name = "txtMask"
        Me.txtMask.Size = New System.Drawing.Size(575, 20)
        Me.txtMask.TabIndex = 0
        '
        'chkByFile
        '
        Me.chkByFile.AutoSize = True
        Me.chkByFile.Location = New System.Drawing.Point(3, 3)
        Me.chkByFile.Name = "chkByFile"
        Me.chkByFile.Size = New System.Drawing.Size(206, 17)
        Me.chkByFile.TabIndex = 0
        Me.chkByFile.Text = "Ripristino rapido tramite nome oggetto:"
        Me.chkByFile.UseVisualStyleBackColor = True
        '
        'splListe
        '
        Me.splListe.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.splListe.Location = New System.Drawing.Point(0, 78)
        Me.splListe.Name = "splListe"
        '
        'splListe.Panel1
        '
        Me.splListe.Panel1.Controls.Add(Me.tv1)
        '
        'splListe.Panel2
        '
        Me.splListe.Panel2.Controls.Add(Me.lv1)
        Me.splListe.Size = New System.Drawing.Size(575, 285)
        Me.splListe.SplitterDistance = 220
        Me.splListe.TabIndex = 4
        '
        'tv1
        '
        Me.tv1.CheckBoxes = True
        Me.tv1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tv1.HideSelection = False
        Me.tv1.ImageIndex = 2
        Me.tv1.ImageList = Me.ImageList1
        Me.tv1.Location = New System.Drawing.Point(0, 0)
        Me.tv1.Name = "tv1"
        Me.tv1.SelectedImageIndex = 1
        Me.tv1.Size = New System.Drawing.Size(220, 285)
        Me.tv1.TabIndex = 0
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "back")
        Me.ImageList1.Images.SetKeyName(1, "open")
        Me.ImageList1.Images.SetKeyName(2, "fold")
        Me.ImageList1.Images.SetKeyName(3, "docu")
        '
        'lv1
        '
        Me.lv1.CheckBoxes = True
        Me.lv1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lv1.HideSelection = False
        Me.lv1.LargeImageList = Me.ImageList1
        Me.lv1.Location = New System.Drawing.Point(0, 0)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(351, 285)
        Me.lv1.TabIndex = 0
        Me.lv1.UseCompatibleStateImageBehavior = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ComandiToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(576, 24)
        Me.MenuStrip1.TabIndex = 5
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ComandiToolStripMenuItem
        '
        Me.ComandiToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EseguiUnaSimulazioneToolStripMenuItem, Me.EseguiIlRispristinoToolStripMenuItem, Me.EsciToolStripMenuItem})
        Me.ComandiToolStripMenuItem.Name = "ComandiToolStripMenuItem"
        Me.ComandiToolStripMenuItem.Size = New System.Drawing.Size(60, 20)
        Me.ComandiToolStripMenuItem.Text = "Comandi"
        '
        'EseguiUnaSimulazioneToolStripMenuItem
        '
        Me.EseguiUnaSimulazioneToolStripMenuItem.Name = "EseguiUnaSimulazioneToolStripMenuItem"
        Me.EseguiUnaSimulazioneToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.EseguiUnaSimulazioneToolStripMenuItem.Text = "Esegui una simulazione"
        '
        'EseguiIlRispristinoToolStripMenuItem
        '
        Me.EseguiIlRispristinoToolStripMenuItem.Name = "EseguiIlRispristinoToolStripMenuItem"
        Me.EseguiIlRispristinoToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.EseguiIlRispristinoToolStripMenuItem.Text = "Esegui il rispristino"
        '
        'EsciToolStripMenuItem
        '
        Me.EsciToolStripMenuItem.Name = "EsciToolStripMenuItem"
        Me.EsciToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.EsciToolStripMenuItem.Text = "Esci"
        '
        'pb1
        '
        Me.pb1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pb1.Location = New System.Drawing.Point(0, 417)
        Me.pb1.Name = "pb1"
        Me.pb1.Size = New System.Drawing.Size(576, 15)
        Me.pb1.TabIndex = 6
        '
        'bgRun
        '
        Me.bgRun.WorkerReportsProgress = True
        '
        'frmRestore
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(576, 432)
        Me.Controls.Add(Me.pb1)
        Me.Controls.Add(Me.splListe)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmRestore"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = ".: ripristini :."
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.splListe.Panel1.ResumeLayout(False)
        Me.splListe.Panel2.ResumeLayout(False)
        Me.splListe.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtDirDest As TextBox
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents chkOrigine As CheckBox
    Friend WithEvents lblScegliDir As LinkLabel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents chkByFile As CheckBox
    Friend WithEvents txtMask As TextBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents splListe As SplitContainer
    Friend WithEvents tv1 As TreeView
    Friend WithEvents lv1 As ListView
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents ComandiToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EseguiUnaSimulazioneToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EseguiIlRispristinoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EsciToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents pb1 As ProgressBar
    Friend WithEvents bgRun As System.ComponentModel.BackgroundWorker
End Class
