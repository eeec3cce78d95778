Imports System.IO

''' <summary>
''' One job of the server's configuration ("200:" line): update, backup or upload, run with rsync.
''' </summary>
Public Class JobSync
    ''' <summary>
    ''' The numeric values are the ones carried in field 10 of the configuration line, which the
    ''' constructor stores into UpToDate as is; for example, 2 there makes the job run at the next
    ''' check whatever its CronTab.
    ''' </summary>
    Public Enum updAggExe
        NonInEsecuzione = 0
        DaRipetere = 1
        ForzaEsecuzione = 2
        InEsecuzione = 3
        BloccatoInitOk = 4
        BloccatoErrPar = 5
    End Enum

    Public ParentCmd As clsCommPrc
    Public Http As clsHttpHelper
    Public Numero As Integer
    Public IDaggio As Integer
    Public Descrizione As String = ""
    Public Versione As String = ""
    Public VersioneOnLine As String = ""
    Public RelBetaOnLine As Integer
    Public TipoJob As Integer
    Public Firma As Integer
    Public Modulo As String = ""
    Public CronTab As String = ""
    Public Applicato As Integer
    Public MetaLicense As String = ""
    Public ServicePath As String = ""
    Public RepoVers As String = ""
    Public UploadRsyncParams As String = ""
    Public LastExitCode As Integer
    Public FlagPopupEmesso As Integer
    Public IsNewReadme As Boolean
    Public UpToDate As updAggExe = updAggExe.NonInEsecuzione

    ''' <summary>
    ''' Shared by all jobs and changed only with Interlocked, so it counts jobs queued or running
    ''' across every instance.
    ''' </summary>
    Public Shared ProcessRunning As Integer = 0
    Public Event Completed()

    ''' <summary>
    ''' Started when the type is first used and restarted by PrepareToRun; GetTicksElapsed reports
    ''' it in milliseconds.
    ''' </summary>
    Private Shared Cronometro As Stopwatch = Stopwatch.StartNew()
    ' Osservatori e file modificati per IDaggio: sopravvivono alla rilettura della configurazione.
    Private Shared Osservatori As New Dictionary(Of Integer, FileSystemWatcher)
    ''' <summary>
    ''' Paths relative to ServicePath, with forward slashes, collected by the watcher of the same
    ''' IDaggio.
    ''' </summary>
    Private Shared Modificati As New Dictionary(Of Integer, HashSet(Of String))
    ''' <summary>
    ''' The minute of the last start as "yyyyMMddHHmm", so Scaduto cannot fire twice in one minute.
    ''' </summary>
    Private UltimoAvvio As String = ""
    ''' <summary>
    ''' Captured on the thread that calls StartPooledThread; when that thread has none it stays
    ''' Nothing and frmSync.JobThreadEnd is not posted.
    ''' </summary>
    Private Contesto As Threading.SynchronizationContext
    Private Proc As ProcShell
    ''' <summary>
    ''' Holds stdout and stderr of every command of one run, cleared at its start and sent with
    ''' SendToHttpResponse at its end.
    ''' </summary>
    Private Uscita As New System.Text.StringBuilder
    ' Il percorso completo dell'inclusione che il backup sta inviando (tipi 4 e 5: i suoi file modificati).
    Private Inclusione As String = ""

    ''' <summary>
    ''' 200:Numero;IDaggio;Descrizione;Versione;VersioneOnLine;RelBetaOnLine;TipoJob;Firma;Modulo;CronTab;
    ''' UpToDate;LastExitCode;Applicato;MetaLicense;ServicePath;RepoVers;UploadRsyncParams;IsNewReadme
    ''' Meno campi o un numero non valido: BloccatoErrPar.
    ''' </summary>
    Public Sub New(linea As String, ParentCmd As clsCommPrc)
        Me.ParentCmd = ParentCmd
        ' Substring(4) drops the "200:" prefix; fields past the eighteenth are ignored.
        Dim v() As String = linea.Substring(4).Split(";"c)
        Dim n(17) As Integer
        For Each i In {0, 1, 5, 6, 7, 10, 11, 12, 17}
            ' The length check sits inside the loop, so a line with 17 fields fails on the first
            ' index and leaves every field at its default.
            If v.Length < 18 OrElse Not Integer.TryParse(v(i), n(i)) Then
                Log.Write("Parametri errati:" & linea, "JobSync", Log.TipoErrore.Erro)
                UpToDate = updAggExe.BloccatoErrPar
                Exit Sub
            End If
        Next
        Numero = n(0) : IDaggio = n(1) : Descrizione = v(2) : Versione = v(3) : VersioneOnLine = v(4)
        RelBetaOnLine = n(5) : TipoJob = n(6) : Firma = n(7) : Modulo = v(8) : CronTab = v(9)
        UpToDate = n(10) : LastExitCode = n(11) : Applicato = n(12) : MetaLicense = v(13)
        ' Any nonzero value in field 17 counts as True.
        ServicePath = v(14) : RepoVers = v(15) : UploadRsyncParams = v(16) : IsNewReadme = n(17) <> 0
    End Sub

    ''' <summary>
    ''' Forzato, oppure CronTab (minuto ora giorno mese giornosettimana, 0 = lunedì come frmCron)
    ''' corrisponde ad adesso e il job non è già partito in questo minuto.
    ''' </summary>
    Public ReadOnly Property Scaduto As Boolean
        Get
            If UpToDate = updAggExe.ForzaEsecuzione Then Return True
            Dim ora As Date = Date.Now
            ' Runs of spaces and tabs count as one separator; anything but exactly five fields
            ' means the job is never due by time.
            Dim f() As String = CronTab.Split({" "c, vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If f.Length <> 5 OrElse UltimoAvvio = ora.ToString("yyyyMMddHHmm") Then Return False
            ' DayOfWeek counts from Sunday = 0, so (d + 6) Mod 7 gives Monday 0 and Sunday 6.
            Dim valori() As Integer = {ora.Minute, ora.Hour, ora.Day, ora.Month, (ora.DayOfWeek + 6) Mod 7}
            For i = 0 To 4
                If f(i) <> "*" AndAlso Array.IndexOf(f(i).Split(","c), valori(i).ToString) < 0 Then Return False
            Next
            Return True
        End Get
    End Property

    Public Sub StartPooledThread()
        ' UpToDate and UltimoAvvio are set before queuing, so a check in the same minute neither
        ' sees a forced job nor a due one.
        UpToDate = updAggExe.InEsecuzione
        UltimoAvvio = Date.Now.ToString("yyyyMMddHHmm")
        Contesto = Threading.SynchronizationContext.Current
        ' Incremented before queuing, so the count already includes a job still waiting for a pool
        ' thread.
        Threading.Interlocked.Increment(ProcessRunning)
        Threading.ThreadPool.QueueUserWorkItem(AddressOf Esegui)
    End Sub

    Public Sub Kill()
        ' Acts only on the command currently held in Proc, and does nothing before the first
        ' command runs.
        If Proc IsNot Nothing Then Proc.Kill()
    End Sub

    Public Shared Function GetTicksElapsed() As Long
        Return Cronometro.ElapsedMilliseconds
    End Function

    Public Shared Sub PrepareToRun()
        Cronometro.Restart()
    End Sub

    Private Sub Esegui(stato As Object)
        Dim ok As Boolean = False
        Uscita.Length = 0
        LastExitCode = 0
        Log.Write("Avvio job " & IDaggio & " (" & TipoJob & ") " & Descrizione, "JobSync", Log.TipoErrore.Info)
        Try
            Http = New clsHttpHelper(g.http_handle)
            ' Case 300 must stay before Is >= 200, otherwise uploads would run as updates; 0,
            ' negatives and 6 to 199 only log an error.
            Select Case TipoJob
                Case 300
                    ok = Upload()
                Case Is >= 200
                    ok = Aggiorna()
                Case 1 To 5
                    ok = Backup()
                Case Else
                    Log.Write("Tipo job sconosciuto:" & TipoJob, "JobSync", Log.TipoErrore.Erro)
            End Select
        Catch ex As Exception
            Log.Write(ex.Message, "JobSync", Log.TipoErrore.Erro)
            ok = False
        End Try
        ' A failure that set no exit code, such as an exception before any command, is still
        ' reported to the server as -1.
        If Not ok And LastExitCode = 0 Then LastExitCode = -1
        If Not ok And (TipoJob = 4 Or TipoJob = 5) Then DimenticaModifiche()
        ParentCmd.SendToHttpResponse(Uscita.ToString, TipoJob, IDaggio, LastExitCode)
        Log.Write("Fine job " & IDaggio & " exit code:" & LastExitCode, "JobSync", Log.TipoErrore.Info)
        ' Only a job still marked InEsecuzione is reset: success gives NonInEsecuzione, failure
        ' DaRipetere.
        If UpToDate = updAggExe.InEsecuzione Then UpToDate = IIf(ok, updAggExe.NonInEsecuzione, updAggExe.DaRipetere)
        ' The counter drops before Completed is raised, and Completed is raised on the pool
        ' thread, not through Contesto.
        Threading.Interlocked.Decrement(ProcessRunning)
        RaiseEvent Completed()
        If Contesto IsNot Nothing Then Contesto.Post(Sub(o) frmSync.JobThreadEnd(Me), Nothing)
    End Sub

    ''' <summary>
    ''' Esegue un comando con ProcShell, ne accumula l'output e ne tiene l'exit code.
    ''' </summary>
    Private Function EseguiComando(comando As String) As Boolean
        ' Replaced for every command, so Kill reaches the latest one.
        Proc = New ProcShell(comando)
        If g.debug_level > 0 Then Log.TraceOut("Esecuzione:" & comando, True)
        Dim risultato As String = Proc.ExecuteGetString() & Proc.stdErrorResult
        Uscita.Append(risultato)
        If g.debug_level > 0 Then Log.TraceOut(risultato, False)
        ' With several commands, LastExitCode ends with the code of the last one run.
        LastExitCode = Proc.ReturnCode
        If Proc.RsyncError Then Log.TraceErrOut(Proc.stdErrorResult, True)
        ' Success is decided by RsyncError, not by the exit code.
        Return Not Proc.RsyncError
    End Function

    Private Function Aggiorna() As Boolean
        ' Passi custom dell'aggiornamento: righe 203 (o 001: se non ce ne sono).
        Dim risposta As String = Http.HttpGet("t=" & ParentCmd.IDtoken & "&c=6&i=" & IDaggio)
        Dim lp As New clsListaPassi(risposta, Me)
        ' Either an empty reply or errors found by clsListaPassi stop the update before any
        ' command runs.
        If risposta.Length = 0 Or lp.DatiConErrori Then
            Log.Write("Errore leggendo i passi custom:" & lp.Motivo & Http.LastErrorString, "JobSync", Log.TipoErrore.Erro)
            Return False
        End If
        If Not ParentCmd.GetIncludeExcludeBackup(Me) Then Return False
        If lp.HaPassiCustom Then
            ' The plug-in log is reset first, then gets one "NumRiga;IDpasso;exitcode;" line per
            ' step actually run; skipped steps write nothing and the first failure stops the rest.
            ParentCmd.ResetStep4Plugin(Firma)
            For Each p In lp.GetListaPassi
                If Not p.Compila() Then
                    Log.Write("Passo " & p.IDpasso & ":" & p.Motivo, "JobSync", Log.TipoErrore.Erro)
                    Return False
                End If
                If Not p.DaSaltare Then
                    If Not EseguiComando(ParentCmd.getCmdAggiornaProgrammiParteComune(Me, p.Opzioni, p.SrcAdd, p.DstAdd)) Then Return False
                    ParentCmd.WriteStep4Plugin(p.NumRiga & ";" & p.IDpasso & ";" & LastExitCode & ";", Firma)
                End If
            Next
        ElseIf Not EseguiComando(ParentCmd.getCmdAggiornaProgrammiParteComune(Me)) Then
            Return False
        End If
        ' The pack file is written only for Firma 1 to 199, after every command has succeeded.
        If Firma > 0 And Firma < 200 Then ScriviPack()
        Return True
    End Function

    ''' <summary>
    ''' dati\pack&lt;Firma&gt; per il plug-in: prima tabella, una riga con vatt, aguid e flagupd, che
    ''' torna a 1 (da applicare) solo se arriva un altro aggiornamento (vatt o aguid diversi).
    ''' </summary>
    Private Sub ScriviPack()
        Dim nf As String = Path.Combine(g.LocalCache, "pack" & Firma)
        Dim ds As New DataSet
        ' An existing file is reread so earlier values, including flagupd, are kept.
        If File.Exists(nf) Then ds.ReadXml(nf)
        If ds.Tables.Count = 0 Then ds.Tables.Add("plg" & Firma)
        Dim t As DataTable = ds.Tables(0)
        If t.Rows.Count = 0 Then t.Rows.Add(t.NewRow)
        For Each k In {"vatt", "aguid", "flagupd"}
            If Not t.Columns.Contains(k) Then t.Columns.Add(k, GetType(String))
        Next
        ' The comparison must come before the overwrite below; a new file has empty vatt and
        ' aguid, so its first write always sets flagupd to "1", and nothing here sets it back.
        If t.Rows(0)("vatt").ToString <> Versione Or t.Rows(0)("aguid").ToString <> IDaggio.ToString Then t.Rows(0)("flagupd") = "1"
        t.Rows(0)("vatt") = Versione : t.Rows(0)("aguid") = IDaggio
        ds.WriteXml(nf, XmlWriteMode.WriteSchema)
    End Sub

    Private Function Backup() As Boolean
        Dim incl As New List(Of String), escl As New List(Of String)
        If Not ParentCmd.GetIncludeExcludeBackupSaggio(Me, incl, escl) Then Return False
        ' Without inclusions the whole ServicePath is sent.
        If incl.Count = 0 Then incl.Add(ServicePath)
        ' Le voci relative, come le scrive il plug-in SetupBackup ("tmp/", "docs/sub/"), stanno sotto ServicePath.
        incl = incl.ConvertAll(Function(x) If(Path.IsPathRooted(x), x, Path.Combine(ServicePath, x.TrimEnd("/"c))))
        ' Exclusions are not trimmed; Path.Combine returns a rooted entry unchanged.
        escl = escl.ConvertAll(Function(x) Path.Combine(ServicePath, x))
        ' Watching starts before the first command, so changes made during the send are kept for
        ' the next run.
        If TipoJob = 4 Or TipoJob = 5 Then Osserva()
        Dim remoto As Boolean = (TipoJob = 2 Or TipoJob = 3 Or TipoJob = 5) And (ParentCmd.TipoAuth = 1 Or ParentCmd.TipoAuth = 2)
        For Each pth In incl
            Dim dirs As New List(Of String), parte1 As String = ""
            ' Set before the command is built, so SottoInclusione and the methods using it filter
            ' against this inclusion while it is built and run.
            Inclusione = pth
            Dim cmd As String = ParentCmd.getCmdBackup(Me, pth, escl, dirs, parte1)
            ' An empty command ends the whole backup, skipping the remaining inclusions.
            If cmd.Length = 0 Then Return False
            If remoto Then
                ' Le cartelle remote si creano senza l'elenco dei file modificati.
                CreaCartelleRemote(Text.RegularExpressions.Regex.Replace(parte1, "--files-from=\S+", ""), dirs)
                If TipoJob = 3 Then
                    ' Type 3 first compresses the path; on failure the zip's exit code is
                    ' reported.
                    Dim z As New clsZip4 With {.Root2Backup = Path.Combine(ParentCmd.LocalBackupPathRoot, g.bkpRemoto_root), .GlobalPassw = g.ZipPassw}
                    If Not z.CompattaPath(pth) Then
                        LastExitCode = z.LastExitCode
                        Return False
                    End If
                Else
                    ' 2 e 5: la prima parte del comando, dalla cartella originale alla destinazione remota.
                    cmd = parte1 & " """ & ParentCmd.ExpandDriveCw(pth) & """ """ & dirs(dirs.Count - 1) & """"
                End If
            End If
            ' The first failing inclusion stops the loop.
            If Not EseguiComando(cmd) Then Return False
        Next
        Return True
    End Function

    Private Function Upload() As Boolean
        Dim dirs As New List(Of String), parte1 As String = ""
        Dim cmd As String = ParentCmd.getCmdUpload(Me, dirs, parte1)
        ' The outcome of folder creation is not checked; only the upload command decides the
        ' result.
        CreaCartelleRemote(parte1, dirs)
        Return EseguiComando(cmd)
    End Function

    ''' <summary>
    ''' Crea un livello alla volta le cartelle remote inviando una cartella vuota; "--exclude=*"
    ''' impedisce a --delete di toccare quel che c'è già. L'esito conta solo nel comando che segue.
    ''' </summary>
    Private Sub CreaCartelleRemote(parte1 As String, dirs As List(Of String))
        Dim vuota As String = Path.Combine(g.AppTempPath, "vuota")
        ' CreateDirectory does nothing when the folder already exists.
        Directory.CreateDirectory(vuota)
        For Each d In dirs
            ' Each call still appends its output to Uscita and overwrites LastExitCode until the
            ' next command runs.
            EseguiComando(parte1 & " ""--exclude=*"" """ & ParentCmd.ExpandDriveCw(vuota) & """ """ & d & """")
        Next
    End Sub

#Region "Modifiche on-line (tipi 4 e 5)"
    Private Sub Osserva()
        ' This lock guards both shared dictionaries.
        SyncLock Osservatori
            If Osservatori.ContainsKey(IDaggio) Then
                ' Same job and same path keep the old watcher and its list, so changes gathered
                ' since the last run survive; a new path disposes it and starts an empty list.
                If Osservatori(IDaggio).Path = ServicePath Then Return
                Osservatori(IDaggio).Dispose()
            End If
            Dim elenco As New HashSet(Of String)
            Dim w As New FileSystemWatcher(ServicePath) With {.IncludeSubdirectories = True}
            ' Deletions are not watched, and a rename records only the new name.
            AddHandler w.Changed, Sub(s, e) Annota(elenco, e.Name)
            AddHandler w.Created, Sub(s, e) Annota(elenco, e.Name)
            AddHandler w.Renamed, Sub(s, e) Annota(elenco, e.Name)
            w.EnableRaisingEvents = True
            Osservatori(IDaggio) = w
            Modificati(IDaggio) = elenco
        End SyncLock
    End Sub

    Private Shared Sub Annota(elenco As HashSet(Of String), nome As String)
        ' Watcher events arrive on other threads, so the set is locked; the HashSet keeps one
        ' entry for repeated events on the same file.
        SyncLock elenco
            elenco.Add(nome.Replace("\", "/"))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Dopo un invio fallito il prossimo giro ripete tutto: le modifiche sono già state consumate.
    ''' </summary>
    Private Sub DimenticaModifiche()
        SyncLock Osservatori
            If Osservatori.ContainsKey(IDaggio) Then Osservatori(IDaggio).Dispose()
            Osservatori.Remove(IDaggio)
            Modificati.Remove(IDaggio)
        End SyncLock
    End Sub

    Private Function Elenco() As HashSet(Of String)
        SyncLock Osservatori
            ' Returns the live shared set, which callers lock themselves; a job without a watcher
            ' gets a fresh empty set that is not stored.
            If Modificati.ContainsKey(IDaggio) Then Return Modificati(IDaggio)
            Return New HashSet(Of String)
        End SyncLock
    End Function

    ''' <summary>
    ''' Le modifiche (relative a ServicePath) che stanno sotto l'inclusione in corso.
    ''' </summary>
    Private Function SottoInclusione(el As HashSet(Of String)) As List(Of String)
        ' The trailing slash keeps "D:/Srv/doc" from matching "D:/Srv/docs/a.txt"; the comparison
        ' is case-sensitive.
        Dim radice As String = Inclusione.Replace("\", "/").TrimEnd("/"c) & "/"
        ' ToList copies the matches, so ClearModificheOnLine can remove them from the set it is
        ' reading.
        Return el.Where(Function(rel) Path.Combine(ServicePath, rel).Replace("\", "/").StartsWith(radice)).ToList
    End Function

    Public Function GetNumeroModifiche() As Integer
        Dim el = Elenco()
        SyncLock el
            ' Unlike GetElencoFilesModificati, this counts entries whose file no longer exists.
            Return SottoInclusione(el).Count
        End SyncLock
    End Function

    ''' <summary>
    ''' I file e le cartelle modificati sotto l'inclusione in corso che esistono ancora, uno per
    ''' riga (per rsync --files-from), relativi all'inclusione o completi.
    ''' </summary>
    Public Function GetElencoFilesModificati(Relativi As Boolean) As String
        Dim el = Elenco()
        Dim righe As New List(Of String)
        SyncLock el
            For Each rel In SottoInclusione(el)
                Dim pieno As String = Path.Combine(ServicePath, rel)
                ' With Relativi, inclusion "D:\Srv\docs" and entry "docs/a.txt" give "a.txt";
                ' vanished entries are skipped but stay in the set.
                If File.Exists(pieno) Or Directory.Exists(pieno) Then righe.Add(IIf(Relativi, pieno.Substring(Inclusione.TrimEnd("/"c, "\"c).Length + 1), pieno))
            Next
        End SyncLock
        ' Every line ends with LF, so an empty list yields a single LF.
        Return String.Join(vbLf, righe) & vbLf
    End Function

    Public Sub ClearModificheOnLine()
        Dim el = Elenco()
        SyncLock el
            ' Only entries under the current inclusion are removed, vanished ones included;
            ' changes under other inclusions wait for their own send.
            el.ExceptWith(SottoInclusione(el))
        End SyncLock
    End Sub
#End Region
End Class
