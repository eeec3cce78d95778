Imports System.IO

Public Class StartTests
    ' W2, W16, W14: WinSync started from its own start (saggio mode) logs in, reads its configuration
    ' (201/202 lines without their optional last fields too, accented text as sent), reaches its idle
    ' cycle and answers the controller; closing (command 10) releases the token.
    <Fact>
    Public Sub StartsConnectsAnswersAndCloses()
        Using env As New TestEnv()
            env.StartServer(String.Join(vbLf, "contratto=u1", "pc=1;pc1", "config=201:1;127.0.0.1;bk;/bk/locale;1", "config=201:2;127.0.0.1;repo;/repo;1",
                "config=201:3", "config=201:4;127.0.0.1;up;1", "config=202:0;3;;;", "job=200:1;11;Novità;1;1;0;200;0;m;0 0 1 1 *;0;0;0;;;;;0") & vbLf)
            env.WriteConfig("idcontratto", "u1", "idpc", "1", "ssh_ok", "10")
            env.StartWinSync()
            Assert.True(env.WaitSts("2"))
            Assert.True(env.WaitSts("11"))
            Dim token As String = env.Saggio(8)(1)
            Assert.Equal(32, token.Length)
            Assert.Equal({Path.Combine(env.Prg, "logs"), "/bk/locale"}, env.Saggio(1)(1).Split("$"c).Where(Function(v, i) i = 5 Or i = 9))
            Assert.StartsWith("1$11$Novità$", env.Saggio(2)(1))
            env.Saggio(10)
            Assert.True(env.WaitSts("0"))
            Assert.StartsWith("998:", New Net.WebClient().DownloadString(env.Handle & "?c=1&t=" & token))
        End Using
    End Sub

    ' W9: the plug-ins beside WinSync.exe are listed; Firma 200 always shows in the menu, Firma 100
    ' only once dati/pack100 exists.
    <Fact>
    Public Sub ListsThePluginsOfItsFolder()
        Try
            Dim lista As New WinSync.ListPlugins()
            Assert.True(lista.LoadPlugins())
            Assert.Equal({100, 200}, lista.GetListPlugins().Select(Function(p) p.Firma).OrderBy(Function(f) f))
            Assert.True(lista.GetPluginByFirma(200).FlagMenu)
            Assert.False(lista.GetPluginByFirma(100).FlagMenu)
            Assert.Equal("Applica aggiornamento Belrinor", lista.GetPluginByFirma(100).PluginDescription)
            Directory.CreateDirectory(Path.Combine(Application.StartupPath, "dati"))
            TestEnv.InHost("dati/pack100", "<x/>")
            lista.LoadPlugins()
            Assert.True(lista.GetPluginByFirma(100).FlagMenu)
        Finally
            TestEnv.InHost("dati/pack100")
        End Try
    End Sub
End Class
