Imports System.IO

Public Class JobSyncTests
    ' W3-W5 through WinSync started in saggio mode against the stand-in server and a real rsync
    ' daemon (modules repo, bk, up). Updates run by their CronTab ("* * * * *"), backups are forced
    ' with saggio command 4, the upload with 11; the end of each run is JobThreadEnd's status line.
    ' WinSync.config holds what frmSetup writes (and the saggio settings of TestEnv.WriteConfig), and a
    ' ZipPassword; the server sets a bandwidth limit and an rsync option for every job.
    Private Function Avvia(env As TestEnv, modulo As String, ParamArray righe() As String) As String
        Dim srv As String = Path.Combine(env.Folder, "srv")
        env.StartRsyncd("u1", "pw", "repo=" & srv & "/repo", modulo & "=" & srv & "/bk", "up=" & srv & "/up")
        Dim cfg() As String = {"contratto=u1", "pc=1;pc1", "config=201:1;127.0.0.1;bk;" & env.Folder & "/local;1;1",
            "config=201:2;127.0.0.1;repo;" & env.Folder & "/localrepo;1;1", "config=201:3;1",
            "config=201:4;127.0.0.1;up;1;1", "config=202:0;3;;--timeout=60;;10;10000;127.0.0.1"}
        env.StartServer(String.Join(vbLf, cfg.Concat(righe)) & vbLf)
        env.WriteConfig("rsync_path", "$p/rsync/rsync.exe", "idcontratto", "u1", "debug_level", "0", "idpc", "1", "ssh_ok", "10", "ZipPassword", "due parole")
        env.StartWinSync()
        Assert.True(env.WaitSts("11"))
        Return srv
    End Function

    ' Saggio command 7 logs in again and reads the jobs afresh, so those due this minute run again. While
    ' a job runs (one may start by itself at the turn of a minute) it answers "0" and does nothing: sent again.
    Private Shared Sub Rilancia(env As TestEnv, sts As String)
        Assert.True(TestEnv.WaitFor(Function()
                                        File.Delete(Path.Combine(env.Prg, "WinSync.sts"))
                                        Return Not env.Saggio(7).Contains("0")
                                    End Function))
        Assert.True(env.WaitSts(sts))
    End Sub

    ' The on-line backup 105 forced twice: between the runs a copy is removed by hand from the
    ' destination and a file is changed; returns once both runs reported 0.
    Private Shared Sub DueGiri(env As TestEnv, rimossa As String, cambiato As String)
        env.Saggio(4, "105")
        Assert.True(env.WaitSts("102$105$0"))
        File.Delete(rimossa)
        File.WriteAllText(cambiato, "nuovo")
        Threading.Thread.Sleep(1000)
        env.Saggio(4, "105")
        Assert.True(TestEnv.WaitFor(Function() Server(env).Split(vbLf).Count(Function(l) l.StartsWith("report=5;105;0;")) = 2))
    End Sub

    Private Shared Function Pacchetto(env As TestEnv) As String()
        Dim ds As New DataSet
        ds.ReadXml(Path.Combine(env.Prg, "dati", "pack100"))
        Return {"vatt", "aguid", "flagupd"}.Select(Function(k) ds.Tables(0).Rows(0)(k).ToString).ToArray
    End Function


    Private Shared Function Server(env As TestEnv) As String
        Return File.ReadAllText(env.ServerFile)
    End Function

    <Fact>
    Public Sub UpdateDownloadsTheModuleAndLeavesThePackageForItsPlugin()
        Using env As New TestEnv()
            TestEnv.WriteFiles(Path.Combine(env.Folder, "srv", "repo", "modA"), "a.txt", "sub/b.txt")
            Avvia(env, "bk", "job=200:1;11;Agg;1.2;1.2;0;200;100;modA;* * * * *;0;0;0;;;;;0")
            Assert.True(env.WaitSts("202$11$1.2$0$0"))
            Assert.True(File.Exists(Path.Combine(env.Folder, "localrepo", "modA", "sub", "b.txt")))
            Assert.Equal({"1.2", "11", "1"}, Pacchetto(env))
            Assert.Contains("report=200;11;0;", Server(env))
            Assert.Matches("out\.200\.11=.*sub/b\.txt", Server(env))
            ' Applied by the plug-in (flagupd 2): the same update again keeps the mark, another clears it.
            Dim pack As String = Path.Combine(env.Prg, "dati", "pack100")
            File.WriteAllText(pack, File.ReadAllText(pack).Replace("<flagupd>1<", "<flagupd>2<"))
            Rilancia(env, "202$11$1.2$0$0")
            Assert.Equal({"1.2", "11", "2"}, Pacchetto(env))
            File.WriteAllText(env.ServerFile, Server(env).Replace(";1.2;1.2;", ";1.3;1.3;"))
            Rilancia(env, "202$11$1.3$0$0")
            Assert.Equal({"1.3", "11", "1"}, Pacchetto(env))
        End Using
    End Sub

    ' The resources: downloaded (dw), or copied from the local special repository (fs), again at every run.
    ' A step without reseller and customer.
    <Fact>
    Public Sub UpdateRunsItsCustomStepsWithTheirResources()
        Using env As New TestEnv()
            TestEnv.WriteFiles(Path.Combine(env.Folder, "srv", "repo", "modA"), "sub/b.txt", "sub/b2.txt")
            File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(env.Prg, "repo")).FullName, "escl"), "b.txt")
            Avvia(env, "bk", "job=200:1;11;Agg;1.2;1.2;0;200;100;modA;* * * * *;0;0;0;;;;;0",
                  "steps.11=203:0;1;1;-avzi --exclude-from={dw:excl} ;sub;dsub;0;0;1;5;0;0",
                  "steps.11=203:0;1;2;{testfile:manca} -avzi;;salta;0;0;2;6;0;0",
                  "steps.11=203:0;1;3;-avzi --exclude-from={fs:escl} ;sub;fsub;0;0;3;7;;",
                  "resource.11.1.5.excl=b2.txt")
            Assert.True(env.WaitSts("202$11$1.2$0$0"))
            Dim dst As String = Path.Combine(env.Folder, "localrepo", "modA")
            Assert.True(File.Exists(Path.Combine(dst, "dsub", "b.txt")))
            Assert.False(File.Exists(Path.Combine(dst, "dsub", "b2.txt")))
            Assert.False(Directory.Exists(Path.Combine(dst, "salta")))
            Assert.Equal({"b2.txt"}, Directory.GetFiles(Path.Combine(dst, "fsub")).Select(Function(f) Path.GetFileName(f)))
            Assert.Equal({"#100;start;", "1;1;0;", "3;3;0;"}, File.ReadAllLines(Path.Combine(env.Prg, "100x.pax")))
            Rilancia(env, "202$11$1.2$0$0")
        End Using
    End Sub

    <Fact>
    Public Sub LocalBackupCopiesThePathIntoTheLocalBackupRoot()
        Using env As New TestEnv()
            Dim dati As String = TestEnv.WriteFiles(Path.Combine(env.Folder, "dati"), "f.txt", "sub/g.txt", "tmp/x.txt")
            Avvia(env, "bk", "path=101;" & dati & ";1;5;1;0 0 1 1 *;0", "list.e.101=" & dati & "/tmp")
            env.Saggio(4, "101")
            Assert.True(env.WaitSts("102$101$0"))
            Dim copia As String = Path.Combine(env.Folder, "local", "bkpLocale") & dati
            Assert.True(File.Exists(Path.Combine(copia, "sub", "g.txt")))
            Assert.False(Directory.Exists(Path.Combine(copia, "tmp")))
            Assert.Contains("report=1;101;0;", Server(env))
        End Using
    End Sub

    <Fact>
    Public Sub RemoteBackupsSendThePathAndItsZipArchives()
        Using env As New TestEnv()
            Dim d2 As String = TestEnv.WriteFiles(Path.Combine(env.Folder, "d2"), "f.txt", "sub/g.txt")
            Dim d3 As String = TestEnv.WriteFiles(Path.Combine(env.Folder, "d3"), "f.txt", "sub/g.txt")
            Dim srv As String = Avvia(env, "bk", "path=102;" & d2 & ";2;5;1;0 0 1 1 *;0", "path=103;" & d3 & ";3;5;1;0 0 1 1 *;0")
            env.Saggio(4, "102")
            Assert.True(env.WaitSts("102$102$0"))
            env.Saggio(4, "103")
            Assert.True(env.WaitSts("102$103$0"))
            Assert.True(File.Exists(srv & "/bk/u1" & d2 & "/sub/g.txt"))
            ' The archives encrypted with the ZipPassword, as openssl enc -d reads them back.
            Assert.True(File.Exists(srv & "/bk/u1" & d3 & "/sub/sub.7z.enc"))
            TestEnv.Run("openssl", "enc -d -a -aes128 -nosalt -pass ""pass:due parole"" -in """ & srv & "/bk/u1" & d3 & "/d3.7z.enc"" -out """ & env.Folder & "/d3.7z""")
            Assert.Contains("f.txt", TestEnv.Run("7za", "l """ & env.Folder & "/d3.7z"""))
        End Using
    End Sub

    ' The first on-line run sends everything; the next only what changed meanwhile: a file removed
    ' from the remote copy by hand stays missing, the changed one arrives.
    <Fact>
    Public Sub OnLineBackupSendsOnlyTheFilesChangedSinceTheLastRun()
        Using env As New TestEnv()
            Dim d5 As String = TestEnv.WriteFiles(Path.Combine(env.Folder, "d5"), "f.txt", "sub/g.txt")
            Dim copia As String = Avvia(env, "bk", "path=105;" & d5 & ";5;5;1;0 0 1 1 *;0") & "/bk/u1" & d5
            DueGiri(env, copia & "/sub/g.txt", d5 & "/f.txt")
            Assert.Equal("nuovo", File.ReadAllText(copia & "/f.txt"))
            Assert.False(File.Exists(copia & "/sub/g.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub UploadSendsTheServicePathToTheUploadServer()
        Using env As New TestEnv()
            Dim d As String = TestEnv.WriteFiles(Path.Combine(env.Folder, "d"), "f.txt", "sub/g.txt")
            Dim srv As String = Avvia(env, "bk", "job=200:1;301;Up;;;0;300;0;upl/dest;0 0 1 1 *;0;0;0;;" & d & ";;--exclude=sub;0")
            env.Saggio(11, "301")
            Assert.True(env.WaitSts("202$301$$0$0"))
            Assert.True(File.Exists(srv & "/up/upl/dest/f.txt"))
            Assert.False(Directory.Exists(srv & "/up/upl/dest/sub"))
            Assert.Contains("report=300;301;0;", Server(env))
        End Using
    End Sub

    ' The lists as the SetupBackup plug-in writes them, relative to the backup path: a local backup of
    ' the include docs/ without its exclude docs/tmp/; an on-line one of two includes, whose second
    ' run sends only what changed under the second include (a copy removed by hand stays missing).
    <Fact>
    Public Sub BackupsTakeTheirListsRelativeToThePath()
        Using env As New TestEnv()
            Dim d1 As String = TestEnv.WriteFiles(Path.Combine(env.Folder, "d1"), "root.txt", "docs/a.txt", "docs/tmp/x.txt")
            Dim d5 As String = TestEnv.WriteFiles(Path.Combine(env.Folder, "d5"), "root.txt", "a/f.txt", "b/g.txt", "b/h.txt")
            Dim copia As String = Avvia(env, "bk", "path=101;" & d1 & ";1;5;1;0 0 1 1 *;0", "list.i.101=docs/", "list.e.101=docs/tmp/",
                                        "path=105;" & d5 & ";5;5;1;0 0 1 1 *;0", "list.i.105=a/", "list.i.105=b/") & "/bk/u1" & d5
            env.Saggio(4, "101")
            Assert.True(env.WaitSts("102$101$0"))
            Dim locale As String = Path.Combine(env.Folder, "local", "bkpLocale") & d1
            Assert.True(File.Exists(locale & "/docs/a.txt"))
            Assert.False(Directory.Exists(locale & "/docs/tmp"))
            Assert.False(File.Exists(locale & "/root.txt"))
            DueGiri(env, copia & "/b/h.txt", d5 & "/b/g.txt")
            Assert.True(File.Exists(copia & "/a/f.txt"))
            Assert.False(File.Exists(copia & "/root.txt"))
            Assert.Equal("nuovo", File.ReadAllText(copia & "/b/g.txt"))
            Assert.False(File.Exists(copia & "/b/h.txt"))
            Assert.DoesNotContain("(code 23)", Server(env))
        End Using
    End Sub

    ' Jobs due in the same minute each read and write WinSync.config from their own thread.
    <Fact>
    Public Sub JobsStartedTogetherAllDoTheirWork()
        Using env As New TestEnv()
            Dim righe As New List(Of String)
            For i = 1 To 4
                TestEnv.WriteFiles(Path.Combine(env.Folder, "srv", "repo", "m" & i), "a.txt")
                righe.Add("job=200:" & i & ";" & i & ";Agg;1;1;0;200;0;m" & i & ";* * * * *;0;0;0;;;;;0")
                righe.Add("path=" & 10 + i & ";" & TestEnv.WriteFiles(Path.Combine(env.Folder, "d" & i), "f.txt") & ";2;5;1;* * * * *;0")
            Next
            Dim srv As String = Avvia(env, "bk", righe.ToArray)
            Dim esiti = Function() Server(env).Split(vbLf).Where(Function(l) l.StartsWith("report=")).Select(Function(l) l.Split(";"c)(2))
            Assert.True(TestEnv.WaitFor(Function() esiti().Count >= 8))
            Assert.All(esiti(), Sub(e) Assert.Equal("0", e))
            For i = 1 To 4
                Assert.True(File.Exists(Path.Combine(env.Folder, "localrepo", "m" & i, "a.txt")))
                Assert.True(File.Exists(srv & "/bk/u1" & env.Folder & "/d" & i & "/f.txt"))
            Next
            Assert.Equal("1", env.Setting("idpc"))
        End Using
    End Sub

    ' A failed rsync (the backup module does not exist) leaves the job DaRipetere with its exit
    ' code, reported to the server; a 200 line with a bad number is BloccatoErrPar.
    <Fact>
    Public Sub FailedRunIsToRepeatAndBadLineIsBlocked()
        Using env As New TestEnv()
            Dim d As String = TestEnv.WriteFiles(Path.Combine(env.Folder, "d"), "f.txt")
            Avvia(env, "altro", "path=102;" & d & ";2;5;1;0 0 1 1 *;0", "job=200:2;7;Rotto;1;1;x;200;0;m;* * * * *;0;0;0;;;;;0")
            env.Saggio(4, "102")
            Assert.True(env.WaitSts("102$102$5"))
            Assert.Contains("report=2;102;5;", Server(env))
            Dim lavori() As String = env.Saggio(2)
            Assert.Contains(lavori, Function(l) l.Contains("$102$") And l.EndsWith("$DaRipetere$5$0$"))
            Assert.Contains(lavori, Function(l) l.Contains("$BloccatoErrPar$"))
        End Using
    End Sub

    ' W17: block status 3 in the reply to the client info stops the cycle before any job runs.
    <Fact>
    Public Sub BlockStatusStopsTheJobs()
        Using env As New TestEnv()
            TestEnv.WriteFiles(Path.Combine(env.Folder, "srv", "repo", "modA"), "a.txt")
            env.StartServer("contratto=u1" & vbLf & "pc=1;pc1" & vbLf & "block=3" & vbLf &
                            "job=200:1;11;Agg;1.2;1.2;0;200;100;modA;* * * * *;0;0;0;;;;;0" & vbLf)
            env.WriteConfig("idcontratto", "u1", "idpc", "1", "ssh_ok", "10")
            env.StartWinSync()
            Assert.True(env.WaitSts("70"))
            Assert.DoesNotContain("report=", Server(env))
        End Using
    End Sub

    ' Five fields split by tabs (a trailing one too, as frmCron writes them) or spaces; weekday 0
    ' is Monday; a forced job is due whatever its CronTab.
    <Fact>
    Public Sub CronTabMatchesNowWithMondayAsDayZero()
        Dim ora As Date = Date.Now
        If ora.Second > 57 Then Threading.Thread.Sleep(3000) : ora = Date.Now
        Dim gs As Integer = (ora.DayOfWeek + 6) Mod 7
        Dim riga = Function(cron As String) New JobSync("200:1;5;d;1;1;0;2;0;m;" & cron & ";0;0;0;;;;;0", Nothing)
        Assert.True(riga(String.Join(vbTab, "1," & ora.Minute, ora.Hour, "*", ora.Month, gs) & vbTab).Scaduto)
        Assert.True(riga("* " & ora.Hour & " " & ora.Day & " * *").Scaduto)
        Assert.False(riga("* * * * " & (gs + 1) Mod 7).Scaduto)
        Assert.False(riga("* " & (ora.Hour + 1) Mod 24 & " * * *").Scaduto)
        Dim forzato = riga("")
        Assert.False(forzato.Scaduto)
        forzato.UpToDate = JobSync.updAggExe.ForzaEsecuzione
        Assert.True(forzato.Scaduto)
    End Sub

End Class
