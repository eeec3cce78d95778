Imports System.IO
Imports System.Threading

' W15, W13, W10, W11 of JOBS.md.
Public Class MiscJobsTests
    ''' <summary>
    ''' Returns the octal permission bits that stat prints for f, trimmed, so a key with owner-only
    ''' access reads as "700".
    ''' </summary>
    Private Shared Function Modo(f As String) As String
        Return TestEnv.Run("stat", "-c %a " & f).Trim()
    End Function

    ' W15: a server version other than 1.0.1.11 makes WinSync download winsyncfull.zip into tmp, start
    ' aggws.exe and end; aggws unpacks the zip over the program folder.
    <Fact>
    Public Sub SelfUpdatesWhenTheServerVersionDiffers()
        Using env As New TestEnv()
            Dim nuovo As String = Path.Combine(env.Folder, "nuovo.txt")
            File.WriteAllText(nuovo, "nuovo")
            ' The archive holds just nuovo.txt, so that file appearing in the program folder shows
            ' the zip was unpacked there.
            TestEnv.Run("7za", "a """ & env.Folder & "/w.zip"" """ & nuovo & """")
            env.StartServer("contratto=u1" & vbLf & "pc=1;pc1" & vbLf & "version=1.0.2.0" & vbLf & "zip=" & env.Folder & "/w.zip" & vbLf)
            env.WriteConfig("idcontratto", "u1", "idpc", "1", "ssh_ok", "10")
            ' WinSync must exit on its own within 60 s, since it ends once aggws.exe is started.
            Assert.True(env.StartWinSync().WaitForExit(60000))
            Assert.True(env.WaitSts("80"))
            ' The download is kept under tmp as winsync.zip.
            Assert.True(File.Exists(Path.Combine(env.Prg, "tmp", "winsync.zip")))
            ' Polled for up to 20 s, because the unpacking is done by aggws after WinSync has
            ' exited.
            Assert.True(SpinWait.SpinUntil(Function() File.Exists(Path.Combine(env.Prg, "nuovo.txt")), 20000))
        End Using
    End Sub

    ' W13: the job status window lists the running clsCommPrc's jobs and shows their new state at
    ' its next 5 s refresh.
    <Fact>
    Public Sub JobStatusWindowFollowsTheJobs()
        ' The in-process classes read WinSync.config from the test host's folder; the closing
        ' InHost call with the name alone comes after the environment is disposed.
        Dim cfg As String = TestEnv.InHost("WinSync.config", "")
        Using env As New TestEnv()
            ' The CronTab 0 0 1 1 * is due only at midnight on January 1, so the job stays
            ' NonInEsecuzione unless it is forced.
            env.StartServer("contratto=u1" & vbLf & "pc=1;pc1" & vbLf & "job=200:1;11;Agg;1.2;1.2;0;200;100;modA;0 0 1 1 *;0;0;0;;;;;0" & vbLf)
            ' http_handle points the in-process client at this environment's server.
            TestEnv.WriteConfigFile(cfg, "http_handle", env.Handle, "idcontratto", "u1", "idpc", "1")
            ' Replaced after the file is written and before clsCommPrc is built.
            WinSync.g.OptSet = New WinSync.clsIni()
            Dim cm As New WinSync.clsCommPrc("u1", 1)
            Dim f As New WinSync.frmViewJob
            f.StartViewJob(cm)
            f.Show()
            Dim lista As ListView = f.Controls("lstJob")
            ' The columns shown are the job number, its name, its state and "0".
            Assert.Equal({"1", "Agg", "NonInEsecuzione", "0"}, lista.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
            ' The job object is changed directly; the window only picks this up on its next
            ' refresh.
            cm.Jobs(0).UpToDate = WinSync.JobSync.updAggExe.ForzaEsecuzione
            Assert.True(SpinWait.SpinUntil(Function()
                                               ' DoEvents pumps messages so the form's refresh
                                               ' timer can tick; 8 s is longer than the 5 s
                                               ' refresh.
                                               Application.DoEvents()
                                               Return lista.Items(0).SubItems(2).Text = "ForzaEsecuzione"
                                           End Function, 8000))
            f.Close()
        End Using
        TestEnv.InHost("WinSync.config")
    End Sub

    ' W14: "Nascondi questa finestra" leaves only the tray icon, and the icon's menu brings the window
    ' back (Mono applies no WindowState to frmSync, a tool window).
    <Fact>
    Public Sub HidesToTheTrayAndComesBack()
        TestEnv.WriteConfigFile(TestEnv.InHost("WinSync.config", ""), "idcontratto", "u1", "idpc", "1", "ssh_ok", "10")
        WinSync.g.OptSet = New WinSync.clsIni()
        Dim f As New WinSync.frmSync
        Try
            f.Show()
            ' NotifyIcon1 is not public, so it is read through reflection.
            Dim icona As NotifyIcon = GetType(WinSync.frmSync).GetProperty("NotifyIcon1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
            CType(f.MainMenuStrip.Items(0), ToolStripMenuItem).DropDownItems("NascondiQuestaFinestraToolStripMenuItem").PerformClick()
            ' Hiding leaves the form invisible and the tray icon visible.
            Assert.Equal({False, True}, {f.Visible, icona.Visible})
            ' The icon's Ripristina entry reverses both.
            icona.ContextMenuStrip.Items("RipristinaToolStripMenuItem").PerformClick()
            Assert.Equal({True, False}, {f.Visible, icona.Visible})
        Finally
            ' Done in Finally so the form and its tray icon go away even when an assertion fails.
            f.Dispose()
            TestEnv.InHost("WinSync.config")
        End Try
    End Sub

    ' W10: frmInstallKey resolves the server, and with the key file chosen installs it into the
    ' rsync repo and ~/.ssh/id_rsa (mode 700 through cmd.exe's chmod), shows its message and closes.
    ' W11: RefreshKeyAccess (VerificaChiavePubblica) makes the contract's key 700 again.
    <Fact>
    Public Sub InstallsAndChecksTheKey()
        Dim percorsi As String = Environment.GetEnvironmentVariable("PATH")
        Dim casa As String = Environment.GetEnvironmentVariable("HOME")
        Dim etc As String = Path.Combine(Application.StartupPath, "etc")
        ' Records whether etc already existed, so cleanup removes it only if this test created it.
        Dim tieni As Boolean = Directory.Exists(etc)
        Using env As New TestEnv()
            Try
                TestEnv.WriteConfigFile(TestEnv.InHost("WinSync.config", ""), "idcontratto", "u1", "rsync_path", env.Folder & "/rsync/rsync.exe")
                WinSync.g.OptSet = New WinSync.clsIni()
                ' The stubs come last on PATH, so real tools are found first and the stubs supply
                ' only what is missing.
                Environment.SetEnvironmentVariable("PATH", percorsi & ":" & TestEnv.Root & "/stubs")
                ' HOME is set to the test folder, so ~/.ssh/id_rsa is written there.
                Environment.SetEnvironmentVariable("HOME", env.Folder)
                Dim chiave As String = Path.Combine(env.Folder, "u1")
                File.WriteAllText(chiave, "chiave")
                Directory.CreateDirectory(Path.Combine(env.Folder, "rsync", "repo"))
                Dim f As New WinSync.frmInstallKey With {.RsyncRoot = Path.Combine(env.Folder, "rsync"), .RsyncServerUrl = "127.0.0.1"}
                f.Show()
                ' Setting the label directly takes the place of choosing the key file.
                f.Controls.Find("lblPathKey", True)(0).Text = chiave
                CType(f.Controls.Find("btnLookupDns", True)(0), Button).PerformClick()
                Dim messaggio As String = ""
                ' Every 200 ms, each open form other than f is closed and its title kept. This
                ' dismisses the message box that btnInstall shows while it waits modally.
                Dim t As New Windows.Forms.Timer With {.Interval = 200}
                AddHandler t.Tick, Sub()
                                       For Each m In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot f).ToList
                                           messaggio = m.Text
                                           m.Close()
                                       Next
                                   End Sub
                t.Start()
                ' PerformClick returns only after the install ends and its message is dismissed.
                CType(f.Controls.Find("btnInstall", True)(0), Button).PerformClick()
                t.Stop()
                Assert.Equal("FINE LAVORO", messaggio)
                Assert.False(f.Visible)
                Dim installata As String = Path.Combine(env.Folder, "rsync", "repo", "u1")
                Assert.Equal("chiave", File.ReadAllText(installata))
                Assert.Equal("700", Modo(installata))
                Assert.Equal("700", Modo(Path.Combine(env.Folder, ".ssh", "id_rsa")))

                ' The mode is loosened to 644 so RefreshKeyAccess has something to restore.
                TestEnv.Run("chmod", "644 " & installata)
                Assert.True(New WinSync.InstKeys().RefreshKeyAccess())
                Assert.Equal("700", Modo(installata))
            Finally
                Environment.SetEnvironmentVariable("PATH", percorsi)
                Environment.SetEnvironmentVariable("HOME", casa)
                ' etc is deleted only if it did not exist before the test.
                If Not tieni AndAlso Directory.Exists(etc) Then Directory.Delete(etc, True)
                TestEnv.InHost("WinSync.config")
            End Try
        End Using
    End Sub
End Class
