''' <summary>
''' Edits backup job settings kept on a server: on load it fetches the job records (command 701),
''' keeps the valid ones in bkj and lists their paths in cmbPath, each job's ListIndex matching its
''' item position. Selecting a path loads that job's type, counts and cron string into the controls
''' and downloads its exclusion and inclusion lists (command 704). Edits go through touchData, which
''' raises DatiJobModificati; while it is set, switching path snaps back to index2edit and closing
''' asks for confirmation. Saving validates, posts the job record (702) and then both lists (703)
''' under the job's id, clearing the flag only when every post succeeds.
''' </summary>
Public Class SetupBackup

    Private WithEvents frmEx As Explorer
    Private WithEvents mCron As frmCron

    ''' <summary>
    ''' 0 sends the Explorer selection to lvInc, 1 to lvExc; set by btnInc/btnExcl just before
    ''' LoadFilesByHelper and read by the frmEx handlers.
    ''' </summary>
    Private DaChiDaLa As Integer = 0

    Private DataEntryEnabled As Boolean
    ''' <summary>
    ''' Cron expression of the job being edited: loaded by LoadInfoAdd, replaced by mCron_Done,
    ''' copied into the job by PostingData.
    ''' </summary>
    Private CronString As String = ""
    Private FlagStartEdit As Boolean
    Private bkj As New List(Of BackupJob)
    ''' <summary>
    ''' While True, cmbPath_SelectedIndexChanged forces the selection back to index2edit and
    ''' FormClosing asks before discarding.
    ''' </summary>
    Private DatiJobModificati As Boolean = False
    Private index2edit As Integer

    ''' <summary>
    ''' One backup job; ListIndex ties it to its cmbPath item and stays -1 until the job has an
    ''' item.
    ''' </summary>
    Private Class BackupJob
        Public Riga As Integer
        Public idRisorsa As Integer
        Public Path As String
        Public Tipo As Integer
        Public NumMod As Integer
        Public NumSec As Integer
        Public Cron As String
        Public ListIndex As Integer
        Public isValid As Boolean = False
        Public Flag2Update As Boolean

        Public Sub New()
            ' Used by NUOVO for a new path, and by GetCurrentJob when bkj is empty. This is the
            ' only constructor path that marks a job valid without a path.
            Riga = 0 : idRisorsa = 0 : Path = "" : Cron = "* * * * *" : Tipo = 1 : NumMod = 5 : NumSec = 1 : ListIndex = -1
            isValid = True
            Flag2Update = False
        End Sub

        ''' <summary>
        ''' Field order of a server record is 0 Riga, 1 Tipo, 2 Path, 4 Cron, 5 idRisorsa, 6 NumMod,
        ''' 7 NumSec. For example "3;2;C:\Dati;x;0 2 * * *;17;5;1" gives Tipo 2, id 17, NumMod 5,
        ''' NumSec 1 and is valid. With fewer than 8 fields nothing is set, isValid stays False and
        ''' IsItOnline drops the record.
        ''' </summary>
        Public Sub New(ByVal dt As String)
            Dim vt() As String = dt.Split(";"c)
            If vt.Length >= 8 Then
                Riga = CvType.SafeInt(vt(0), 0)
                idRisorsa = CvType.SafeInt(vt(5), 0)
                Path = CvType.SafeString(vt(2), "")
                Cron = CvType.SafeString(vt(4), "")
                Tipo = CvType.SafeInt(vt(1), 0)
                NumMod = CvType.SafeInt(vt(6), 0)
                NumSec = CvType.SafeInt(vt(7), 0)
                ListIndex = -1
                ' Tipo 1 to 5 matches the five cmbTipoBackup entries, with combo index Tipo - 1.
                isValid = (Tipo > 0 And Tipo <= 5 And Path.Length > 0)
                Flag2Update = False
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Item order matters: index + 1 is the stored Tipo, and indexes 3 and 4 (the on-line types)
    ''' are the ones that enable and require the numeric fields in SetParte2 and myValidate.
    ''' </summary>
    Private Sub SistemaCombo()
        With cmbTipoBackup
            .Items.Clear()
            .Items.Add("Locale")
            .Items.Add("Remota")
            .Items.Add("Remota ZIP")
            .Items.Add("Locale on-line")
            .Items.Add("Remota on-line")
            .SelectedIndex = 0
        End With
    End Sub

    Private Sub ImpostaDefaults()
        SistemaCombo()
        txtNmod.Text = "1"
        txtTimeSec.Text = "1"
    End Sub

    Private Sub SetupBackup_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If DatiJobModificati AndAlso
            MsgBox("Le modifiche effettuate stanno per essere perse. Si conferma?", vbYesNo + vbQuestion, "ATTENZIONE") = MsgBoxResult.No Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Controls start disabled and are enabled only if the server configuration was read;
    ''' EnableEntry then lets SetParte2 decide the numeric boxes.
    ''' </summary>
    Private Sub SetupBackup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        EnableAll(False)

        ImpostaDefaults()
        SetupHelpers.InitAll()
        If IsItOnline() Then
            EnableAll(True)
            LoadInfoAdd()
            EnableEntry(True)
        Else
            EnableAll(False)
        End If

        pb1.Visible = False

    End Sub

    ''' <summary>
    ''' A reply starting "001:" succeeds with an empty path list; one starting "200:" is split on
    ''' '|' into records. The prefix stays on the first record's first field, which feeds only Riga.
    ''' Any other reply fails.
    ''' </summary>
    Private Function IsItOnline() As Boolean
        ErrorProvider1.SetError(cmbPath, "")
        Dim s1 As String = SetupHelpers.HttpDataLink("&c=701")
        If s1.StartsWith("001:") Then
            cmbPath.Items.Clear()
            Return True
        End If

        If s1.StartsWith("200:") Then
            Dim vs() As String = s1.Split("|"c)
            With pb1
                .Value = .Minimum
                .Maximum = vs.Length
                .Visible = True
            End With

            For Each s2 As String In vs
                Dim job As New BackupJob(s2)
                If job.isValid Then bkj.Add(job)
                If pb1.Value < pb1.Maximum Then
                    pb1.Value += 1
                Else
                    pb1.Value = pb1.Minimum
                End If
            Next
            pb1.Visible = False

            cmbPath.Items.Clear()
            ' Items are added in bkj order, so each ListIndex equals the position of its path in
            ' cmbPath.
            For Each obk As BackupJob In bkj
                cmbPath.Items.Add(obk.Path)
                obk.ListIndex = cmbPath.Items.Count - 1
            Next

            ' Selecting index 0 raises cmbPath_SelectedIndexChanged, which loads that job unless
            ' unsaved edits are pending.
            If cmbPath.Items.Count > 0 Then
                cmbPath.SelectedIndex = 0
            End If


            ToolStripStatusLabel1.Text = "Lettura eventuali dati inclusione/esclusione..."

            ' Timer1.Tag drives the progress bar in Timer1_Tick; 3 leaves the bar untouched.
            Timer1.Interval = 500
            Timer1.Tag = 0
            Timer1.Enabled = True
            If Not DownLoadListe() Then
                Timer1.Tag = 3
                ErrorProvider1.SetError(cmbPath, "Errore leggendo le liste inclusione/esclusione collegate.")
                Return False
            End If
            Timer1.Tag = 3
            ToolStripStatusLabel1.Text = "Attesa di modifiche..."
            Return True
        End If

        ErrorProvider1.SetError(cmbPath, "Errore leggendo la configurazione dei backup.")
        Return False
    End Function

    ''' <summary>
    ''' Both lists are cleared first, so a failed download leaves them empty or only partly filled.
    ''' Each reply after "001:" is split on line feeds and every piece becomes an item, empty ones
    ''' included; SendTvData skips blank items when posting back.
    ''' </summary>
    Private Function DownLoadListe() As Boolean
        lvExc.Items.Clear()
        lvInc.Items.Clear()

        Dim obk As BackupJob = GetCurrentJob()
        If obk Is Nothing Then
            Return True
        Else
            Dim s1 As String = SetupHelpers.HttpDataLink("&c=704&ie=e&ir=" & obk.idRisorsa)
            If Not s1.StartsWith("001:") Then Return False

            ' Exclusions are read before inclusions; a failure on either returns False at once.
            Dim vs() As String = s1.Substring(4).Split(Chr(10))
            For Each s2 As String In vs
                lvExc.Items.Add(s2)
            Next

            s1 = SetupHelpers.HttpDataLink("&c=704&ie=i&ir=" & obk.idRisorsa)
            If Not s1.StartsWith("001:") Then Return False

            vs = s1.Substring(4).Split(Chr(10))
            For Each s2 As String In vs
                lvInc.Items.Add(s2)
            Next

        End If

        Return True
    End Function
    ''' <summary>
    ''' The browser opens at the current path. Choosing a different folder when lists exist needs
    ''' AccettaCancella's consent, otherwise the old path is kept.
    ''' </summary>
    Private Sub btnPath_Click(sender As Object, e As EventArgs) Handles btnPath.Click
        With fbd
            .SelectedPath = cmbPath.Text
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                If .SelectedPath <> cmbPath.Text AndAlso Not AccettaCancella() Then
                    Exit Sub
                End If
                cmbPath.Text = .SelectedPath
            End If
        End With
    End Sub


    ''' <summary>
    ''' Finds the job whose ListIndex equals the selected index; after NUOVO both are -1, so the new
    ''' job's defaults are loaded.
    ''' </summary>
    Private Sub LoadInfoAdd()

        For Each obk As BackupJob In bkj
            If obk.ListIndex = cmbPath.SelectedIndex Then
                ' IIf evaluates both branches; an out-of-range Tipo maps to combo index 0.
                cmbTipoBackup.SelectedIndex = IIf(obk.Tipo > 0 And obk.Tipo <= 5, obk.Tipo - 1, 0)
                txtNmod.Text = obk.NumMod
                txtTimeSec.Text = obk.NumSec
                CronString = obk.Cron
                FlagStartEdit = True
                ' Setting the controls above fires their change handlers and touchData, so the
                ' flag must be cleared after them.
                DatiJobModificati = False
                Me.index2edit = Me.cmbPath.SelectedIndex
                Exit For
            End If
        Next
    End Sub

    Private Sub mCron_Done(stringaTempo As String) Handles mCron.Done
        CronString = stringaTempo
        ' The dialog is closed and let go here (btnClock disposes it), so btnClock always creates a
        ' new frmCron seeded with the current CronString.
        mCron.Close()
        mCron = Nothing
        touchData()
    End Sub

    ''' <summary>
    ''' Copies the controls into the current job and posts it as
    ''' "id;path;tipo;nummod;numsec;cron;;;", e.g. "17;C:\Dati;2;5;1;0 2 * * *;;;". The order
    ''' differs from the records read by IsItOnline. On any failure it returns early with
    ''' DatiJobModificati still set.
    ''' </summary>
    Private Sub PostingData()
        Dim s As New Text.StringBuilder
        Dim obkj As BackupJob = GetCurrentJob()
        ErrorProvider1.SetError(cmbPath, "")

        obkj.Path = cmbPath.Text()
        obkj.Tipo = cmbTipoBackup.SelectedIndex + 1
        obkj.NumMod = CvType.SafeInt(txtNmod.Text, 0)
        obkj.NumSec = CvType.SafeInt(txtTimeSec.Text, 0)
        obkj.Cron = Me.CronString
        With s
            .AppendFormat("{0};", obkj.idRisorsa)
            .Append(obkj.Path)
            .AppendFormat(";")
            .Append(obkj.Tipo.ToString)
            .AppendFormat(";")
            .Append(obkj.NumMod.ToString)
            .AppendFormat(";")
            .Append(obkj.NumSec.ToString)
            .AppendFormat(";")
            .Append(obkj.Cron)
            .AppendFormat(";;;")
        End With

        Dim resp As String = SetupHelpers.HttpDataLinkPost("&c=702", s.ToString())
        If Not resp.StartsWith("001:") Then
            WriteHTMLdata(resp)
            ErrorProvider1.SetError(cmbPath, "Errore salvando i dati:" & resp)
            Exit Sub
        End If
        ' A new path (id 0) gets its id from the reply "001:;<id>".
        If obkj.idRisorsa = 0 Then obkj.idRisorsa = CvType.SafeInt(resp.Substring(4).Split(";"c)(1), 0)

        ' Lists are sent only after the record, because a new job needs the id assigned by the 702
        ' reply.
        If Not SendTvData(lvExc, "e", obkj.idRisorsa) Then
            ErrorProvider1.SetError(cmbPath, "Errore salvando i dati delle esclusioni")
            Exit Sub
        End If

        If Not SendTvData(lvInc, "i", obkj.idRisorsa) Then
            ErrorProvider1.SetError(cmbPath, "Errore salvando i dati delle inclusioni")
            Exit Sub
        End If

        ' A saved new path takes its place in cmbPath.
        If obkj.ListIndex < 0 Then obkj.ListIndex = cmbPath.Items.Add(obkj.Path) : index2edit = obkj.ListIndex : cmbPath.SelectedIndex = index2edit
        obkj.Flag2Update = False
        Me.DatiJobModificati = False
        ToolStripStatusLabel1.Text = "le impostazioni del backup sono aggiornate..."

    End Sub

    ''' <summary>
    ''' Keeps a failed server reply in a file under SetupHelpers.LocalLog(); two failures in the
    ''' same second write the same file. Write errors are shown, not raised.
    ''' </summary>
    Private Sub WriteHTMLdata(dataHtml As String)
        Try
            ' The name holds day, month, two-digit year, hour, minute and second.
            Dim FileName As String = String.Format("htmlresp{0:ddMMyyHHmmss}.html", Date.Now)
            IO.File.WriteAllText(IO.Path.Combine(SetupHelpers.LocalLog(), FileName), dataHtml)
        Catch ex As Exception
            MsgBox("Errore interno grave:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Joins the non-blank item texts, each followed by a line feed, and posts them with command
    ''' 703 for list cmd ("e" or "i") of job idRis. An empty list posts an empty body.
    ''' </summary>
    Private Function SendTvData(lv As ListView, cmd As String, idRis As Integer) As Boolean
        Dim sb As New Text.StringBuilder

        For Each x As ListViewItem In lv.Items
            If x.Text.Trim.Length > 0 Then
                sb.Append(x.Text)
                sb.Append(vbLf)
            End If
        Next
        Dim resp As String = SetupHelpers.HttpDataLinkPost("&ie=" & cmd & "&c=703&ir=" & idRis.ToString, sb.ToString)
        If Not resp.StartsWith("001:") Then Call WriteHTMLdata(resp) : Return False
        Return True
    End Function

    ''' <summary>
    ''' The path must be an existing local folder. For on-line types (index 3 or 4) both numbers
    ''' must be at least 1, since Or fails if either is below 1; the error is always shown on
    ''' txtNmod.
    ''' </summary>
    Private Function myValidate() As Boolean
        ErrorProvider1.SetError(cmbPath, "")
        ErrorProvider1.SetError(txtNmod, "")
        ErrorProvider1.SetError(txtTimeSec, "")
        If Not IO.Directory.Exists(cmbPath.Text) Then
            ErrorProvider1.SetError(cmbPath, "Il percorso indicato NON sembra valido!")
            Return False
        End If
        If cmbTipoBackup.SelectedIndex >= 3 Then
            If (CvType.SafeInt(txtNmod.Text, 0) < 1) Or (CvType.SafeInt(txtTimeSec.Text, 0) < 1) Then
                ErrorProvider1.SetError(txtNmod, "Indicare un valore diverso da zero per almeno uno dei valori!")
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub btnInc_Click(sender As Object, e As EventArgs) Handles btnInc.Click
        DaChiDaLa = 0
        LoadFilesByHelper()
    End Sub

    Private Function AccettaCancella() As Boolean
        ' With both lists empty no question is asked; on Yes both lists are cleared.
        If lvExc.Items.Count = 0 And lvInc.Items.Count = 0 Then Return True
        If MsgBox("Il cambio del percorso di riferimento comporta la cancellazione automatica delle liste di esclusione e di inclusione dei files. Si conferma?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "ATTENZIONE") <> MsgBoxResult.Yes Then Return False
        lvExc.Items.Clear()
        lvInc.Items.Clear()
        Return True
    End Function

    Private Sub btnCexc_Click(sender As Object, e As EventArgs) Handles btnCexc.Click
        For Each x As ListViewItem In lvExc.SelectedItems()
            lvExc.Items.Remove(x)
            touchData()
        Next
    End Sub

    Private Sub btnCinc_Click(sender As Object, e As EventArgs) Handles btnCinc.Click
        For Each x As ListViewItem In lvInc.SelectedItems()
            lvInc.Items.Remove(x)
            touchData()
        Next
    End Sub

    Private Sub btnExcl_Click(sender As Object, e As EventArgs) Handles btnExcl.Click
        DaChiDaLa = 1
        LoadFilesByHelper()
    End Sub

    ''' <summary>
    ''' Needs a non-empty path, else beeps. The Explorer events arrive while ShowDialog runs and are
    ''' handled by frmEx_ReportInfo and frmEx_SelectedCallback.
    ''' </summary>
    Private Sub LoadFilesByHelper()
        If cmbPath.Text.Length = 0 Then Beep() : Exit Sub
        frmEx = New Explorer()
        With frmEx
            .InitDir = cmbPath.Text
            .ShowDialog()
            .Dispose()
        End With
    End Sub

    Private Sub frmEx_ReportInfo() Handles frmEx.ReportInfo
        ' The target list is cleared and refilled through SelectedCallback, so the selection
        ' replaces the list instead of appending.
        Dim lv As ListView = IIf(DaChiDaLa = 0, lvInc, lvExc)
        lv.Items.Clear()
        frmEx.SendSelectedByCallback(Nothing)
        touchData()
        frmEx.Close()
    End Sub

    Private Sub frmEx_SelectedCallback(StrPath As String) Handles frmEx.SelectedCallback

        Dim lv As ListView = IIf(DaChiDaLa = 0, lvInc, lvExc)
        lv.Items.Add(StrPath)
    End Sub

    Private Sub EnableAll(FlagEnabled As Boolean)
        lvExc.Enabled = FlagEnabled
        lvInc.Enabled = FlagEnabled
        btnCexc.Enabled = FlagEnabled
        btnCinc.Enabled = FlagEnabled
        btnExcl.Enabled = FlagEnabled
        btnInc.Enabled = FlagEnabled
        cmbTipoBackup.Enabled = FlagEnabled
        txtNmod.Enabled = FlagEnabled
        txtTimeSec.Enabled = FlagEnabled
        cmbPath.Enabled = FlagEnabled
        btnPath.Enabled = FlagEnabled
        btnClock.Enabled = FlagEnabled
        DataEntryEnabled = FlagEnabled
        ToolStripDropDownButton1.Enabled = FlagEnabled
    End Sub
    ''' <summary>
    ''' Used after NUOVO: only the path can be typed or browsed until SetupIface finds an existing
    ''' folder.
    ''' </summary>
    Private Sub EnableInsertOnly()
        EnableAll(False)
        cmbPath.Enabled = True
        btnPath.Enabled = True
    End Sub

    ''' <summary>
    ''' Same as EnableAll without the path controls; SetParte2 then overrides the numeric boxes.
    ''' </summary>
    Private Sub EnableEntry(FlagEnabled As Boolean)
        lvExc.Enabled = FlagEnabled
        lvInc.Enabled = FlagEnabled
        btnCexc.Enabled = FlagEnabled
        btnCinc.Enabled = FlagEnabled
        btnExcl.Enabled = FlagEnabled
        btnInc.Enabled = FlagEnabled
        cmbTipoBackup.Enabled = FlagEnabled
        txtNmod.Enabled = FlagEnabled
        txtTimeSec.Enabled = FlagEnabled
        btnClock.Enabled = FlagEnabled
        DataEntryEnabled = FlagEnabled
        ToolStripDropDownButton1.Enabled = FlagEnabled

        SetParte2()

    End Sub
    ''' <summary>
    ''' NumMod and NumSec are editable only for the on-line types, combo index 3 or 4.
    ''' </summary>
    Private Sub SetParte2()

        If cmbTipoBackup.SelectedIndex >= 3 Then
            txtNmod.Enabled = True
            txtTimeSec.Enabled = True
        Else
            txtNmod.Enabled = False
            txtTimeSec.Enabled = False
        End If
    End Sub

    Private Sub cmbPath_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPath.SelectedIndexChanged
        If Me.DatiJobModificati Then
            ' Reassigning raises this handler again, which hits the same guard and stops.
            Me.cmbPath.SelectedIndex = index2edit
            Exit Sub
        End If
        ' LoadInfoAdd runs last so its clearing of DatiJobModificati follows every change made
        ' here.
        SetupIface()
        DownLoadListe()
        LoadInfoAdd()
    End Sub

    Private Sub cmbPath_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbPath.SelectedValueChanged
        SetupIface()
    End Sub

    Private Sub cmbPath_TextChanged(sender As Object, e As EventArgs) Handles cmbPath.TextChanged
        SetupIface()
    End Sub

    Private Sub btnClock_Click(sender As Object, e As EventArgs) Handles btnClock.Click
        ' The dialog is seeded with the current cron string; its Done event updates CronString.
        Using f As New frmCron With {.Tempo = Me.CronString}
            mCron = f
            mCron.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Runs on every text change of the path, so entry opens as soon as the typed text names an
    ''' existing folder.
    ''' </summary>
    Private Sub SetupIface()
        Dim s1 As String = cmbPath.Text
        If s1.Length = 0 Then EnableEntry(False) : Exit Sub
        If Not IO.Directory.Exists(s1) Then EnableEntry(False) : Exit Sub
        EnableEntry(True)
    End Sub

    Private Sub cmbTipoBackup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoBackup.SelectedIndexChanged
        SetParte2()
        touchData()
    End Sub

    Private Sub txtNmod_TextChanged(sender As Object, e As EventArgs) Handles txtNmod.TextChanged
        touchData()
    End Sub

    Private Sub txtTimeSec_TextChanged(sender As Object, e As EventArgs) Handles txtTimeSec.TextChanged
        touchData()
    End Sub

    Private Sub touchData()
        GetCurrentJob.Flag2Update = True
        ToolStripStatusLabel1.Text = "I dati sono stati modificati, ricordare di aggiornare..."
        Me.DatiJobModificati = True
    End Sub

    ''' <summary>
    ''' Each job is taken in turn and the loop stops on a match; with no match the last job in bkj
    ''' is returned. For ListIndex values 0 and 1 and selection -1, the job at 1 is returned. Only
    ''' an empty bkj yields a new job that is not added to bkj.
    ''' </summary>
    Private Function GetCurrentJob() As BackupJob
        Dim objBk As BackupJob = Nothing
        For Each obk As BackupJob In bkj
            objBk = obk
            If obk.ListIndex = cmbPath.SelectedIndex Then Exit For
        Next
        If objBk Is Nothing Then
            objBk = New BackupJob()
        End If
        Return objBk
    End Function

    ''' <summary>
    ''' If PostingData fails the flag stays set, so Close asks before discarding.
    ''' </summary>
    Private Sub AGGIORNAECHIUDIToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AGGIORNAECHIUDIToolStripMenuItem.Click
        If myValidate() Then
            PostingData()
            Me.Close()
        End If
    End Sub

    Private Sub RILEGGIToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles RILEGGIToolStripMenuItem1.Click
        ' Unsaved edits are dropped and everything is read again from the server.
        DatiJobModificati = False
        bkj.Clear()
        If IsItOnline() Then LoadInfoAdd()
    End Sub

    Private Sub AGGIORNAToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AGGIORNAToolStripMenuItem.Click
        If myValidate() Then
            PostingData()
        End If
    End Sub

    Private Sub NUOVOToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NUOVOToolStripMenuItem.Click
        ' The new job keeps ListIndex -1, which matches the empty selection, and id 0 until saved.
        DatiJobModificati = False
        cmbPath.SelectedIndex = -1
        cmbPath.Text = ""
        bkj.Add(New BackupJob())
        LoadInfoAdd()
        lvExc.Items.Clear()
        lvInc.Items.Clear()
        EnableInsertOnly()
    End Sub

    ''' <summary>
    ''' Tag 1 resets and shows the bar, switches to 2 and steps it once; a tick that finds 2 on
    ''' entry hides the bar and leaves the timer off. Other tags only keep the timer running.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        If CvType.SafeInt(Timer1.Tag, 0) = 2 Then
            pb1.Visible = False
            Exit Sub
        End If

        If CvType.SafeInt(Timer1.Tag, 0) = 1 Then
            Timer1.Tag = 2
            With pb1
                .Value = .Minimum
                .Maximum = 100
                .Visible = True
            End With
        End If

        If CvType.SafeInt(Timer1.Tag, 0) = 2 Then
            If pb1.Value < pb1.Maximum Then
                pb1.Value += 1
            Else
                pb1.Value = pb1.Minimum
            End If
        End If
        Timer1.Enabled = True

    End Sub
End Class
