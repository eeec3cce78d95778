Imports System.IO

Public Class StartTests
    ' W2, W16, W14: WinSync started from its own start (saggio mode) logs in, reads its configuration,
    ' reaches its idle cycle and answers the controller; closing (command 10) releases the token.
    <Fact>
    Public Sub StartsConnectsAnswersAndCloses()
        Using env As New TestEnv()
            env.StartServer("contratto=u1" & vbLf & "pc=1;pc1" & vbLf & "config=202:0;3;;;;10;0;127.0.0.1" & vbLf)
            env.WriteConfig("idcontratto", "u1", "idpc", "1", "ssh_ok", "10")
            env.StartWinSync()
            Assert.True(env.WaitSts("2"))
            Assert.True(env.WaitSts("11"))
            Dim token As String = env.Saggio(8)(1)
            Assert.Equal(32, token.Length)
            Assert.Equal(Path.Combine(env.Prg, "logs"), env.Saggio(1)(1).Split("$"c)(5))
            Assert.EndsWith("$0", env.Saggio(2)(0))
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
            Assert.Equal({100, 200}, lista.GetListJob().Select(Function(p) p.Firma).OrderBy(Function(f) f))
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
