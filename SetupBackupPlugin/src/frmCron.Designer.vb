<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCron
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCron))
        Me.lstMinuti = New System.Windows.Forms.ListBox()
        Me.chkMin = New System.Windows.Forms.CheckBox()
        Me.lstOre = New System.Windows.Forms.ListBox()
        Me.chkOre = New System.Windows.Forms.CheckBox()
        Me.lstGM = New System.Windows.Forms.ListBox()
        Me.chkGiorno = New System.Windows.Forms.CheckBox()
        Me.lstMese = New System.Windows.Forms.ListBox()
        Me.chkMese = New System.Windows.Forms.CheckBox()
        Me.lstGS = New System.Windows.Forms.ListBox()
        Me.chkGS = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.txtQuando = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'lstMinuti
        '
        Me.lstMinuti.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstMinuti.FormattingEnabled = True
        Me.lstMinuti.Location = New System.Drawing.Point(7, 33)
        Me.lstMinuti.Name = "lstMinuti"
        Me.lstMinuti.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstMinuti.Size = New System.Drawing.Size(55, 260)
        Me.lstMinuti.TabIndex = 0
        '
        'chkMin
        '
        Me.chkMin.AutoSize = True
        Me.chkMin.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkMin.Location = New System.Drawing.Point(7, 10)
        Me.chkMin.Name = "chkMin"
        Me.chkMin.Size = New System.Drawing.Size(79, 17)
        Me.chkMin.TabIndex = 1
        Me.chkMin.Text = "Ogni minuto"
        Me.chkMin.UseVisualStyleBackColor = True
        '
        'lstOre
        '
        Me.lstOre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstOre.FormattingEnabled = True
        Me.lstOre.Location = New System.Drawing.Point(89, 33)
        Me.lstOre.Name = "lstOre"
        Me.lstOre.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstOre.Size = New System.Drawing.Size(55, 260)
        Me.lstOre.TabIndex = 2
        '
        'chkOre
        '
        Me.chkOre.AutoSize = True
        Me.chkOre.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkOre.Location = New System.Drawing.Point(89, 10)
        Me.chkOre.Name = "chkOre"
        Me.chkOre.Size = New System.Drawing.Size(63, 17)
        Me.chkOre.TabIndex = 3
        Me.chkOre.Text = "Ogni ora"
        Me.chkOre.UseVisualStyleBackColor = True
        '
        'lstGM
        '
        Me.lstGM.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstGM.FormattingEnabled = True
        Me.lstGM.Location = New System.Drawing.Point(171, 33)
        Me.lstGM.Name = "lstGM"
        Me.lstGM.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstGM.Size = New System.Drawing.Size(55, 260)
        Me.lstGM.TabIndex = 4
        '
        'chkGiorno
        '
        Me.chkGiorno.AutoSize = True
        Me.chkGiorno.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkGiorno.Location = New System.Drawing.Point(171, 10)
        Me.chkGiorno.Name = "chkGiorno"
        Me.chkGiorno.Size = New System.Drawing.Size(77, 17)
        Me.chkGiorno.TabIndex = 5
        Me.chkGiorno.Text = "Ogni giorno"
        Me.chkGiorno.UseVisualStyleBackColor = True
        '
        'lstMese
        '
        Me.lstMese.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstMese.FormattingEnabled = True
        Me.lstMese.Location = New System.Drawing.Point(253, 33)
        Me.lstMese.Name = "lstMese"
        Me.lstMese.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstMese.Size = New System.Drawing.Size(63, 156)
        Me.lstMese.TabIndex = 6
        '
        'chkMese
        '
        Me.chkMese.AutoSize = True
        Me.chkMese.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkMese.Location = New System.Drawing.Point(253, 10)
        Me.chkMese.Name = "chkMese"
        Me.chkMese.Size = New System.Drawing.Size(73, 17)
        Me.chkMese.TabIndex = 7
        Me.chkMese.Text = "Ogni mese"
        Me.chkMese.UseVisualStyleBackColor = True
        '
        'lstGS
        '
        Me.lstGS.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstGS.FormattingEnabled = True
        Me.lstGS.Location = New System.Drawing.Point(343, 33)
        Me.lstGS.Name = "lstGS"
        Me.lstGS.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstGS.Size = New System.Drawing.Size(63, 91)
        Me.lstGS.TabIndex = 8
        '
        'chkGS
        '
        Me.chkGS.AutoSize = True
        Me.chkGS.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkGS.Location = New System.Drawing.Point(343, 10)
        Me.chkGS.Name = "chkGS"
        Me.chkGS.Size = New System.Drawing.Size(77, 17)
        Me.chkGS.TabIndex = 9
        Me.chkGS.Text = "Ogni giorno"
        Me.chkGS.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.Location = New System.Drawing.Point(357, 160)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(63, 29)
        Me.btnOK.TabIndex = 10
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'txtQuando
        '
        Me.txtQuando.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtQuando.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtQuando.Location = New System.Drawing.Point(253, 200)
        Me.txtQuando.Multiline = True
        Me.txtQuando.Name = "txtQuando"
        Me.txtQuando.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtQuando.Size = New System.Drawing.Size(168, 93)
        Me.txtQuando.TabIndex = 11
        Me.txtQuando.TabStop = False
        '
        'frmCron
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(433, 305)
        Me.Controls.Add(Me.txtQuando)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.chkGS)
        Me.Controls.Add(Me.lstGS)
        Me.Controls.Add(Me.chkMese)
        Me.Controls.Add(Me.lstMese)
        Me.Controls.Add(Me.chkGiorno)
        Me.Controls.Add(Me.lstGM)
        Me.Controls.Add(Me.chkOre)
        Me.Controls.Add(Me.lstOre)
        Me.Controls.Add(Me.chkMin)
        Me.Controls.Add(Me.lstMinuti)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCron"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "impostazione tempificazione"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lstMinuti As System.Windows.Forms.ListBox
    Friend WithEvents chkMin As System.Windows.Forms.CheckBox
    Friend WithEvents lstOre As System.Windows.Forms.ListBox
    Friend WithEvents chkOre As System.Windows.Forms.CheckBox
    Friend WithEvents lstGM As System.Windows.Forms.ListBox
    Friend WithEvents chkGiorno As System.Windows.Forms.CheckBox
    Friend WithEvents lstMese As System.Windows.Forms.ListBox
    Friend WithEvents chkMese As System.Windows.Forms.CheckBox
    Friend WithEvents lstGS As System.Windows.Forms.ListBox
    Friend WithEvents chkGS As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents txtQuando As System.Windows.Forms.TextBox
End Class
