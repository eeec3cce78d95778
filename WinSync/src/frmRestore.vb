' Restores a backup job's data through rsync commands that Job.ParentCmd.getRestoreParteComune
' builds. The first selection of the tree root runs a listing command on the bgRun worker. Its
' output is split into RigheLog, which LoadTv turns into directory nodes tagged with line ranges
' and LoadLv uses to fill the list view. The menu commands run a dry-run or a real restore:
' TestParametri validates, PreparaRipristino writes the selection to a list file passed as
' --files-from, and RunWorkerCompleted reports the result in _lastMsg. jobRunning must be set
' before RunWorkerAsync, since both worker handlers branch on it; in SaggioMode no message boxes
' appear and the form closes, leaving the outcome in LastMsg.
Imports System.ComponentModel

Public Class frmRestore
    ''' <summary>
    ''' Chooses the branch taken by bgRun_DoWork and bgRun_RunWorkerCompleted; Inattivo means no job
    ''' is running and is restored by EndLongJob.
    ''' </summary>
    Private Enum JobKind
        Inattivo = 0
        DownloadLista
        Simulazione
        RestoreData
    End Enum
    ''' <summary>
    ''' Character offset where the path starts in each listing line; LoadTv and LoadLv both read
    ''' Substring(StartPTH), and shorter lines carry no path.
    ''' </summary>
    Private Const StartPTH As Integer = 43
    ''' <summary>
    ''' File name of the selection list inside g.LocalRsyncRepo; the restore command refers to it as
    ''' ./repo/tmprestore.
    ''' </summary>
    Private Const TEMP_ELENCO = "tmprestore"

    Public Event RestoreStarted()
    Public Event RestoreEnded()

    ''' <summary>
    ''' Standard output of the last rsync run; LoadItems consumes it and then clears it.
    ''' </summary>
    Private LastResponseInfo As String
    ''' <summary>
    ''' Listing lines; the "start;end;" Tags on tree nodes are indexes into this array, so LoadLv
    ''' depends on it staying as LoadItems left it.
    ''' </summary>
    Private RigheLog() As String
    ''' <summary>
    ''' Becomes True only after a successful listing; until then a root selection starts the
    ''' download instead of filling the list view.
    ''' </summary>
    Private TreeDownLoaded As Boolean = False
    Private Job As JobSync

    Private tvnSelected As Windows.Forms.TreeNode
    Private tmpItemCount As Integer = 0
    Private jobRunning As JobKind = JobKind.Inattivo

    ''' <summary>
    ''' Unattended mode: errors and results go only to LastMsg, and the form closes itself instead
    ''' of showing message boxes.
    ''' </summary>
    Public WriteOnly Property SaggioMode As Boolean
        Set(value As Boolean)
            _SaggioMode = value
        End Set
    End Property
    Private _SaggioMode As Boolean

    Public ReadOnly Property LastMsg As String
        Get
            Return _lastMsg
        End Get
    End Property
    Private _lastMsg As String = ""

    Public Property JobUsed As JobSync
        Get
            Return Job
        End Get
        Set(value As JobSync)
            Job = value
        End Set
    End Property

    Private Sub lblScegliDir_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblScegliDir.LinkClicked
        With FolderBrowserDialog1
            .Description = "Directory di rispristino"
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                txtDirDest.Text = .SelectedPath()
            End If
        End With
    End Sub

    Private Sub chkOrigine_Click(sender As Object, e As EventArgs) Handles chkOrigine.Click
        SetupInterfaccia()
    End Sub

    ''' <summary>
    ''' Job must already be assigned through JobUsed, because Descrizione is read here. The root
    ''' text "backup" and the "/" separator make node FullPath values match the "backup/"-prefixed
    ''' listing paths in LoadLv.
    ''' </summary>
    Private Sub frmRestore_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lv1.Items.Clear()
        tv1.Nodes.Clear()
        lv1.FullRowSelect = True
        lv1.MultiSelect = True
        lv1.View = View.Details
        tv1.PathSeparator = "/"

        tv1.Nodes.Add("backup").Tag = "root_node"
        Me.Text = ".: ripristino " & Job.Descrizione & " :."
        chkByFile.Checked = True
        SetupInterfaccia()
    End Sub

    ''' <summary>
    ''' Acts only in SaggioMode, and runs the same handler as the menu's real restore command.
    ''' </summary>
    Public Sub StartRestore()
        If _SaggioMode Then
            EseguiIlRispristinoToolStripMenuItem.PerformClick()
        End If
    End Sub


    Private Sub chkByFile_Click(sender As Object, e As EventArgs) Handles chkByFile.Click
        SetupInterfaccia()
    End Sub

    ''' <summary>
    ''' Restoring to the origin disables the destination picker; by-file mode uses the text mask and
    ''' disables the tree and list selection.
    ''' </summary>
    Private Sub SetupInterfaccia()
        lblScegliDir.Enabled = Not chkOrigine.Checked
        txtDirDest.Enabled = Not chkOrigine.Checked

        splListe.Enabled = Not chkByFile.Checked
        txtMask.Enabled = chkByFile.Checked
    End Sub

#Region "Ripristino"

    ''' <summary>
    ''' Builds the listing command (second argument True, no extra parameters) and runs it in the
    ''' background; an empty command stops here, with a message box or, in SaggioMode, by closing
    ''' the form.
    ''' </summary>
    Private Sub RunDownloadFilesAsync()
        Dim comando_rsync As String

        comando_rsync = Job.ParentCmd.getRestoreParteComune(Job, True, "", "")

        If comando_rsync.Length < 1 Then
            _lastMsg = "Errore: impossibile determinare il comando da eseguire, verificare il setup"
            If _SaggioMode = False Then
                MsgBox(_lastMsg)
            Else
                Me.Close()
            End If
            Exit Sub
        End If

        tmpItemCount = 0
        ' DoWork reads jobRunning to pick its branch, so it is set before the worker starts.
        jobRunning = JobKind.DownloadLista
        StartLongJob()
        bgRun.RunWorkerAsync(comando_rsync)
    End Sub

    ''' <summary>
    ''' Every job kind runs the argument through EsegueRsync and returns its Boolean; Inattivo
    ''' leaves e.Result unset.
    ''' </summary>
    Private Sub bgRun_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgRun.DoWork
        'Esecuzione messa in background
        Dim commandString As String
        Select Case jobRunning
            Case JobKind.DownloadLista
                commandString = CvType.SafeString(e.Argument, "")
                e.Result = EsegueRsync(commandString)
            Case JobKind.RestoreData
                commandString = CvType.SafeString(e.Argument, "")
                e.Result = EsegueRsync(commandString)

            Case JobKind.Simulazione
                commandString = CvType.SafeString(e.Argument, "")
                e.Result = EsegueRsync(commandString)

            Case Else

        End Select

    End Sub
    ''' <summary>
    ''' The number of output lines is unknown, so the bar cycles as an activity indicator: with
    ''' Maximum 100 and Step 1, the hundredth tick wraps it back to 0.
    ''' </summary>
    Private Sub bgRun_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles bgRun.ProgressChanged
        pb1.PerformStep()
        If pb1.Value = pb1.Maximum Then
            pb1.Value = pb1.Minimum
        End If
        Application.DoEvents()
    End Sub
    Private Sub bgRun_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgRun.RunWorkerCompleted
        'Fine dell'esecuzione
        Select Case jobRunning
            Case JobKind.DownloadLista
                ' A failed listing leaves the tree not downloaded, so the next selection of the
                ' root asks for it again.
                If e.Result Then LoadItems()
                EndLongJob()
            Case JobKind.Simulazione
                EndLongJob()
                If e.Result Then
                    _lastMsg = "Il comando di ripristino risulta eseguibile!"
                    If _SaggioMode = False Then
                        MsgBox(_lastMsg, vbInformation, "FINE LAVORO")
                    End If
                Else
                    _lastMsg = "Il comando di ripristino NON risulta eseguibile!"
                    If _SaggioMode = False Then
                        MsgBox(_lastMsg, vbCritical, "FINE LAVORO")
                    End If
                End If

            Case JobKind.RestoreData
                EndLongJob()
                If e.Result Then
                    _lastMsg = "Comando di ripristino eseguito con successo!"
                    If _SaggioMode = False Then
                        MsgBox(_lastMsg, vbInformation, "FINE LAVORO")
                    End If
                Else
                    _lastMsg = "Comando di ripristino NON risulta eseguibile!"
                    If _SaggioMode = False Then
                        MsgBox(_lastMsg, vbCritical, "FINE LAVORO")
                    End If
                End If

            Case Else

        End Select
        ' In SaggioMode the form closes after any job, and the caller reads LastMsg for the
        ' outcome.
        If _SaggioMode = True Then
            Me.Close()
        End If
    End Sub


    ''' <summary>
    ''' Undoes StartLongJob and resets jobRunning, so another command can be launched from the menu.
    ''' </summary>
    Private Sub EndLongJob()
        ComandiToolStripMenuItem.Enabled = True
        jobRunning = JobKind.Inattivo
        Cursor = Cursors.Default
        pb1.Value = pb1.Minimum
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Disabling the Comandi menu prevents a second RunWorkerAsync while bgRun is busy.
    ''' </summary>
    Private Sub StartLongJob()
        pb1.Step = 1
        pb1.Maximum = 100
        pb1.Minimum = 0
        pb1.Value = 0
        Cursor = Cursors.WaitCursor
        ComandiToolStripMenuItem.Enabled = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs the listing command synchronously on the calling thread and leaves its output in
    ''' LastResponseInfo without building the tree.
    ''' </summary>
    Private Sub DownLoadElencoFiles()
        Dim comando_rsync As String

        comando_rsync = Job.ParentCmd.getRestoreParteComune(Job, True, "", "")

        If comando_rsync.Length < 1 Then
            _lastMsg = "Errore: impossibile determinare il comando da eseguire, verificare il setup"
            If _SaggioMode = False Then
                MsgBox(_lastMsg)
            Else
                Me.Close()
            End If
            Exit Sub
        End If

        tmpItemCount = 0
        If Not EsegueRsync(comando_rsync) Then
            _lastMsg = "Errore: impossibile determinare il comando da eseguire, verificare il setup"
            If _SaggioMode = False Then
                MsgBox(_lastMsg)
            Else
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits on LF only; LoadTv trims any leftover CR from each line. RigheLog is kept for later
    ''' LoadLv calls.
    ''' </summary>
    Private Sub LoadItems()
        Application.DoEvents()
        RigheLog = LastResponseInfo.Split(ControlChars.Lf)
        tmpItemCount = RigheLog.Count()
        LastResponseInfo = ""


        Application.DoEvents()
        tv1.SuspendLayout()
        LoadTv(tv1.Nodes(0), 0)
        tv1.ResumeLayout()

        TreeDownLoaded = True
        Application.DoEvents()
        tvnSelected = Nothing

    End Sub
    ''' <summary>
    ''' Builds directory nodes recursively from the "drw" lines of RigheLog, starting at fromIdx. At
    ''' depth livello it reads path component strTmp(livello). When that component differs from the
    ''' previous one, it adds a child and recurses one level deeper from the next line. It returns
    ''' the index of the last line that belongs to this level. For example, with lines "a", "a/b"
    ''' and "c", it creates a (Tag "0;1;") holding b (Tag "1;1;"), and then c under the root.
    ''' </summary>
    Private Function LoadTv(NodoPadre As TreeNode, Optional livello As Integer = 0, Optional fromIdx As Integer = 0) As Integer
        'Carica le directory dal rispristino

        Dim i As Integer
        Dim objTmp As String
        Dim strTmp() As String
        Dim nodoNew As TreeNode
        Dim objAppo As String = "."
        Dim pbLocal As ProgressBar

        pbLocal = pb1
        pbLocal.Value = pbLocal.Minimum

        pbLocal.Maximum = RigheLog.Length

        For i = fromIdx To RigheLog.Length - 1
            pbLocal.PerformStep()
            Application.DoEvents()
            objTmp = RigheLog(i).Trim(" "c, ControlChars.Cr, ControlChars.Lf)
            If objTmp.StartsWith("drw") And objTmp.Length > StartPTH Then
                strTmp = objTmp.Substring(StartPTH).Split("/"c)
                If strTmp.Length > livello Or livello = 0 Then
                    ' Consecutive lines that share the same component at this depth fold into a
                    ' single node.
                    If strTmp(livello) <> objAppo Then
                        objAppo = strTmp(livello).Trim(" "c, ControlChars.Cr, ControlChars.Lf)
                        nodoNew = NodoPadre.Nodes.Add(objAppo)
                        Dim linenum As Integer
                        linenum = i
                        i = LoadTv(nodoNew, livello + 1, i + 1)
                        ' Tag records the node's first line and the index the recursion returned;
                        ' LoadLv scans the lines in that range.
                        nodoNew.Tag = (linenum.ToString & ";" & i.ToString & ";")
                        ' A recursion that ran off the end of RigheLog returns the default 0,
                        ' which is below linenum, so the loop is moved past the node's own line.
                        If i < linenum Then
                            i = linenum + 1
                        End If
                    End If
                Else
                    ' A path shallower than this depth ends the level; returning i - 1 lets the
                    ' caller's Next read this same line again.
                    Return i - 1
                End If
            End If
        Next
        pbLocal.Value = pbLocal.Minimum
    End Function

    ''' <summary>
    ''' Counts as success only when the output contains "bytes/sec", "total size is " and "speedup
    ''' is " past its first character, and objRs reports no rsync error. Exceptions are logged and
    ''' return False. On the async paths this runs on the worker thread.
    ''' </summary>
    Private Function EsegueRsync(comando_rsync As String) As Boolean
        Dim objRs As ProcShell
        Dim MetTrace As String = "EsegueRsyncExternal::" & Job.Modulo
        Try
            objRs = New ProcShell(comando_rsync)
            If g.debug_level > 0 Then
                Log.TraceOut("Esecuzione:" & objRs.Comando & " " & MetTrace, True)
            End If

            ' Each output callback only ticks the progress bar through ReportProgress; the
            ' received text is ignored.
            objRs.TraceOutEvent = New ProcShell.TraceOutput(AddressOf ReceiveString)
            LastResponseInfo = objRs.ExecuteGetString()
            If g.debug_level > 0 Then
                Log.TraceOut(LastResponseInfo, False)
            End If
            If LastResponseInfo.IndexOf("bytes/sec") > 0 And LastResponseInfo.IndexOf("total size is ") > 0 And LastResponseInfo.IndexOf("speedup is ") > 0 And Not objRs.RsyncError Then
                Return True
            Else
                Log.TraceErrOut(objRs.stdErrorResult, False)

                Return False
            End If
        Catch ex As Exception
            Log.Write("Error:" & ex.Message, MetTrace, Log.TipoErrore.Erro)
            Return False
        End Try

    End Function

    Private Sub ReceiveString(strTmp As Object, flgFirstOut As Object)
        bgRun.ReportProgress(1)
    End Sub

    ''' <summary>
    ''' Reads the node's "start;end;" Tag. A node without a range, such as the root tagged
    ''' "root_node", splits into fewer than two parts, so the list stays empty. When the recorded
    ''' end is below a nonzero start, the scan runs to the last line.
    ''' </summary>
    Private Function LoadLv(n As TreeNode) As Integer
        Dim i As Integer
        Dim strTmp As String
        Dim appo As String

        Dim ArrayTag() As String
        Dim s As Integer
        Dim e As Integer
        Dim itmNew As ListViewItem
        lv1.Items.Clear()

        ArrayTag = CvType.SafeString(n.Tag, "").Split(";"c)
        If ArrayTag.Length < 2 Then
            Exit Function
        End If
        s = CvType.SafeInt(ArrayTag(0), 0)
        e = CvType.SafeInt(ArrayTag(1), 0)
        ' This covers Tags written after a recursion hit the end of the listing and returned 0.
        If s > 0 And e < s Then
            e = RigheLog.Length - 1
        End If

        lv1.BeginUpdate()
        lv1.Columns.Clear()
        lv1.Columns.Add(New System.Windows.Forms.ColumnHeader)
        lv1.Columns(0).Text = "Nome file"
        For i = s To e
            ' A line too short to hold a path (such as the trailing summary lines of the listing)
            ' ends the scan.
            If RigheLog(i).Length < StartPTH Then
                'Fine giro
                Exit For
            End If
            ' Adding the "backup/" prefix makes the line comparable with n.FullPath.
            strTmp = "backup/" & RigheLog(i).Substring(StartPTH).Trim()
            If strTmp.StartsWith(n.FullPath) And strTmp.Length > n.FullPath.Length Then
                appo = strTmp
                ' Keeps only direct children. For node "backup/a", the entry "backup/a/x.txt" is
                ' shown as x.txt, while "backup/a/b/y" has a further "/" and is skipped.
                If appo.IndexOf("/", n.FullPath.Length + 1) < 0 Then
                    itmNew = New ListViewItem
                    itmNew.SubItems(0).Text = IO.Path.GetFileName(appo.Replace("/", "\"))
                    ' Tag holds the full "backup/..." path, which ExtractPathPulita later strips
                    ' for the list file.
                    itmNew.Tag = appo
                    itmNew.ImageKey = "docum"
                    lv1.Items.Add(itmNew)
                    itmNew = Nothing
                End If
            End If
        Next
        lv1.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

        lv1.EndUpdate()

    End Function

#End Region


    Private Sub EsciToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EsciToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub tv1_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tv1.AfterSelect
        ' Mouse selections react, and so does the first selection of the root however it comes
        ' (Mono selects it by itself when the tree takes focus, so the user's click on it raises
        ' nothing). While the tree is not downloaded it downloads the listing instead of showing
        ' files; later ones fill the list view from the node's Tag range.
        If e.Action = TreeViewAction.ByMouse Or (Not TreeDownLoaded And e.Node.Parent Is Nothing) Then
            If Not TreeDownLoaded Then
                RunDownloadFilesAsync()
            Else
                tvnSelected = e.Node
                LoadLv(e.Node)
            End If
        End If
    End Sub

    ''' <summary>
    ''' jobRunning is set first because EseguiRipristino may start bgRun, whose handlers branch on
    ''' it.
    ''' </summary>
    Private Sub EseguiUnaSimulazioneToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EseguiUnaSimulazioneToolStripMenuItem.Click
        jobRunning = JobKind.Simulazione
        StartLongJob()
        EseguiRipristino(True)
    End Sub

    Private Sub EseguiIlRispristinoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EseguiIlRispristinoToolStripMenuItem.Click
        'Rispristino vero proprio
        jobRunning = JobKind.RestoreData
        StartLongJob()
        EseguiRipristino(False)

    End Sub

    ''' <summary>
    ''' The caller has already run StartLongJob, so each early exit calls EndLongJob. Returns True
    ''' once the worker has started; the actual result arrives in bgRun_RunWorkerCompleted.
    ''' </summary>
    Private Function EseguiRipristino(demoMode As Boolean) As Boolean
        Dim orgParam As String
        Dim destParam As String
        Dim cmdToRun As String

        If Not TestParametri() Then
            EndLongJob()
            Return False
        End If
        If Not PreparaRipristino() Then
            EndLongJob()
            _lastMsg = "La selezione eseguita non ripristina nulla!"
            If _SaggioMode = False Then
                MsgBox(_lastMsg)
            Else
                Me.Close()
            End If
            Return False
        End If

        ' In a dry run this yields " --files-from=./repo/tmprestore --dry-run "; otherwise the
        ' same without --dry-run.
        orgParam = " --files-from=./repo/" & TEMP_ELENCO & IIf(demoMode, " --dry-run ", " ")
        destParam = ""
        ' An empty destParam is passed when restoring to the origin.
        If Not chkOrigine.Checked And txtDirDest.Text.Length > 0 Then
            destParam = txtDirDest.Text
        End If

        ' With no list file (for example a mask of "*"), the --files-from option is dropped and
        ' only the dry-run flag is kept.
        If IO.File.Exists(IO.Path.Combine(g.LocalRsyncRepo, TEMP_ELENCO)) = False Then
            orgParam = IIf(demoMode, " --dry-run ", "")
        End If

        cmdToRun = Job.ParentCmd.getRestoreParteComune(Job, False, orgParam, destParam)
        Application.DoEvents()

        Log.Write(cmdToRun, "", Log.TipoErrore.Info)
        bgRun.RunWorkerAsync(cmdToRun)

        Return True
    End Function


    ''' <summary>
    ''' Each failure sets _lastMsg and either shows it or closes the form, then returns False.
    ''' </summary>
    Private Function TestParametri() As Boolean

        If Not chkOrigine.Checked Then
            If txtDirDest.Text.Length = 0 Then
                _lastMsg = "Per favore, selezionare una directory di destinazione!"
                If _SaggioMode = False Then
                    MsgBox(_lastMsg, vbCritical, "ATTENZIONE")
                Else
                    Me.Close()
                End If
                Return False
            End If
            ' And binds tighter than Or, so three cases are rejected: a bare drive such as "C:" or
            ' "C:\", text containing ".." at an index above 0, and a lone "\" or "/".
            If txtDirDest.Text.Length <= 3 AndAlso txtDirDest.Text.Length > 1 AndAlso txtDirDest.Text.Substring(1, 1) = ":" Or txtDirDest.Text.IndexOf("..") > 0 Or (txtDirDest.Text = "\" Or txtDirDest.Text = "/") Then
                _lastMsg = "Per favore, selezionare una directory di destinazione diversa da root e senza caratteri speciali."
                If _SaggioMode = False Then
                    MsgBox(_lastMsg, vbCritical, "ATTENZIONE")
                Else
                    Me.Close()
                End If
                Return False
            End If

        End If

        ' In tree/list mode, at least one checked list item or tree node is required.
        If Not chkByFile.Checked And lv1.CheckedItems.Count = 0 And CountCheckedNodesTree(tv1) = 0 Then
            _lastMsg = "Per favore, selezionare cosa ripristinare!"
            If _SaggioMode = False Then
                MsgBox(_lastMsg, vbCritical, "ATTENZIONE")
            Else
                Me.Close()
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Counts only under the first root node; an empty tree gives 0.
    ''' </summary>
    Public Function CountCheckedNodesTree(ByVal tv As TreeView) As Integer
        If tv.Nodes.Count = 0 Then
            Return 0
        Else
            Return CountCheckedNodes(tv.Nodes(0))
        End If
    End Function
    ''' <summary>
    ''' Counts the node itself when checked, plus all checked descendants, by recursion.
    ''' </summary>
    Public Function CountCheckedNodes(ByVal rootNode As TreeNode) As Integer
        Dim Counter As Integer = 0
        If rootNode.Checked = True Then
            Counter = 1
        End If
        For Each childNode As TreeNode In rootNode.Nodes
            Counter += CountCheckedNodes(childNode)
        Next
        Return Counter
    End Function

    ''' <summary>
    ''' Returns False only for an empty mask or an exception. In by-file mode the mask becomes the
    ''' whole list file; in visual mode checked list items are written first and checked directories
    ''' are appended after them.
    ''' </summary>
    Private Function PreparaRipristino() As Boolean
        'Metodo per la preparazione del ripristino.
        'Crea la lista dell'eventuale selezione
        Try

            Dim appoPath As String = IO.Path.Combine(g.LocalRsyncRepo, TEMP_ELENCO)
            Dim orgNome As String
            Dim SB As New Text.StringBuilder

            If chkByFile.Checked Then
                'Ricerca per nome
                orgNome = txtMask.Text.Replace("\", "/")
                If orgNome.Length = 0 Then
                    Return False
                End If

                ' Drive prefixes are removed from the mask, so "C:\dati\x.txt" becomes
                ' "C:/dati/x.txt" and then "dati/x.txt"; the next check strips a bare "C:".
                If orgNome.Length > 3 AndAlso orgNome.Substring(1, 2) = ":/" Then
                    orgNome = orgNome.Substring(3)
                End If
                If orgNome.Length > 2 AndAlso orgNome.Substring(1, 1) = ":" Then
                    orgNome = orgNome.Substring(2)
                End If

                ' A mask of "*" deletes the list file instead of writing it, so EseguiRipristino
                ' builds the command without --files-from.
                If orgNome.Length > 0 And orgNome <> "*" Then
                    IO.File.WriteAllText(appoPath, orgNome)
                Else
                    If IO.File.Exists(appoPath) Then
                        IO.File.Delete(appoPath)
                    End If

                End If
                Return True
            End If

            'Ricerca visiva
            If IO.File.Exists(appoPath) Then
                IO.File.Delete(appoPath)
            End If
            '1) controllo selezione dalla listview
            If lv1.CheckedItems.Count > 0 Then
                For Each i As ListViewItem In lv1.CheckedItems
                    ' One path per CRLF-terminated line, with the "backup/" prefix removed.
                    SB.Append(ExtractPathPulita(i.Tag))
                    SB.Append(ControlChars.CrLf)

                Next

                IO.File.WriteAllText(appoPath, SB.ToString)
            End If
            '2) controllo directory selezionata da treeview
            If tv1.Nodes.Count > 0 Then
                orgNome = GetNodePathsChecked(tv1.Nodes(0))
                If orgNome.Length > 0 Then
                    IO.File.AppendAllText(appoPath, orgNome)
                End If
            End If

            Return True
        Catch ex As Exception
            Log.Write("Errore grave nel ripristino (creazione file)" & ex.Message, "", Log.TipoErrore.Info)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' A checked node contributes its own path ending in "/" and its children are not visited. An
    ''' unchecked node joins its children's results with CRLF and skips the empty ones. For example,
    ''' a checked child "a" gives "backup/a/", which ExtractPathPulita turns into "a/".
    ''' </summary>
    Private Function GetNodePathsChecked(Node As TreeNode) As String
        Dim SubNode As TreeNode
        If Node.Checked Then
            Return ExtractPathPulita(Node.FullPath & IIf(Node.FullPath.EndsWith("/"), "", "/"))
        Else
            Dim SB As New Text.StringBuilder
            For Each SubNode In Node.Nodes
                Dim initLen As Integer = SB.Length
                SB.Append(GetNodePathsChecked(SubNode))
                If initLen < SB.Length Then
                    SB.Append(ControlChars.CrLf)
                End If
            Next
            Return SB.ToString
        End If
    End Function

    ''' <summary>
    ''' Strips a leading "backup/" (compared case-insensitively) and turns backslashes into "/".
    ''' "backup/a/x.txt" gives "a/x.txt". "backup/" itself, or anything shorter, gives "", so a
    ''' checked root writes nothing.
    ''' </summary>
    Private Function ExtractPathPulita(PathEx As String) As String
        Dim RootPath As String = "backup/"
        If RootPath = PathEx Or RootPath.Length > PathEx.Length Then
            Return ""
        End If
        If PathEx.ToLower.StartsWith(RootPath) Then
            Return PathEx.Substring(RootPath.Length).Replace("\", "/")
        Else
            Return PathEx.Replace("\", "/")
        End If
    End Function


End Class
