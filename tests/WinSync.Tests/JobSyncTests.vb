Imports System.IO

Public Class JobSyncTests
    ' W3-W5 through WinSync started in saggio mode against the stand-in server and a real rsync
    ' daemon (modules repo, bk, up). Updates run by their CronTab ("* * * * *"), backups are forced
    ' with saggio command 4, the upload with 11; the end of each run is JobThreadEnd's status line.
    Private Function Avvia(env As TestEnv, modulo As String, ParamArray righe() As String) As String
        Dim srv As String = Path.Combine(env.Folder, "srv")
        Directory.CreateDirectory(Path.Combine(srv, "bk", "u1"))
        env.StartRsyncd("u1", "pw", "repo=" & srv & "/repo", modulo & "=" & srv & "/bk", "up=" & srv & "/up")
        Dim cfg() As String = {"contratto=u1", "pc=1;pc1", "config=201:1;127.0.0.1;bk;" & env.Folder & "/local;1;1",
            "config=201:2;127.0.0.1;repo;" & env.Folder & "/localrepo;1;1", "config=201:3;1",
            "config=201:4;127.0.0.1;up;1;1", "config=202:0;3;;;;10;0;127.0.0.1"}
        env.StartServer(String.Join(vbLf, cfg.Concat(righe)) & vbLf)
        env.WriteConfig("idcontratto", "u1", "idpc", "1", "ssh_ok", "10")
        env.StartWinSync()
        Assert.True(env.WaitSts("11"))
        Return srv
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
            Dim ds As New DataSet
            ds.ReadXml(Path.Combine(env.Prg, "dati", "pack100"))
            Assert.Equal({"1.2", "11", "1"}, {"vatt", "aguid", "flagupd"}.Select(Function(k) ds.Tables(0).Rows(0)(k).ToString))
            Assert.Contains("report=200;11;0;", Server(env))
            Assert.Matches("out\.200\.11=.*sub/b\.txt", Server(env))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateRunsItsCustomStepsWithTheirResources()
        Using env As New TestEnv()
            TestEnv.WriteFiles(Path.Combine(env.Folder, "srv", "repo", "modA"), "sub/b.txt", "sub/b2.txt")
            Avvia(env, "bk", "job=200:1;11;Agg;1.2;1.2;0;200;100;modA;* * * * *;0;0;0;;;;;0",
                  "steps.11=203:0;1;1;-avzi --exclude-from={dw:excl} ;sub;dsub;0;0;1;5;0;0",
                  "steps.11=203:0;1;2;{testfile:manca} -avzi;;salta;0;0;2;6;0;0",
                  "resource.11.1.5.excl=b2.txt")
            Assert.True(env.WaitSts("202$11$1.2$0$0"))
            Dim dst As String = Path.Combine(env.Folder, "localrepo", "modA")
            Assert.True(File.Exists(Path.Combine(dst, "dsub", "b.txt")))
            Assert.False(File.Exists(Path.Combine(dst, "dsub", "b2.txt")))
            Assert.False(Directory.Exists(Path.Combine(dst, "salta")))
            Assert.Equal({"#100;start;", "1;1;0;"}, File.ReadAllLines(Path.Combine(env.Prg, "100x.pax")))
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
            Assert.True(File.Exists(srv & "/bk/u1" & d3 & "/d3.7z"))
            Assert.True(File.Exists(srv & "/bk/u1" & d3 & "/sub/sub.7z"))
            Assert.Contains("f.txt", TestEnv.Run("7za", "l """ & srv & "/bk/u1" & d3 & "/d3.7z"""))
        End Using
    End Sub

    ' The first on-line run sends everything; the next only what changed meanwhile: a file removed
    ' from the remote copy by hand stays missing, the changed one arrives.
    <Fact>
    Public Sub OnLineBackupSendsOnlyTheFilesChangedSinceTheLastRun()
        Using env As New TestEnv()
            Dim d5 As String = TestEnv.WriteFiles(Path.Combine(env.Folder, "d5"), "f.txt", "sub/g.txt")
            Dim copia As String = Avvia(env, "bk", "path=105;" & d5 & ";5;5;1;0 0 1 1 *;0") & "/bk/u1" & d5
            env.Saggio(4, "105")
            Assert.True(env.WaitSts("102$105$0"))
            File.Delete(copia & "/sub/g.txt")
            File.WriteAllText(d5 & "/f.txt", "nuovo")
            Threading.Thread.Sleep(1000)
            env.Saggio(4, "105")
            Assert.True(TestEnv.WaitFor(Function() Server(env).Split(vbLf).Count(Function(l) l.StartsWith("report=5;105;0;")) = 2))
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
