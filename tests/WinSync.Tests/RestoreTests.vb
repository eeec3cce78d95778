Imports System.IO
Imports System.Reflection

' W7: frmRestore in this process on jobs read by a clsCommPrc from the stand-in server, its rsync
' commands run through cmd.exe and rsync\rsync.exe of stubs/ against a real rsync daemon. The test
' host's folder gets the program's config, rsync\rsync.exe and the daemon's password file.
Public Class RestoreTests
    Implements IDisposable

    Private ReadOnly Env As New TestEnv()
    Private ReadOnly Prima As New HashSet(Of String)(Directory.GetFileSystemEntries(Application.StartupPath, "*", SearchOption.AllDirectories))
    Private ReadOnly Percorsi As String = Environment.GetEnvironmentVariable("PATH")

    ' Removes from the test host's folder whatever the test added there.
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Directory.GetFiles(Application.StartupPath, "*", SearchOption.AllDirectories).Except(Prima)
            File.Delete(f)
        Next
        For Each d In Directory.GetDirectories(Application.StartupPath, "*", SearchOption.AllDirectories).Except(Prima).Reverse
            Directory.Delete(d)
        Next
        Env.Dispose()
        Environment.SetEnvironmentVariable("PATH", Percorsi)
        Environment.SetEnvironmentVariable("RSYNC_PORT", Nothing)
    End Sub

    ' The backups as JobSyncTests shows the backup jobs leave them: a local one (kind 1) under
    ' <local backup root>/bkpLocale/<path>, a remote on-line one (kind 5) in the daemon's module
    ' under <contract>/<path>; then the jobs as WinSync reads them from the server (its g reads
    ' WinSync.config in the test host's folder, read afresh here).
    Private Function Lavori() As List(Of WinSync.JobSync)
        Directory.CreateDirectory(TestEnv.HostPath("rsync/repo"))
        Directory.CreateDirectory(TestEnv.HostPath("logs"))
        File.Copy(TestEnv.Root & "/stubs/rsync/rsync.exe", TestEnv.HostPath("rsync/rsync.exe"), True)
        Dim srv As String = Path.Combine(Env.Folder, "srv")
        Env.StartRsyncd("u1", "pw", "bk=" & srv)
        File.Copy(Path.Combine(Env.Prg, "rsync", "repo", "u1.pwd"), TestEnv.HostPath("rsync/repo/u1.pwd"), True)
        TestEnv.Run("chmod", "600 """ & TestEnv.HostPath("rsync/repo/u1.pwd") & """")
        Environment.SetEnvironmentVariable("PATH", Percorsi & ":" & TestEnv.Root & "/stubs")
        Environment.SetEnvironmentVariable("RSYNC_PORT", Env.RsyncPort)
        For Each copia In {Env.Folder & "/local/bkpLocale" & Env.Folder & "/d1", srv & "/u1" & Env.Folder & "/d5"}
            TestEnv.WriteFiles(copia, "f.txt", "sub/g.txt", "sub/deep/x/h.txt")
        Next
        Env.StartServer("contratto=u1" & vbLf & "pc=1;pc1" & vbLf & "config=201:1;127.0.0.1;bk;" & Env.Folder & "/local;1;1" & vbLf &
                        "path=1;" & Env.Folder & "/d1;1;5;1;0 0 1 1 *;0" & vbLf & "path=5;" & Env.Folder & "/d5;5;5;1;0 0 1 1 *;0" & vbLf)
        TestEnv.WriteConfigFile(TestEnv.HostPath("WinSync.config"), "http_handle", Env.Handle, "idcontratto", "u1", "idpc", "1", "retry_timeout", "0", "max_numTrials", "2")
        WinSync.g.OptSet = New WinSync.clsIni()
        Return New WinSync.clsCommPrc("u1", 1).Jobs
    End Function



    Private Shared Function Ctl(f As Form, nome As String) As Object
        Return f.Controls.Find(nome, True)(0)
    End Function

    ' What a mouse click does: on a control (protected OnClick), or down and up on a tree node.
    Private Shared Sub Clic(c As Control, Optional n As TreeNode = Nothing)
        If n Is Nothing Then
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
            Return
        End If
        Dim ev As New MouseEventArgs(MouseButtons.Left, 1, n.Bounds.X + 2, n.Bounds.Y + n.Bounds.Height \ 2, 0)
        For Each m In {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(m, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {ev})
        Next
    End Sub

    ' Runs a menu command and waits for its end, closing the message box that reports it.
    Private Shared Function Comando(f As WinSync.frmRestore, voce As String) As String
        Dim menu As ToolStripItem = CType(Ctl(f, "MenuStrip1"), MenuStrip).Items(0)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each m In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot f).ToList
                                   m.Close()
                               Next
                           End Sub
        t.Start()
        If voce.Length > 0 Then CType(menu, ToolStripMenuItem).DropDownItems(voce).PerformClick()
        Dim fine As Date = Date.Now.AddSeconds(60)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop Until (f.IsDisposed OrElse menu.Enabled) Or Date.Now > fine
        t.Stop()
        Return f.LastMsg
    End Function

    ' The program's forms run with Windows Forms' context: bgRun reports back on the form's thread.
    <Fact>
    Public Sub ListsPicksSimulatesAndRestoresElsewhereAndInPlace()
        Dim jobs = Lavori()
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        Dim altro As String = Path.Combine(Env.Folder, "altro")
        ' Remote on-line backup: the first selection of the tree's root lists it, not only by mouse
        ' (Mono selects the root by itself when the tree takes focus); the whole backup simulated,
        ' then a file of the list and a folder of the tree restored, to another folder.
        Dim f As New WinSync.frmRestore With {.JobUsed = jobs.Find(Function(j) j.IDaggio = 5)}
        f.Show()
        Clic(Ctl(f, "chkByFile"))
        Dim tv As TreeView = Ctl(f, "tv1")
        tv.SelectedNode = tv.Nodes(0)
        Comando(f, "")
        Dim nSub As TreeNode = tv.Nodes(0).Nodes(0)
        Assert.Equal({"sub", "deep", "x"}, {nSub.Text, nSub.Nodes(0).Text, nSub.Nodes(0).Nodes(0).Text})
        tv.Nodes(0).Expand()
        Clic(tv, nSub)
        Dim lv As ListView = Ctl(f, "lv1")
        Assert.Equal({"g.txt", "deep"}, lv.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray)
        CType(Ctl(f, "txtDirDest"), TextBox).Text = altro
        tv.Nodes(0).Checked = True
        Assert.Equal("Il comando di ripristino risulta eseguibile!", Comando(f, "EseguiUnaSimulazioneToolStripMenuItem"))
        Assert.False(Directory.Exists(altro))
        tv.Nodes(0).Checked = False
        lv.Items(0).Checked = True
        nSub.Nodes(0).Checked = True
        Assert.Equal("Comando di ripristino eseguito con successo!", Comando(f, "EseguiIlRispristinoToolStripMenuItem"))
        Assert.Equal("sub/deep/x/h.txt", File.ReadAllText(Path.Combine(altro, "sub", "deep", "x", "h.txt")))
        Assert.True(File.Exists(Path.Combine(altro, "sub", "g.txt")))
        Assert.False(File.Exists(Path.Combine(altro, "f.txt")))
        f.Close()
        ' Local backup: a file by name, unattended, back to its original place beside a newer file.
        Dim d1 As String = Directory.CreateDirectory(Path.Combine(Env.Folder, "d1")).FullName
        TestEnv.WriteFiles(d1, "mio.txt")
        File.WriteAllText(Path.Combine(d1, "f.txt"), "rovinato")
        f = New WinSync.frmRestore With {.JobUsed = jobs.Find(Function(j) j.IDaggio = 1), .SaggioMode = True}
        f.Show()
        CType(Ctl(f, "txtMask"), TextBox).Text = "f.txt"
        Clic(Ctl(f, "chkOrigine"))
        Assert.Equal("Comando di ripristino eseguito con successo!", Comando(f, "EseguiIlRispristinoToolStripMenuItem"))
        Assert.Equal("f.txt", File.ReadAllText(Path.Combine(d1, "f.txt")))
        Assert.Equal({"f.txt", "mio.txt"}, Directory.GetFileSystemEntries(d1).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x))
    End Sub

    ' A root folder is refused as destination before anything runs.
    <Fact>
    Public Sub RefusesARootDestination()
        Dim f As New WinSync.frmRestore With {.JobUsed = New WinSync.JobSync("200:1;9;d;;;0;2;0;m;;0;0;0;;/d;;;0", Nothing), .SaggioMode = True}
        f.Show()
        CType(Ctl(f, "txtMask"), TextBox).Text = "f.txt"
        CType(Ctl(f, "txtDirDest"), TextBox).Text = "/"
        Assert.Equal("Per favore, selezionare una directory di destinazione diversa da root e senza caratteri speciali.", Comando(f, "EseguiIlRispristinoToolStripMenuItem"))
        Assert.True(f.IsDisposed)
    End Sub
End Class
