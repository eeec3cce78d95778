<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewJob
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewJob))
        Me.lstJob = New System.Windows.Forms.ListView()
        Me.RefreshTime = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'lstJob
        '
        Me.lstJob.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstJob.Location = New System.Drawing.Point(0, 0)
        Me.lstJob.Name = "lstJob"
        Me.lstJob.Size = New System.Drawing.Size(384, 264)
        Me.lstJob.TabIndex = 0
        Me.lstJob.UseCompatibleStateImageBehavior = False
        Me.lstJob.View = System.Windows.Forms.View.Details
        '
        'RefreshTime
        '
        Me.RefreshTime.Interval = 5000
        '
        'frmViewJob
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 264)
        Me.Controls.Add(Me.lstJob)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmViewJob"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "controllo  job"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstJob As System.Windows.Forms.ListView
    Friend WithEvents RefreshTime As System.Windows.Forms.Timer
End Class
