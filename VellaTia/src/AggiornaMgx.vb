''' <summary>
''' Applies the update of the Firma-100 package to the Belrinor folder (ApplicaAggMgx) as the
''' plug-in's settings (PlugSetup, section plug100) describe it: the backup of the Belrinor folder
''' into "repository" when backup1 is on, then the copy of "sorgente" over it, both without the
''' "exclude" entries.
''' </summary>
Public Class AggiornaMgx
    Public Enum TipoInfo
        Info = 0
        Errore = 1
    End Enum

    Public Event PassoEseguito(ByVal Tipo As TipoInfo, ByVal Descrizione As String)
    Public Event RsyncOutputData(ByVal Msg As String)
    Public Event EndAggiornamento(ByVal ExitCode As Integer)

    Private Firma As Integer
    Private BelrinorPath As String
    Private WithEvents Rsync As clsRsyncTools
    ' The thread of the form that starts the update (ApplicaAggMgx's).
    Private Contesto As Threading.SynchronizationContext = If(Threading.SynchronizationContext.Current, New Threading.SynchronizationContext)

    Public Sub New(ByVal Firma As Integer, ByVal BelrinorPath As String)
        Me.Firma = Firma
        Me.BelrinorPath = BelrinorPath
    End Sub

    Public Sub EseguiAggiornamento()
        Dim iniData As New clsIni(g.NomeFileConfig)
        Dim sez As String = "plug" & Firma.ToString
        ' PlugSetup writes "6" only after all its checks have passed.
        If iniData.GetSettings(sez, "checked", "0") <> "6" Then
            RaiseEvent PassoEseguito(TipoInfo.Errore, "Impostazioni del plugin mancanti: eseguire prima le impostazioni generali.")
            RaiseEvent EndAggiornamento(1)
            Exit Sub
        End If
        Rsync = New clsRsyncTools(g.LocalRsyncCmd())
        Rsync.add_options(" -avzi --delete ")
        ' The list is kept as "a/;b/;", the rule file wants one entry a line.
        Rsync.add_exclude(iniData.GetSettings(sez, "exclude", "").Replace(";", vbCr))
        Dim ExitCode As Integer = 0
        If CvType.SafeInt(iniData.GetSettings(sez, "backup1", "1"), 0) > 0 Then
            ExitCode = Copia("Backup di Belrinor in corso...", BelrinorPath, iniData.GetSettings(sez, "repository", ""))
        End If
        ' A failed backup leaves Belrinor untouched.
        If ExitCode = 0 Then ExitCode = Copia("Copia dell'aggiornamento in corso...", iniData.GetSettings(sez, "sorgente", ""), BelrinorPath)
        If ExitCode = 0 Then
            g.WritePackageKey("flagupd", "2")
            RaiseEvent PassoEseguito(TipoInfo.Info, "Aggiornamento applicato.")
        End If
        RaiseEvent EndAggiornamento(ExitCode)
    End Sub

    ''' <summary>
    ''' Runs one copy and returns 0 when it succeeded (rsync's 24 included, as ProcShell.RsyncError
    ''' has it), else rsync's exit code, or 1 when that is 0.
    ''' </summary>
    Private Function Copia(ByVal Passo As String, ByVal Sorgente As String, ByVal Destinazione As String) As Integer
        RaiseEvent PassoEseguito(TipoInfo.Info, Passo)
        Rsync.sorgente = Sorgente
        Rsync.destinazione = Destinazione
        If Rsync.EsegueRsync() Then Return 0
        Return IIf(Rsync.ExitCode = 0, 1, Rsync.ExitCode)
    End Function

    Private Sub Rsync_DebugMessages(ByVal tipoMsg As clsRsyncTools.TipoInfo, ByVal strOut As String) Handles Rsync.DebugMessages
        RaiseEvent PassoEseguito(IIf(tipoMsg = clsRsyncTools.TipoInfo.Errore, TipoInfo.Errore, TipoInfo.Info), strOut)
    End Sub

    ''' <summary>
    ''' rsync's lines arrive on pool threads (ProcShell.ExecuteWithEvents): they reach the form on
    ''' its own thread, as soon as it handles its messages again (PassoEseguito's DoEvents).
    ''' </summary>
    Private Sub Rsync_RsyncOutputData(ByVal testo As String) Handles Rsync.RsyncOutputData
        Contesto.Post(Sub(o) RaiseEvent RsyncOutputData(testo), Nothing)
    End Sub
End Class
