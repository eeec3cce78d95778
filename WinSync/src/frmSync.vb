Imports System.Windows.Forms
Public Class frmSync
    ''' <summary>
    ''' Set in Load only in interactive mode. The first state-1 tick minimizes the window once and
    ''' then clears the flag.
    ''' </summary>
    Private flagStartedUp As Boolean = False
    ''' <summary>
    ''' Read from the executing assembly's version in Load and appended to the window title, which
    ''' also becomes the tray icon text.
    ''' </summary>
    Private strVersioneClient As String
    ''' <summary>
    ''' Created once in Load from http_handle(). Of the code here, only the sendHttpGet command
    ''' calls it.
    ''' </summary>
    Private Http As clsHttpHelper 'handle servizio riscontro eventi
    ''' <summary>
    ''' Built lazily by the first state-1 tick, or by doReloadConfig. Menu handlers and
    ''' DoSaggioCommands dereference it directly, so they rely on that tick having already run.
    ''' </summary>
    Private WithEvents HttpCmd As clsCommPrc 'handle servizio di informazione (GetCmd,GetAgg...)

    ''' <summary>
    ''' Filled by TestPlugins during Load. It drives the update menu and maps a job's or menu item's
    ''' Firma back to its plugin.
    ''' </summary>
    Private WPlugs As ListPlugins
    ''' <summary>
    ''' Enabled switches the form between its interactive mode and a silent mode. Silent mode hides
    ''' the UI, uses SilentCFG instead of the setup dialog, and reports progress through WriteSTS.
    ''' </summary>
    Private Saggio As New clsSaggio

    ''' <summary>
    ''' Only a user close in interactive mode asks for confirmation. Any other close, and every
    ''' close in Saggio mode, stops the jobs without asking. Past the prompts, the handler writes
    ''' the offline status and ends the process, so nothing runs after it.
    ''' </summary>
    Private Sub frmSync_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Two prompts follow: a general one, then a second only when jobs are still running.
        ' Answering No to either cancels the close before any job is touched.
        If e.CloseReason = CloseReason.UserClosing And Saggio.Enabled = False Then
            Dim lastConfirm As Integer = MsgBox("Si e' sicuri di voler chiudere? " & vbCr & "Chiudendo l'applicazione, non sara' piu' possibile scaricare gli aggiornamenti...", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "ATTENZIONE")
            If lastConfirm = vbNo Then
                e.Cancel = True
                Exit Sub
            End If
            If HttpCmd.ProcessCount > 0 Then
                lastConfirm = MsgBox("Alcuni lavori sono ancora in corso... si vuole chiudere ugualmente?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "ATTENZIONE")
                If lastConfirm = vbNo Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If
            KillThreads(True)
        Else
            KillThreads(False)
        End If
        Saggio.WriteSTS(clsSaggio.sts.offline)
        ' Under Mono the end would wait for the jobs' threads, and a tray icon still shown is removed by the finalizer, which can block.
        Me.NotifyIcon1.Visible = False
        End
    End Sub

    ''' <summary>
    ''' Jobs that were running or waiting to repeat are marked BloccatoInitOk before Kill.
    ''' ResetMenuCtx and JobsHandler both ignore that state, so those jobs are neither listed nor
    ''' restarted. Nothing happens before the first tick has created HttpCmd.
    ''' </summary>
    Private Sub KillThreads(SafeMode As Boolean)
        If (HttpCmd Is Nothing) = False Then
            Dim jk As JobSync
            For Each jk In HttpCmd.Jobs
                If jk.UpToDate = JobSync.updAggExe.DaRipetere Then
                    jk.UpToDate = JobSync.updAggExe.BloccatoInitOk
                ElseIf jk.UpToDate = JobSync.updAggExe.InEsecuzione Then
                    jk.UpToDate = JobSync.updAggExe.BloccatoInitOk
                End If
                ' Kill is called on every job, whatever its state; only the two states above are
                ' rewritten first.
                jk.Kill()
            Next
            ' The token is cleared only after all jobs have been killed.
            HttpCmd.ClearToken()
        End If
    End Sub

    ''' <summary>
    ''' Startup runs in this order: mode-dependent UI, version title, the timer prepared but stopped
    ''' in state 1, the directory structure, the tool check in Saggio mode, the configuration loop,
    ''' the HTTP helper, plugins, and finally the timer start.
    ''' </summary>
    Private Sub frmSync_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.WindowState = FormWindowState.Minimized
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        btnAggiorna.Visible = Not Saggio.Enabled
        btnBackup.Visible = Not Saggio.Enabled
        btnDoc.Visible = Not Saggio.Enabled
        mnuMain.Visible = Not Saggio.Enabled
        Me.Visible = Not Saggio.Enabled
        ' JobsHandler starts job threads only while this box is checked, so jobs start
        ' automatically by default.
        CheckStart.Checked = True
        strVersioneClient = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        If Saggio.Enabled Then
            Me.Text = "SaggioSync - " & strVersioneClient
        Else
            Me.Text = "WinSync - " & strVersioneClient
        End If
        Me.NotifyIcon1.Text = Me.Text
        ' Tag drives the tick state machine: 1 connects and initializes, 2 prepares custom data, 3
        ' runs the job cycle, 9 idles. Interval is the delay before the next tick; the first tick
        ' comes after 500 ms.
        With TimerCore
            .Interval = 500
            .Tag = 1
            .Enabled = False
        End With
        Log.Write("START ------------------------ " & Me.Text, "", Log.TipoErrore.Info)
        ' A failure here is only logged; startup continues with reduced functions.
        If AssicuraStrutturaDirectory() = False Then
            Log.Write("Alcune funzioni non saranno attive: impossibile creare la struttura di directory necessaria.", "", Log.TipoErrore.Info)
        End If

        If Saggio.Enabled Then
            ' All four tools must exist in LocalRsyncPath. If any one is missing, ErrRsyncNotFound
            ' is written and the form is closed.
            If System.IO.File.Exists(IO.Path.Combine(LocalRsyncPath, "ssh.exe")) = False Or
            System.IO.File.Exists(IO.Path.Combine(LocalRsyncPath, "rsync.exe")) = False Or
            System.IO.File.Exists(IO.Path.Combine(LocalRsyncPath, "7za.exe")) = False Or
            System.IO.File.Exists(IO.Path.Combine(LocalRsyncPath, "openssl.exe")) = False Then
                Saggio.WriteSTS(clsSaggio.sts.ErrRsyncNotFound)
                Me.Close()
            End If
        End If
        ' Interactive mode repeats the setup dialog until cfg_level_ok reaches DEF_LevelOK, and
        ' cancelling the dialog ends the process. Saggio mode runs SilentCFG once and then leaves
        ' the loop whatever the result.
        Dim flagSilent As Boolean = True
        Do While cfg_level_ok() < DEF_LevelOK And flagSilent = True
            If Saggio.Enabled = True Then
                ' SilentCFG may switch Tag to 9 with a 5 s interval. In that case the first tick
                ' idles instead of connecting.
                SilentCFG()
                flagSilent = False
            Else
                If DisplayCFG() = False Then
                    End
                End If
            End If
        Loop
        Http = New clsHttpHelper(http_handle())
        Me.lblSito.Text = Http.getHttpHandle
        ' The update menu is built only when at least one plugin was loaded. The LoadPlugins
        ' result is otherwise ignored here.
        TestPlugins()
        If WPlugs.Count > 0 Then
            ResetMenuAppAgg()
        End If
        ' The buttons that need the server stay disabled until a state-1 tick reports OnLine.
        SetupBottoni(False)
        Me.TimerCore.Enabled = True

        flagStartedUp = Not Saggio.Enabled
    End Sub

    ''' <summary>
    ''' These four buttons depend on a live connection. They are enabled on a successful state-1
    ''' tick and disabled when going offline or when state 2 fails.
    ''' </summary>
    Private Sub SetupBottoni(Stato As Boolean)
        btnBackup.Enabled = Stato
        btnStatoAgg.Enabled = Stato
        btnLinkStatoBk.Enabled = Stato
        btnAggiorna.Enabled = Stato
    End Sub

    Private Sub RestoreMe()
        Me.NotifyIcon1.Visible = False
        Me.WindowState = FormWindowState.Normal
        ' Mono maps no window from WindowState, and Show does nothing to a form still Visible: hide it first.
        Me.Hide()
        Me.Show()
    End Sub

    ''' <summary>
    ''' Adds one extended window style bit to whatever the base form supplies. It takes effect
    ''' whenever the window handle is created.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams
            cp.ExStyle = cp.ExStyle Or &H80
            Return cp
        End Get
    End Property
    ''' <summary>
    ''' A minimized form leaves the taskbar. The tray icon appears only in interactive mode, so in
    ''' Saggio mode a minimized form has neither.
    ''' </summary>
    Private Sub frmSync_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            Me.NotifyIcon1.Visible = Not Saggio.Enabled
            Me.ShowInTaskbar = False
        End If
    End Sub

    Private Sub ChiudiToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ChiudiToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub RipristinaToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles RipristinaToolStripMenuItem.Click
        RestoreMe()
    End Sub

    Private Sub NotifyIcon1_DoubleClick(sender As Object, e As System.EventArgs) Handles NotifyIcon1.DoubleClick
        RestoreMe()
    End Sub

    ''' <summary>
    ''' The timer is stopped on entry and restarted on exit, so a long tick (dialogs, downloads,
    ''' SendCliInfo) is never re-entered. Tag chooses the step, and the Interval set during the tick
    ''' is the delay to the next one.
    ''' </summary>
    Private Sub TimerCore_Tick(sender As Object, e As System.EventArgs) Handles TimerCore.Tick
        TimerCore.Enabled = False
        Select Case TimerCore.Tag
            Case 1
                ' The handle is shown again on every init attempt because a configuration dialog
                ' may have changed it.
                lblSito.Text = http_handle()
                If flagStartedUp Then
                    Me.WindowState = FormWindowState.Minimized
                    flagStartedUp = False
                End If
                ' The first attempt creates the command object. Later attempts reuse it with the
                ' current contract and PC ids, which setup may have changed, and restart it.
                If HttpCmd Is Nothing Then
                    HttpCmd = New clsCommPrc(idcontratto(), idpc())
                Else
                    With HttpCmd
                        .IDcontratto = idcontratto()
                        .IDpc = idpc()
                        .Restart()
                    End With
                End If
                ' SendCliInfo runs before OnLine is read, and the menus are rebuilt from the
                ' resulting job list.
                HttpCmd.SendCliInfo()
                ResetMenuCtx()
                ' Online: clear the error, enable the buttons and move to state 2 after 1 s.
                If HttpCmd.OnLine Then
                    ErrDisplay.SetError(lblProcess, "")
                    Log.Write("Inizializzato:" & HttpCmd.IDtoken, "", Log.TipoErrore.Info)
                    Me.lblMsgs.Text = "Inizializzato:" & HttpCmd.IDtoken
                    SetupBottoni(True)
                    Me.TimerCore.Interval = 1000
                    Me.TimerCore.Tag = 2
                    NotifyIcon1.ShowBalloonTip(5, "winsync avviato", "WinSync è avviato regolarmente", ToolTipIcon.Info)
                    Saggio.WriteSTS(clsSaggio.sts.online)
                Else
                    Log.Write("Off line:" & idcontratto(), "", Log.TipoErrore.Info)
                    Me.lblMsgs.Text = "Off-line: token(void):" & idcontratto()
                    SetupBottoni(False)
                    Me.TimerCore.Interval = 5000
                    Me.TimerCore.Tag = 1
                    ' And binds tighter than Or, so this reads (ssh not ok And TipoAuth = 2) Or
                    ' level too low. Example: ssh_is_ok False, TipoAuth 1 and a good level gives
                    ' False, so the code falls through to the error and update branch.
                    If HttpCmd.ssh_is_ok = False And HttpCmd.TipoAuth = 2 Or cfg_level_ok() < DEF_LevelOK Then
                        If Saggio.Enabled Then
                            SilentCFG()
                        Else
                            DisplayCFG()
                        End If
                        ' After reconfiguring, state 1 is retried in 1 s, and Test4Allkeys runs on
                        ' the current command object.
                        Me.TimerCore.Interval = 1000
                        HttpCmd.Test4Allkeys()
                    Else
                        ErrDisplay.SetError(lblProcess, "Errori in startup: verificare il file di log.")
                        ' On success DownloadAndInstallNewVersion ends the process itself. A False
                        ' result sets an error status, and state 1 retries after the 5 s set
                        ' above.
                        If HttpCmd.NeedUpdate Then
                            TimerCore.Enabled = False

                            Saggio.WriteSTS(clsSaggio.sts.updateWinSync)
                            If DownloadAndInstallNewVersion() = False Then
                                ErrDisplay.SetError(lblProcess, "Non riesco ad eseguire l'aggiornamento automatico, verificare il file di log.")
                                Saggio.WriteSTS(clsSaggio.sts.ErrUpdWinsync)
                            Else
                                Me.TimerCore.Interval = 5000
                            End If

                        Else
                            Saggio.WriteSTS(clsSaggio.sts.ErrInit)
                        End If
                    End If
                    ' This balloon repeats on every failed init attempt.
                    NotifyIcon1.ShowBalloonTip(5, "winsync in errore", "WinSync non è stato inizializzato correttamente. Ritento fra poco.", ToolTipIcon.Error)
                End If
            ' As written, AggiornaRepoSpeciale returns True on both of its branches. State 2
            ' therefore moves to state 3, keeping the 1 s interval set in state 1.
            Case 2
                If AggiornaRepoSpeciale() = False Then
                    Me.TimerCore.Interval = 5000
                    Me.TimerCore.Tag = 1
                    SetupBottoni(False)
                Else
                    'avviati regolarmente
                    lblRsync.Text = HttpCmd.UrlRsync
                    lblID.Text = HttpCmd.IDpc
                    Me.TimerCore.Tag = 3
                    Saggio.WriteSTS(clsSaggio.sts.cycleON)
                End If

            ' Each cycle shows the running job count. The tool recheck, the cycleFREE status and
            ' the reload of expired configuration happen only when that count is zero, so a
            ' restart never runs under active jobs.
            Case 3
                'ok, tutto pronto. Gira un ciclo
                lblProcess.Text = "Processi in esecuzione: " & HttpCmd.ProcessCount.ToString
                lblProcess.Refresh()

                If HttpCmd.ProcessCount = 0 Then
                    If Saggio.Enabled = True Then
                        If System.IO.File.Exists(IO.Path.Combine(LocalRsyncPath, "ssh.exe")) = False Or
                            System.IO.File.Exists(IO.Path.Combine(LocalRsyncPath, "rsync.exe")) = False Then
                            'il saggio non ha niente a che vedere col contenuto di questa directory perche' tale cartella è 
                            'normalmente parte del programma. Il saggio, esplicitando la versione portable, pretende nel suo pacchetto rsync.exe ed ssh.exe
                            'necessariamente.
                            Saggio.WriteSTS(clsSaggio.sts.ErrRsyncNotFound)
                            ' Close raises FormClosing. In Saggio mode that handler kills the jobs
                            ' and ends the process without prompting.
                            Me.Close()
                        End If
                    End If
                    Saggio.WriteSTS(clsSaggio.sts.cycleFREE)
                    If HttpCmd.ConfigurazioneScaduta Then
                        reloadConfig()
                        HttpCmd.Restart()
                    End If
                Else
                    Saggio.WriteSTS(clsSaggio.sts.cycleBUSY)
                End If

                ' When Test4Stop is True, client info is sent again before ClientStopped is read.
                If HttpCmd.Test4Stop Then
                    HttpCmd.SendCliInfo()
                End If
                ' A non-zero ClientStopped writes the stopped status and kills any running jobs.
                ' No new job is started on that tick.
                If HttpCmd.ClientStopped <> 0 Then
                    Saggio.WriteSTS(clsSaggio.sts.stopped)
                    If HttpCmd.ProcessCount > 0 Then KillThreads(False)
                Else
                    JobsHandler()
                End If
            ' State 9 is reached only through a failed SilentCFG. It leaves by SilentCFG
            ' succeeding (doSetup) or by the forced-reload menu item resetting Tag to 1.
            Case 9
                'do nothing
        End Select

        ' Commands are polled on every tick whatever the state, including state 9.
        DoSaggioCommands()

        TimerCore.Enabled = True
    End Sub

    ''' <summary>
    ''' Rebuilds both job menus from scratch on every init attempt, skipping blocked jobs. The Tag
    ''' encodes the action: "[TipoJob;IDaggio]" runs the job and "{TipoJob;IDaggio}" restores it.
    ''' Example: TipoJob 100, IDaggio 7 gives "[100;7]" and "{100;7}".
    ''' </summary>
    Private Sub ResetMenuCtx()
        Dim hj As JobSync
        mnuEleBackup.Items.Clear()
        EseguiSubitoToolStripMenuItem.DropDownItems.Clear()
        For Each hj In HttpCmd.Jobs
            If hj.UpToDate <> JobSync.updAggExe.BloccatoErrPar And hj.UpToDate <> JobSync.updAggExe.BloccatoInitOk Then
                Dim idxdwn As String = "[" & hj.TipoJob & ";" & hj.IDaggio & "]"
                ' TipoJob below 200 is treated as a backup; 200 and above as an update.
                Dim desc As String = IIf(hj.TipoJob < 200, "Backup:", "Aggiorna:") & hj.Descrizione
                Dim voce As New ToolStripMenuItem(desc)
                voce.Tag = idxdwn
                AddHandler voce.Click, AddressOf EseguiSubitoAzione_ItemClicked
                EseguiSubitoToolStripMenuItem.DropDownItems.Add(voce)
                ' mnuEleBackup items are dispatched by its ItemClicked handler, while the dropdown
                ' items use their own Click handlers.
                mnuEleBackup.Items.Add(desc).Tag = idxdwn
                If hj.TipoJob < 200 Then
                    mnuEleBackup.Items.Add("Ripristino:" & hj.Descrizione).Tag = "{" & hj.TipoJob & ";" & hj.IDaggio & "}"
                    ' The separator's "(null)" tag has no ";", so clicking it only closes the menu
                    ' in EseguiSubitoAzione.
                    mnuEleBackup.Items.Add("-").Tag = "(null)"
                    voce = New ToolStripMenuItem("Ripristino:" & hj.Descrizione)
                    voce.Tag = "{" & hj.TipoJob & ";" & hj.IDaggio & "}"
                    AddHandler voce.Click, AddressOf EseguiSubitoAzione_ItemClicked
                    EseguiSubitoToolStripMenuItem.DropDownItems.Add(voce)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only jobs that are idle, waiting to repeat or forced are considered, and Scaduto decides
    ''' whether one starts now. The begin status is still written when CheckStart is unchecked, but
    ''' no thread starts then.
    ''' </summary>
    Public Sub JobsHandler()
        Dim hj As JobSync
        For Each hj In HttpCmd.Jobs
            If hj.UpToDate = JobSync.updAggExe.NonInEsecuzione Or hj.UpToDate = JobSync.updAggExe.DaRipetere Or hj.UpToDate = JobSync.updAggExe.ForzaEsecuzione Then
                If debug_level() > 2 Then Log.TraceOut("JobsHandler. job.UpToDate=" & hj.UpToDate.ToString, True)
                If hj.Scaduto Then
                    ' Fields are "$"-joined: begin code (aggBegin for TipoJob >= 200, else
                    ' bkpBegin), IDaggio, VersioneOnLine, RelBetaOnLine and MetaLicense.
                    Saggio.WriteSTS(IIf(hj.TipoJob >= 200, clsSaggio.sts.aggBegin, clsSaggio.sts.bkpBegin) & "$" & hj.IDaggio & "$" & hj.VersioneOnLine & "$" & hj.RelBetaOnLine & "$" & hj.MetaLicense)
                    ' The checkbox colour flips between black and dark red on every due job, as a
                    ' visible tick.
                    CheckStart.ForeColor = IIf(CheckStart.ForeColor <> Color.Black, Color.Black, Color.DarkRed)
                    If CheckStart.Checked Then
                        hj.StartPooledThread()
                    End If
                End If
                ' Each job raises its readme notice once. FlagPopupEmesso moves from 0 to 1, and
                ' resetMenuDoc then lists every job flagged 1.
                If hj.IsNewReadme And hj.FlagPopupEmesso = 0 Then
                    hj.FlagPopupEmesso = 1
                    resetMenuDoc()
                    Saggio.WriteSTS(clsSaggio.sts.popDoc)
                    NotifyIcon1.ShowBalloonTip(5, "AVVISO", "Sono disponibili per la lettura alcuni documenti", ToolTipIcon.Info)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Both branches log and return True; only the logged text differs, depending on
    ''' SpecialDataDisabled.
    ''' </summary>
    Private Function AggiornaRepoSpeciale() As Boolean
        If HttpCmd.SpecialDataDisabled Then
            Log.Write("WARNING:aggiornamento dati custom disabilitato.", "", Log.TipoErrore.Info)
            Return True
        Else
            Log.Write("aggiornamento dati custom abilitato ma temporaneamente tolto.", "", Log.TipoErrore.Info)
            Return True
        End If
    End Function


    Private Sub btnStatoAgg_Click(sender As System.Object, e As System.EventArgs) Handles btnStatoAgg.Click
        ViewStatoAgg()
    End Sub

    Private Sub btnLinkStatoBk_Click(sender As System.Object, e As System.EventArgs) Handles btnLinkStatoBk.Click
        ViewStatobackup()
    End Sub

    Private Sub btnBackup_Click(sender As System.Object, e As System.EventArgs) Handles btnBackup.Click
        Me.btnBackup.Enabled = False
        Me.mnuEleBackup.Show(System.Windows.Forms.Control.MousePosition)
        Me.btnBackup.Enabled = True
    End Sub

    ''' <summary>
    ''' Every call opens a new non-modal miniBrw window. FixUrl is handed to it unchanged.
    ''' </summary>
    Private Sub OpenMyBrowser(Url As String, Titolo As String, FixUrl As String)
        Dim wfrm As New miniBrw
        wfrm.WindowState = FormWindowState.Normal
        wfrm.WebBrowser.AllowNavigation = True
        wfrm.WebBrowser.Navigate(Url)
        wfrm.Text = Titolo
        wfrm.FixUrl = FixUrl
        wfrm.Show()
    End Sub

    Private Sub mnuEleBackup_ItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnuEleBackup.ItemClicked
        ' A missing tag becomes "", which EseguiSubitoAzione treats as "close the menu".
        EseguiSubitoAzione(CvType.SafeString(e.ClickedItem.Tag, ""))
    End Sub


    ''' <summary>
    ''' Uses the default frmInstallKey instance, owned by this form. The instance is given the rsync
    ''' folder taken from LocalRsyncCmd and the server URL.
    ''' </summary>
    Private Sub InstallaChiavePubblicaToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InstallaChiavePubblicaToolStripMenuItem.Click
        frmInstallKey.RsyncRoot = IO.Path.GetDirectoryName(HttpCmd.LocalRsyncCmd)
        frmInstallKey.RsyncServerUrl = HttpCmd.UrlRsync
        frmInstallKey.Show(Me)

    End Sub

    ''' <summary>
    ''' Sends the state machine back to state 1 after 1 s. There, an existing command object gets
    ''' new ids and is restarted.
    ''' </summary>
    Private Sub ForzaLetturaConfigurazioneOraToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ForzaLetturaConfigurazioneOraToolStripMenuItem.Click
        TimerCore.Tag = 1
        TimerCore.Interval = 1000
        TimerCore.Enabled = True
    End Sub

    ''' <summary>
    ''' Downloads setup with defaults and no UI. On failure it writes ErrSetup and parks the timer
    ''' in state 9 every 5 s; on success it queues state 1 after 1 s. It returns True in both cases.
    ''' </summary>
    Private Function SilentCFG() As Boolean
        Dim wCFG As New frmSetup
        wCFG.LoadDefaults()
        If wCFG.DownLoadSetup = False Then
            Saggio.WriteSTS(clsSaggio.sts.ErrSetup)
            Me.TimerCore.Tag = 9
            Me.TimerCore.Interval = 5000
        Else
            Me.TimerCore.Tag = 1
            Me.TimerCore.Interval = 1000
        End If
        Return True
    End Function
    ''' <summary>
    ''' Shows the setup dialog modally and returns True only for OK. It then waits 200 ms and pumps
    ''' pending messages before returning.
    ''' </summary>
    Private Function DisplayCFG() As Boolean  'restituisce True se sono riusc a scrivere il cfg, false se ho annullato
        Dim wCFG As New frmSetup
        Dim retVal As Boolean = wCFG.ShowDialog() = DialogResult.OK
        wCFG.Close()
        Threading.Thread.Sleep(200)
        Application.DoEvents()
        Return retVal
    End Function

    ''' <summary>
    ''' The plugin list is created once, then cleared and reloaded on each call. It returns the
    ''' LoadPlugins result.
    ''' </summary>
    Private Function TestPlugins() As Boolean
        If WPlugs Is Nothing Then WPlugs = New ListPlugins
        WPlugs.Clear()
        Return WPlugs.LoadPlugins()
    End Function


    Private Sub NotifyIcon1_BalloonTipClicked(sender As Object, e As System.EventArgs) Handles NotifyIcon1.BalloonTipClicked
        RestoreMe()
    End Sub

    ''' <summary>
    ''' Reports a finished job. For updates (TipoJob &gt;= 200) it writes aggEnd with IDaggio, both
    ''' online versions and the exit code. If a plugin matches the job's Firma, it flags that plugin
    ''' for the update menu and rebuilds the menu. For backups it writes bkpEnd with IDaggio and the
    ''' exit code.
    ''' </summary>
    Public Sub JobThreadEnd(Job As JobSync)
        Dim msg As String = ""
        Dim wp As WrapPlug
        If Job.TipoJob >= 200 Then
            Saggio.WriteSTS(clsSaggio.sts.aggEnd & "$" & Job.IDaggio & "$" & Job.VersioneOnLine & "$" & Job.RelBetaOnLine & "$" & Job.LastExitCode)
            wp = WPlugs.GetPluginByFirma(Job.Firma)
            If wp Is Nothing = False Then
                wp.FlagMenu = True
                ResetMenuAppAgg()
                If Job.LastExitCode = 0 Then
                    msg = "Aggiornamento:" & Job.Descrizione & " " & Job.Versione & " ricevuto, tutto pronto per l' applicazione."
                Else
                    msg = "Aggiornamento:" & Job.Descrizione & " " & Job.Versione & " errore in ricezione. L'operazione verrà ritentata automaticamente."
                End If

            Else
                If Job.LastExitCode = 0 Then
                    msg = "Aggiornamento:" & Job.Descrizione & " " & Job.Versione & " ricevuto."
                Else
                    msg = "Aggiornamento:" & Job.Descrizione & " " & Job.Versione & " ricevuto con errori, l'operazione verrà ritentata automaticamente."
                End If
            End If
        Else
            Saggio.WriteSTS(clsSaggio.sts.bkpEnd & "$" & Job.IDaggio & "$" & Job.LastExitCode)
            If Job.LastExitCode = 0 Then
                msg = "backup:" & Job.Descrizione & " concluso."
            Else
                msg = "backup:" & Job.Descrizione & " concluso con errori, l'operazione deve essere ripetuta."
            End If
        End If
        ' Every branch above sets msg, so the balloon is shown. Its icon is Info for exit code 0
        ' and Error otherwise.
        If msg.Length Then NotifyIcon1.ShowBalloonTip(10, "operazione conclusa", msg, IIf(Job.LastExitCode = 0, ToolTipIcon.Info, ToolTipIcon.Error))
    End Sub

    ''' <summary>
    ''' Lists only plugins whose FlagMenu is set, as JobThreadEnd sets it. Firma is stored as text
    ''' in the Tag and parsed back with SafeInt; for example 100 becomes "100" and then 100.
    ''' </summary>
    Private Sub ResetMenuAppAgg()
        mnuEleAgg.Items.Clear()
        AggiornamentiToolStripMenuItem.DropDownItems.Clear()
        For Each wp As WrapPlug In WPlugs.GetListPlugins()
            If wp.FlagMenu Then
                mnuEleAgg.Items.Add(wp.PluginDescription).Tag = wp.Firma.ToString
                Dim iClk As New ToolStripMenuItem(wp.PluginDescription)
                iClk.Tag = wp.Firma.ToString
                AddHandler iClk.Click, AddressOf EseguiAggiornamento_ItemClicked
                AggiornamentiToolStripMenuItem.DropDownItems.Add(iClk)
            End If
        Next
    End Sub

    Private Sub mnuEleAgg_ItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnuEleAgg.ItemClicked
        ' A non-numeric or missing tag becomes 0, which EseguiAggiornamentoByFirma treats as
        ' "close the menu".
        EseguiAggiornamentoByFirma(CvType.SafeInt(e.ClickedItem.Tag, 0))
    End Sub

    Private Sub btnAggiorna_Click(sender As System.Object, e As System.EventArgs) Handles btnAggiorna.Click
        btnAggiorna.Enabled = False
        Me.mnuEleAgg.Show(System.Windows.Forms.Control.MousePosition)
        btnAggiorna.Enabled = True
    End Sub
    Private Sub NascondiQuestaFinestraToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NascondiQuestaFinestraToolStripMenuItem.Click
        Me.WindowState = FormWindowState.Minimized
        Me.Hide()
        ' After hiding the window, the tray icon is the only way back, and it is shown only in
        ' interactive mode.
        Me.NotifyIcon1.Visible = Not Saggio.Enabled
    End Sub

    Private Sub ChiudiWinSyncToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ChiudiWinSyncToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub StatoBackupToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles StatoBackupToolStripMenuItem.Click
        ViewStatobackup()
    End Sub

    Private Sub StatoAggiornamentiToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles StatoAggiornamentiToolStripMenuItem.Click
        ViewStatoAgg()
    End Sub

    ''' <summary>
    ''' Opens the page only while online, through HttpCmd's own BuildRedirectHandle with arguments
    ''' "2" and 900. The button is disabled only for the duration of the call.
    ''' </summary>
    Private Sub ViewStatobackup()
        Me.btnLinkStatoBk.Enabled = False
        If HttpCmd.OnLine Then OpenMyBrowser(HttpCmd.BuildRedirectHandle("2", 900), "STATO DEI BACKUP", "statoback.php")
        Me.btnLinkStatoBk.Enabled = True
    End Sub

    Private Sub ViewStatoAgg()
        Me.btnStatoAgg.Enabled = False
        If HttpCmd.OnLine Then OpenMyBrowser(HttpCmd.BuildRedirectHandle("1", 900), "STATO DEGLI AGGIORNAMENTI", "statoagg.php")
        Me.btnStatoAgg.Enabled = True
    End Sub

    ''' <summary>
    ''' Tags without ";", including empty tags and separators, only close the menu. A "[..]" match
    ''' forces an idle or to-repeat job, and a running job is left as is. A "{..}" match opens the
    ''' restore dialog modally. The loop stops at the first match.
    ''' </summary>
    Private Sub EseguiSubitoAzione(strTag As String)
        Dim itm As JobSync
        If strTag.Length = 0 Or strTag.IndexOf(";") < 0 Then
            mnuEleBackup.Hide()
            Exit Sub
        End If
        For Each itm In HttpCmd.Jobs
            If "[" & itm.TipoJob & ";" & itm.IDaggio & "]" = strTag Then
                'proposta azione ridondante: forza backup
                If (itm.UpToDate = JobSync.updAggExe.NonInEsecuzione Or itm.UpToDate = JobSync.updAggExe.DaRipetere) Then
                    ' JobsHandler picks the forced state up on its next pass.
                    itm.UpToDate = JobSync.updAggExe.ForzaEsecuzione
                End If
                Exit For
            ElseIf "{" & itm.TipoJob & ";" & itm.IDaggio & "}" = strTag Then
                'proposta azione ridondante: forza ripristino
                Dim FrmRsyn As New frmRestore
                FrmRsyn.StartPosition = FormStartPosition.CenterParent
                FrmRsyn.JobUsed = itm
                FrmRsyn.ShowDialog(Me)
                Exit For
            End If
        Next
        mnuEleBackup.Hide()
    End Sub

    ''' <summary>
    ''' Firma 0 means no item, so the menu just closes. The plugin's Aggiorna runs synchronously.
    ''' Firma 100 reports applicaAgg statuses and any other value reports setpBkp statuses. esito
    ''' stays -1 when no plugin matches. Example: Firma 100 returning 2 writes ErrPluginApplica.
    ''' </summary>
    Private Sub EseguiAggiornamentoByFirma(idFirma As Integer)
        If idFirma = 0 Then
            mnuEleAgg.Hide()
            Exit Sub
        End If
        Dim esito As Integer = -1
        TimerCore.Enabled = False 'spengo timer per evitare inconvenienti
        Saggio.WriteSTS(IIf(idFirma = 100, clsSaggio.sts.applicaAggBegin, clsSaggio.sts.setpBkpBegin))
        Dim wp As WrapPlug = WPlugs.GetPluginByFirma(idFirma)
        If wp Is Nothing = False Then
            'esegui !
            esito = wp.Plug.Aggiorna
        End If

        mnuEleAgg.Hide()
        Select Case esito
            ' Negative values come only from the unmatched-plugin default above.
            Case Is < 0
                Saggio.WriteSTS(clsSaggio.sts.ErrPluginMancante)
            Case 0
                Saggio.WriteSTS(IIf(idFirma = 100, clsSaggio.sts.applicaAggEnd, clsSaggio.sts.setpBkpEnd))
            Case Is > 0
                Saggio.WriteSTS(IIf(idFirma = 100, clsSaggio.sts.ErrPluginApplica, clsSaggio.sts.ErrPluginSetpBkp))
        End Select
        TimerCore.Enabled = True
    End Sub

    Private Sub EseguiSubitoAzione_ItemClicked(sender As System.Object, e As System.EventArgs)
        EseguiSubitoAzione(CvType.SafeString(CType(sender, ToolStripMenuItem).Tag, ""))
    End Sub

    Private Sub EseguiAggiornamento_ItemClicked(sender As System.Object, e As System.EventArgs)
        EseguiAggiornamentoByFirma(CvType.SafeInt(CType(sender, ToolStripMenuItem).Tag, 0))
    End Sub

    ''' <summary>
    ''' The job viewer opens at this form's position; any exception is logged instead of
    ''' propagating.
    ''' </summary>
    Private Sub StatoDelleAttivitàToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles StatoDelleAttivitàToolStripMenuItem.Click
        Try
            Dim FrmJobs As New frmViewJob()
            FrmJobs.StartViewJob(HttpCmd)
            FrmJobs.Show(Me)
            FrmJobs.Top = Me.Top
            FrmJobs.Left = Me.Left
        Catch ex As Exception
            Log.Write(ex.Message, "StatoDelleAttivita", Log.TipoErrore.Erro)
        End Try
    End Sub

    ''' <summary>
    ''' Needs aggws.exe next to the executable. It deletes any old package, downloads the new one,
    ''' starts aggws.exe, stores VersioneServer in a temp "versione" file and ends the process. So
    ''' the function returns only False, from a missing file or a caught exception.
    ''' </summary>
    Private Function DownloadAndInstallNewVersion() As Boolean
        Dim cmd As String

        Try

            cmd = System.IO.Path.Combine(Application.StartupPath, "aggws.exe")
            If System.IO.File.Exists(cmd) = False Then
                Log.Write("E' necessario aggiornare i moduli winsync ma non trovo il comando (aggws.exe).", "DownloadAndInstallNewVersion", Log.TipoErrore.Erro)
                Return False
            End If
            Dim nPackage As String = System.IO.Path.Combine(AppTempPath(), "winsync.zip")
            If System.IO.File.Exists(nPackage) Then System.IO.File.Delete(nPackage)
            ' The package URL is derived from the service handle. Example: ".../svcinfosync.php"
            ' becomes ".../dwn/winsyncfull.zip". A handle without that segment is left unchanged.
            Dim nUpd As String = http_handle().Replace("/svcinfosync.php", "/dwn/winsyncfull.zip")
            My.Computer.Network.DownloadFile(nUpd, nPackage)
            If System.IO.File.Exists(nPackage) Then
                '-- aggiorniamo
                Dim ws As New Process
                ws.StartInfo.FileName = cmd
                ws.StartInfo.UseShellExecute = True
                ws.StartInfo.CreateNoWindow = False
                ws.StartInfo.RedirectStandardInput = False
                ws.StartInfo.RedirectStandardOutput = False
                ws.StartInfo.RedirectStandardError = False
                ws.Start()
                ' Waits until the installer is ready for input before writing the version file and
                ' ending.
                ws.WaitForInputIdle()
                System.IO.File.WriteAllText(IO.Path.Combine(AppTempPath(), "versione"), HttpCmd.VersioneServer)
                End
            End If
            Return False
        Catch ex As Exception
            Log.Write("Impossibile scaricare aggiornamenti:" & ex.Message, "DownloadAndInstallNewVersion", Log.TipoErrore.Erro)
            Return False
        End Try
    End Function

    Private Sub btnDoc_Click(sender As Object, e As EventArgs) Handles btnDoc.Click
        Me.mnuDoc.Enabled = False
        Me.mnuDoc.Show(System.Windows.Forms.Control.MousePosition)
        Me.mnuDoc.Enabled = True
    End Sub

    ''' <summary>
    ''' Makes the doc button visible and lists every job already flagged 1 by JobsHandler, with the
    ''' same "[TipoJob;IDaggio]" tag used by ShowLinkReadme.
    ''' </summary>
    Private Function resetMenuDoc() As Boolean
        btnDoc.Visible = True
        mnuDoc.Items.Clear()
        Dim hj As JobSync
        For Each hj In HttpCmd.Jobs
            If hj.FlagPopupEmesso = 1 Then
                Dim idxdwn As String = "[" & hj.TipoJob & ";" & hj.IDaggio & "]"
                Dim desc = "Note per: " & hj.Descrizione
                mnuDoc.Items.Add(desc).Tag = idxdwn
            End If
        Next
    End Function

    Private Sub ShowLinkReadme(strTag As String)
        Dim itm As JobSync
        mnuDoc.Hide()
        ' This parses as (Length = 0) = False Or contains ";", so any non-empty tag enters the
        ' loop. A non-matching tag simply opens nothing.
        If strTag.Length = 0 = False Or strTag.IndexOf(";") >= 0 Then
            For Each itm In HttpCmd.Jobs
                If "[" & itm.TipoJob & ";" & itm.IDaggio & "]" = strTag Then
                    ' Example: IDaggio 7 and Versione "2.1" pass "&gid=&aa=7&vv=2.1" to the local
                    ' BuildRedirectHandle.
                    OpenMyBrowser(BuildRedirectHandle("&gid=&aa=" & itm.IDaggio & "&vv=" & itm.Versione), "informazioni", "statoagg.php")
                    Exit For
                End If
            Next
        End If
        mnuDoc.Hide()
    End Sub
    ''' <summary>
    ''' Dovrebbe servire a chiamare un link specifico collegato all'utente, esso rimanda all'avaliscript per i controlli e poi agisce in redirect.
    ''' </summary>
    ''' <param name="dati">i dati da chiamare in aggiunta all'handle normale.</param>
    ''' <returns>un url che decodifica la chiamata pubblica</returns>
    Public Function BuildRedirectHandle(dati As String) As String
        ' The Ticks value makes every URL distinct, so no cached response is reused. Example:
        ' handle + "?c=901&gid=&aa=7&vv=2.1&t=" + token + "&nocache=" + ticks.
        Return http_handle() & "?c=901" & dati & "&t=" & Me.HttpCmd.IDtoken & "&nocache=" & Date.Now.Ticks.ToString
    End Function

    Private Sub mnuDoc_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles mnuDoc.ItemClicked
        ShowLinkReadme(CvType.SafeString(e.ClickedItem.Tag, ""))
    End Sub

    Private Sub ImpostazioniGeneraliToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImpostazioniGeneraliToolStripMenuItem.Click
        DisplayCFG()
    End Sub

    Private Sub VerificaChiavePubblicaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VerificaChiavePubblicaToolStripMenuItem.Click
        ' Runs two steps in order: fixing access to the key in LocalRsyncRepo, then registering
        ' the rsync server in the .ssh folder under GetSshHome. The first failure stops with its
        ' LastError. An existing key is overwritten.
        With New InstKeys()
            .ServerUrl = HttpCmd.UrlRsync
            .OverWriteKey = True
            .FingerTipPath = System.IO.Path.Combine(GetSshHome(), ".ssh")
            .DestKeyPath = LocalRsyncRepo()
            .InstPubKeyFlag = True
            .InstPathKey = ""
            If .RefreshKeyAccess() = False Then
                MsgBox("Impossibile assicurare l'accesso corretto alla chiave:" & .LastError, vbCritical Or vbOKOnly, "ERRORE")
                Exit Sub
            Else
                If .RefreshDotSshFiles() = False Then
                    MsgBox("Impossibile registrare il server rsync" & .LastError, vbCritical Or vbOKOnly, "ERRORE")
                    Exit Sub
                Else
                    MsgBox("Elaborazione conclusa. la chiave è accessibile, l'interfaccia rsync è registrata.", vbInformation Or vbOKOnly, "FINE LAVORO")
                End If
            End If
        End With
    End Sub

    Private Sub NotifyIcon1_Click(sender As Object, e As EventArgs) Handles NotifyIcon1.Click
        RestoreMe()
    End Sub

#Region "CONTROL MSG"
    ''' <summary>
    ''' Reads at most one command per tick and returns at once when both id and message are empty.
    ''' Reply lines collect in ComandoSaggio and are written once at the end. An exception is
    ''' swallowed, so it never escapes the tick, and no reply is written for that command.
    ''' </summary>
    Private Sub DoSaggioCommands()
        Dim strMsg As String = ""
        Dim strId As String = ""
        Dim Vars As New List(Of String)
        Dim ComandoSaggio As New List(Of String)
        Saggio.ReadIN(strId, strMsg, Vars)
        If strId.Length = 0 And strMsg.Length = 0 Then Exit Sub
        Try
            Select Case strId
                ' One reply line: ten "$"-joined values in this fixed order, ending with
                ' LocalBackupPathRoot.
                Case clsSaggio.cmd.getConfig
                    Dim lstConfg As New List(Of String)
                    lstConfg.Add(AppTempPath())
                    lstConfg.Add(client())
                    lstConfg.Add(etcDirectory())
                    lstConfg.Add(http_handle())
                    lstConfg.Add(LocalCache)
                    lstConfg.Add(LocalLog)
                    lstConfg.Add(LocalRsyncCmd)
                    lstConfg.Add(LocalRsyncPath)
                    lstConfg.Add(LocalRsyncRepo)
                    lstConfg.Add(HttpCmd.LocalBackupPathRoot)
                    ComandoSaggio.Add(strMsg)
                    ComandoSaggio.Add(String.Join("$", lstConfg.ToArray))
                Case clsSaggio.cmd.getJobs
                    ' A header of message and job count, then one "$"-joined row of 14 fields per
                    ' job, in the order below.
                    ComandoSaggio.Add(strMsg & "$" & HttpCmd.Jobs.Count)
                    For Each hj As JobSync In HttpCmd.Jobs
                        Dim xrow As New List(Of String)

                        xrow.Add(hj.Numero)
                        xrow.Add(hj.IDaggio)
                        xrow.Add(hj.Descrizione)
                        xrow.Add(hj.Versione)
                        xrow.Add(hj.VersioneOnLine)
                        xrow.Add(hj.RelBetaOnLine)
                        xrow.Add(hj.TipoJob)
                        xrow.Add(hj.Firma)
                        xrow.Add(hj.Modulo)
                        xrow.Add(hj.CronTab)
                        xrow.Add(hj.UpToDate.ToString)
                        xrow.Add(hj.LastExitCode)
                        xrow.Add(hj.Applicato)
                        xrow.Add(hj.MetaLicense)
                        ComandoSaggio.Add(String.Join("$", xrow.ToArray))
                    Next
                Case clsSaggio.cmd.getToken
                    ComandoSaggio.Add(strMsg)
                    ComandoSaggio.Add(HttpCmd.IDtoken)
                Case clsSaggio.cmd.doSetup
                    SilentCFG()
                    ComandoSaggio.Add(strMsg)
                Case clsSaggio.cmd.doRestart
                    ' Restarts only when idle. When it does, the reply written below is an empty
                    ' array; when busy, the reply is "0".
                    If HttpCmd.ProcessCount = 0 Then
                        HttpCmd.Restart()
                    Else
                        ComandoSaggio.Add("0")
                    End If
                Case clsSaggio.cmd.doBackup
                    Dim FlgEsiste As Boolean = False
                    For Each hJ As JobSync In HttpCmd.Jobs
                        ' Vars(0) must hold the IDaggio, and only backup jobs (TipoJob < 200)
                        ' match. A found job gets an empty reply; an unknown id gets the message
                        ' and "0".
                        If hJ.IDaggio = Vars(0) And hJ.TipoJob < 200 Then
                            FlgEsiste = True
                            If hJ.UpToDate = JobSync.updAggExe.NonInEsecuzione Or hJ.UpToDate = JobSync.updAggExe.DaRipetere Then
                                hJ.UpToDate = JobSync.updAggExe.ForzaEsecuzione
                            End If
                            Exit For
                        End If
                    Next
                    If FlgEsiste = False Then
                        ComandoSaggio.Add(strMsg)
                        ComandoSaggio.Add("0")
                    End If
                Case clsSaggio.cmd.doUpload
                    Dim FlgEsiste As Boolean = False
                    For Each hJ As JobSync In HttpCmd.Jobs
                        ' Same as doBackup, but only a job with TipoJob exactly 300 matches.
                        If hJ.IDaggio = Vars(0) And hJ.TipoJob = 300 Then
                            FlgEsiste = True
                            If hJ.UpToDate = JobSync.updAggExe.NonInEsecuzione Or hJ.UpToDate = JobSync.updAggExe.DaRipetere Then
                                hJ.UpToDate = JobSync.updAggExe.ForzaEsecuzione
                            End If
                            Exit For
                        End If
                    Next
                    If FlgEsiste = False Then
                        ComandoSaggio.Add(strMsg)
                        ComandoSaggio.Add("0")
                    End If
                Case clsSaggio.cmd.doRestore
                    For Each hJ As JobSync In HttpCmd.Jobs
                        ' The first job with this IDaggio, of any type, is restored synchronously
                        ' in SaggioMode. The result is reported through WriteSTS rather than a
                        ' reply: a non-empty LastMsg means failure.
                        If hJ.IDaggio = Vars(0) Then
                            Dim nFrm As New frmRestore
                            nFrm.SaggioMode = True
                            nFrm.JobUsed = hJ
                            nFrm.StartRestore()
                            If nFrm.LastMsg.Length > 0 Then
                                Saggio.WriteSTS(clsSaggio.sts.ErrRipristino & "$" & hJ.IDaggio)
                            Else
                                Saggio.WriteSTS(clsSaggio.sts.ripristinoEnd & "$" & hJ.IDaggio)
                            End If
                            Exit For
                        End If
                    Next
                Case clsSaggio.cmd.doEnd
                    ' When busy the reply is "0". When idle the empty reply is written first,
                    ' because Close reaches FormClosing, which ends the process before the common
                    ' WriteOUT.
                    If HttpCmd.ProcessCount > 0 Then
                        ComandoSaggio.Add("0")
                    Else
                        Saggio.WriteOUT(ComandoSaggio.ToArray)
                        Me.Close()
                    End If
                Case clsSaggio.cmd.startAppAgg
                    ' Firma 100 selects the apply-update statuses in EseguiAggiornamentoByFirma.
                    EseguiAggiornamentoByFirma(100)
                    ComandoSaggio.Add(strMsg)
                Case clsSaggio.cmd.setpBkpLoad
                    Dim wBkCfg As New clsSetupBackup
                    wBkCfg.IsItOnline()

                    ' Header of message and job count. Each row has three "$"-separated parts:
                    ' eight "|"-joined fields, then the exclusions and the inclusions, each
                    ' "|"-joined.
                    ComandoSaggio.Add(strMsg & "$" & wBkCfg.bkjobList.Count)
                    For Each hbk As clsSetupBackup.bkJob In wBkCfg.bkjobList
                        Dim xListRow As New List(Of String)
                        Dim xlistSub As New List(Of String)
                        xlistSub.Add(hbk.Riga)
                        xlistSub.Add(hbk.idRisorsa)
                        xlistSub.Add(hbk.Path)
                        xlistSub.Add(hbk.Cron)
                        xlistSub.Add(hbk.Tipo)
                        xlistSub.Add(hbk.NumMod)
                        xlistSub.Add(hbk.NumSec)
                        xlistSub.Add(hbk.status)
                        xListRow.Add(String.Join("|", xlistSub.ToArray))
                        xlistSub.Clear()
                        For Each hbke As String In hbk.excList
                            xlistSub.Add(hbke)
                        Next
                        xListRow.Add(String.Join("|", xlistSub.ToArray))
                        xlistSub.Clear()
                        For Each hbki As String In hbk.incList
                            xlistSub.Add(hbki)
                        Next
                        xListRow.Add(String.Join("|", xlistSub.ToArray))
                        xlistSub.Clear()
                        ComandoSaggio.Add(String.Join("$", xListRow.ToArray))
                    Next
                Case clsSaggio.cmd.setpBkpSave
                    Dim wBkCfg As New clsSetupBackup
                    ' Parses rows in the setpBkpLoad format. Part 0 must hold eight "|" fields,
                    ' with numbers parsed by SafeInt defaulting to 0. An empty exclusion or
                    ' inclusion part splits into one empty string, so the list gets one "" entry.
                    For Each xbkRow As String In Vars
                        Dim bk As New clsSetupBackup.bkJob
                        Dim xParts() As String = xbkRow.Split("$"c)
                        Dim xStringRiga() As String = xParts(0).Split("|"c)
                        bk.Riga = CvType.SafeInt(xStringRiga(0), 0)
                        bk.idRisorsa = CvType.SafeInt(xStringRiga(1), 0)
                        bk.Path = xStringRiga(2)
                        bk.Cron = xStringRiga(3)
                        bk.Tipo = CvType.SafeInt(xStringRiga(4), 0)
                        bk.NumMod = CvType.SafeInt(xStringRiga(5), 0)
                        bk.NumSec = CvType.SafeInt(xStringRiga(6), 0)
                        bk.status = CvType.SafeInt(xStringRiga(7), 0)
                        xStringRiga = xParts(1).Split("|"c)
                        For nrow As Integer = 0 To xStringRiga.Length - 1
                            bk.excList.Add(xStringRiga(nrow))
                        Next
                        xStringRiga = xParts(2).Split("|"c)
                        For nrow As Integer = 0 To xStringRiga.Length - 1
                            bk.incList.Add(xStringRiga(nrow))
                        Next
                        wBkCfg.bkjobList.Add(bk)
                    Next
                    ' After posting, the command object restarts only when idle. The reply gives
                    ' the row count and the "$"-joined resource ids.
                    wBkCfg.PostingData()
                    If HttpCmd.ProcessCount = 0 Then HttpCmd.Restart()
                    ComandoSaggio.Add(strMsg & "$" & wBkCfg.bkjobList.Count)
                    ComandoSaggio.Add(String.Join("$", wBkCfg.getIdRisorsaList.ToArray))

                Case clsSaggio.cmd.sendHttpGet
                    ' Vars(0) is appended directly after the token, so it must carry its own "&"
                    ' separators. The reply is the message and the raw response.
                    Dim vRet As String = Http.HttpGet("t=" & HttpCmd.IDtoken & Vars(0))
                    ComandoSaggio.Add(strMsg & "$" & vRet)
                Case clsSaggio.cmd.doReloadConfig
                    Log.Write("DO RELOAD CONFIG", "", Log.TipoErrore.Info)
                    ' Reloads configuration and creates the command object if no tick has built it
                    ' yet. Tag is left unchanged, and the reply is "0".
                    reloadConfig()
                    If HttpCmd Is Nothing Then
                        Log.Write("NEW clsCommPrc", "", Log.TipoErrore.Info)
                        HttpCmd = New clsCommPrc(idcontratto(), idpc())
                    End If
                    ComandoSaggio.Add("0")
            End Select
            Saggio.WriteOUT(ComandoSaggio.ToArray)
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
