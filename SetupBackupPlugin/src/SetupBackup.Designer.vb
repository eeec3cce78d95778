<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetupBackup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SetupBackup))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.RILEGGIToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RILEGGIToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.AGGIORNAECHIUDIToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AGGIORNAToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.NUOVOToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCinc = New System.Windows.Forms.Button()
        Me.lvInc = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnInc = New System.Windows.Forms.Button()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCexc = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lvExc = New System.Windows.Forms.ListView()
        Me.btnExcl = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.pb1 = New System.Windows.Forms.ProgressBar()
        Me.btnClock = New System.Windows.Forms.Button()
        Me.txtTimeSec = New System.Windows.Forms.TextBox()
        Me.txtNmod = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbTipoBackup = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnPath = New System.Windows.Forms.Button()
        Me.lblPath = New System.Windows.Forms.Label()
        Me.cmbPath = New System.Windows.Forms.ComboBox()
        Me.fbd = New System.Windows.Forms.FolderBrowserDialog()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.FileSystemWatcher1 = New System.IO.FileSystemWatcher()
        Me.StatusStrip1.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileSystemWatcher1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownButton1, Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 378)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(574, 22)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RILEGGIToolStripMenuItem1, Me.RILEGGIToolStripMenuItem, Me.AGGIORNAECHIUDIToolStripMenuItem, Me.AGGIORNAToolStripMenuItem, Me.ToolStripMenuItem1, Me.NUOVOToolStripMenuItem})
        Me.ToolStripDropDownButton1.Image = CType(resources.GetObject("ToolStripDropDownButton1.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(72, 20)
        Me.ToolStripDropDownButton1.Text = "AZIONI"
        '
        'RILEGGIToolStripMenuItem1
        '
        Me.RILEGGIToolStripMenuItem1.Name = "RILEGGIToolStripMenuItem1"
        Me.RILEGGIToolStripMenuItem1.Size = New System.Drawing.Size(219, 22)
        Me.RILEGGIToolStripMenuItem1.Text = "RILEGGI CONFIGURAZIONE"
        '
        'RILEGGIToolStripMenuItem
        '
        Me.RILEGGIToolStripMenuItem.Name = "RILEGGIToolStripMenuItem"
        Me.RILEGGIToolStripMenuItem.Size = New System.Drawing.Size(216, 6)
        '
        'AGGIORNAECHIUDIToolStripMenuItem
        '
        Me.AGGIORNAECHIUDIToolStripMenuItem.Name = "AGGIORNAECHIUDIToolStripMenuItem"
        Me.AGGIORNAECHIUDIToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.AGGIORNAECHIUDIToolStripMenuItem.Text = "MEMORIZZA E CHIUDI"
        '
        'AGGIORNAToolStripMenuItem
        '
        Me.AGGIORNAToolStripMenuItem.Name = "AGGIORNAToolStripMenuItem"
        Me.AGGIORNAToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.AGGIORNAToolStripMenuItem.Text = "MEMORIZZA"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(216, 6)
        '
        'NUOVOToolStripMenuItem
        '
        Me.NUOVOToolStripMenuItem.Name = "NUOVOToolStripMenuItem"
        Me.NUOVOToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.NUOVOToolStripMenuItem.Text = "NUOVO"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(487, 17)
        Me.ToolStripStatusLabel1.Spring = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "photo-album--plus.png")
        Me.ImageList1.Images.SetKeyName(1, "node-select-child.png")
        Me.ImageList1.Images.SetKeyName(2, "cross-script.png")
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.Controls.Add(Me.SplitContainer2, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(574, 378)
        Me.TableLayoutPanel3.TabIndex = 5
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(3, 88)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.TableLayoutPanel1)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.TableLayoutPanel2)
        Me.SplitContainer2.Size = New System.Drawing.Size(568, 287)
        Me.SplitContainer2.SplitterDistance = 270
        Me.SplitContainer2.TabIndex = 5
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.btnCinc, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lvInc, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnInc, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(270, 287)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'btnCinc
        '
        Me.btnCinc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCinc.ImageKey = "cross-script.png"
        Me.btnCinc.ImageList = Me.ImageList1
        Me.btnCinc.Location = New System.Drawing.Point(132, 3)
        Me.btnCinc.Name = "btnCinc"
        Me.btnCinc.Size = New System.Drawing.Size(28, 18)
        Me.btnCinc.TabIndex = 5
        Me.btnCinc.Text = "*"
        Me.btnCinc.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnCinc.UseVisualStyleBackColor = True
        '
        'lvInc
        '
        Me.lvInc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.lvInc, 3)
        Me.lvInc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvInc.GridLines = True
        Me.lvInc.Location = New System.Drawing.Point(3, 27)
        Me.lvInc.Name = "lvInc"
        Me.lvInc.Size = New System.Drawing.Size(264, 257)
        Me.lvInc.TabIndex = 1
        Me.lvInc.UseCompatibleStateImageBehavior = False
        Me.lvInc.View = System.Windows.Forms.View.List
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Files da includere"
        '
        'btnInc
        '
        Me.btnInc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInc.ImageKey = "photo-album--plus.png"
        Me.btnInc.ImageList = Me.ImageList1
        Me.btnInc.Location = New System.Drawing.Point(98, 3)
        Me.btnInc.Name = "btnInc"
        Me.btnInc.Size = New System.Drawing.Size(28, 18)
        Me.btnInc.TabIndex = 3
        Me.btnInc.Text = "*"
        Me.btnInc.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnInc.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.btnCexc, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lvExc, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.btnExcl, 1, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(294, 287)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'btnCexc
        '
        Me.btnCexc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCexc.ImageKey = "cross-script.png"
        Me.btnCexc.ImageList = Me.ImageList1
        Me.btnCexc.Location = New System.Drawing.Point(135, 3)
        Me.btnCexc.Name = "btnCexc"
        Me.btnCexc.Size = New System.Drawing.Size(28, 18)
        Me.btnCexc.TabIndex = 6
        Me.btnCexc.Text = "*"
        Me.btnCexc.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnCexc.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(92, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Files da escludere"
        '
        'lvExc
        '
        Me.lvExc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel2.SetColumnSpan(Me.lvExc, 3)
        Me.lvExc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvExc.FullRowSelect = True
        Me.lvExc.GridLines = True
        Me.lvExc.Location = New System.Drawing.Point(3, 27)
        Me.lvExc.Name = "lvExc"
        Me.lvExc.Size = New System.Drawing.Size(289, 257)
        Me.lvExc.TabIndex = 1
        Me.lvExc.UseCompatibleStateImageBehavior = False
        Me.lvExc.View = System.Windows.Forms.View.List
        '
        'btnExcl
        '
        Me.btnExcl.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExcl.ImageIndex = 0
        Me.btnExcl.ImageList = Me.ImageList1
        Me.btnExcl.Location = New System.Drawing.Point(101, 3)
        Me.btnExcl.Name = "btnExcl"
        Me.btnExcl.Size = New System.Drawing.Size(28, 18)
        Me.btnExcl.TabIndex = 4
        Me.btnExcl.Text = "..."
        Me.btnExcl.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.pb1)
        Me.Panel1.Controls.Add(Me.btnClock)
        Me.Panel1.Controls.Add(Me.txtTimeSec)
        Me.Panel1.Controls.Add(Me.txtNmod)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.cmbTipoBackup)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.btnPath)
        Me.Panel1.Controls.Add(Me.lblPath)
        Me.Panel1.Controls.Add(Me.cmbPath)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(568, 79)
        Me.Panel1.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(477, 46)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(44, 13)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "secondi"
        '
        'pb1
        '
        Me.pb1.Location = New System.Drawing.Point(0, 67)
        Me.pb1.Name = "pb1"
        Me.pb1.Size = New System.Drawing.Size(567, 11)
        Me.pb1.TabIndex = 22
        Me.pb1.Visible = False
        '
        'btnClock
        '
        Me.btnClock.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClock.Image = CType(resources.GetObject("btnClock.Image"), System.Drawing.Image)
        Me.btnClock.Location = New System.Drawing.Point(528, 43)
        Me.btnClock.Name = "btnClock"
        Me.btnClock.Size = New System.Drawing.Size(20, 21)
        Me.btnClock.TabIndex = 21
        Me.btnClock.Text = "..."
        Me.btnClock.UseVisualStyleBackColor = True
        '
        'txtTimeSec
        '
        Me.txtTimeSec.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTimeSec.Location = New System.Drawing.Point(448, 43)
        Me.txtTimeSec.MaxLength = 3
        Me.txtTimeSec.Name = "txtTimeSec"
        Me.txtTimeSec.Size = New System.Drawing.Size(28, 20)
        Me.txtTimeSec.TabIndex = 20
        Me.txtTimeSec.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtNmod
        '
        Me.txtNmod.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNmod.Location = New System.Drawing.Point(370, 43)
        Me.txtNmod.MaxLength = 3
        Me.txtNmod.Name = "txtNmod"
        Me.txtNmod.Size = New System.Drawing.Size(28, 20)
        Me.txtNmod.TabIndex = 19
        Me.txtNmod.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(404, 46)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(40, 13)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "e dopo"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(260, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 13)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "TRIGGER modifiche"
        '
        'cmbTipoBackup
        '
        Me.cmbTipoBackup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoBackup.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbTipoBackup.FormattingEnabled = True
        Me.cmbTipoBackup.Location = New System.Drawing.Point(90, 43)
        Me.cmbTipoBackup.Name = "cmbTipoBackup"
        Me.cmbTipoBackup.Size = New System.Drawing.Size(165, 21)
        Me.cmbTipoBackup.TabIndex = 16
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(78, 13)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Tipo di backup"
        '
        'btnPath
        '
        Me.btnPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPath.ImageIndex = 1
        Me.btnPath.ImageList = Me.ImageList1
        Me.btnPath.Location = New System.Drawing.Point(528, 14)
        Me.btnPath.Name = "btnPath"
        Me.btnPath.Size = New System.Drawing.Size(20, 21)
        Me.btnPath.TabIndex = 14
        Me.btnPath.Text = "..."
        Me.btnPath.UseVisualStyleBackColor = True
        '
        'lblPath
        '
        Me.lblPath.AutoSize = True
        Me.lblPath.Location = New System.Drawing.Point(6, 18)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(32, 13)
        Me.lblPath.TabIndex = 13
        Me.lblPath.Text = "Path:"
        '
        'cmbPath
        '
        Me.cmbPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbPath.FormattingEnabled = True
        Me.cmbPath.Location = New System.Drawing.Point(44, 13)
        Me.cmbPath.Name = "cmbPath"
        Me.cmbPath.Size = New System.Drawing.Size(463, 21)
        Me.cmbPath.TabIndex = 12
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'FileSystemWatcher1
        '
        Me.FileSystemWatcher1.EnableRaisingEvents = True
        Me.FileSystemWatcher1.SynchronizingObject = Me
        '
        'SetupBackup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(574, 400)
        Me.Controls.Add(Me.TableLayoutPanel3)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SetupBackup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = ".: cartelle e files  di backup :."
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileSystemWatcher1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents lvInc As ListView
    Friend WithEvents Label1 As Label
    Friend WithEvents btnInc As Button
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents Label2 As Label
    Friend WithEvents lvExc As ListView
    Friend WithEvents btnExcl As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents txtTimeSec As TextBox
    Friend WithEvents txtNmod As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents cmbTipoBackup As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents btnPath As Button
    Friend WithEvents lblPath As Label
    Friend WithEvents cmbPath As ComboBox
    Friend WithEvents btnCinc As Button
    Friend WithEvents btnCexc As Button
    Friend WithEvents fbd As FolderBrowserDialog
    Friend WithEvents btnClock As Button
    Friend WithEvents ToolStripDropDownButton1 As ToolStripDropDownButton
    Friend WithEvents AGGIORNAECHIUDIToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AGGIORNAToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RILEGGIToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents RILEGGIToolStripMenuItem As ToolStripSeparator
    Friend WithEvents ErrorProvider1 As ErrorProvider
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents NUOVOToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents pb1 As ProgressBar
    Friend WithEvents Timer1 As Timer
    Friend WithEvents FileSystemWatcher1 As IO.FileSystemWatcher
    Friend WithEvents Label6 As Label
End Class
