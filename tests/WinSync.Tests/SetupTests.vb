Imports System.IO

Public Class SetupTests
    ' W1 through the program's start in saggio mode (ssh_ok below 10 runs frmSetup.DownLoadSetup):
    ' a wrong pin gets the server's 998 reply; with the right one (saggio command 3) the pc is
    ' registered under its name as typed, the key installed by cmd.exe's chmod, ssh_ok 10 and the
    ' pc id written.
    <Fact>
    Public Sub RegistrationRefusesAWrongPinThenRegisters()
        Using env As New TestEnv()
            Dim chiave As String = New String("k"c, 600)
            env.StartServer("contratto=u1" & vbLf & "pin=1234" & vbLf & "rsync=127.0.0.1" & vbLf & "key=" & chiave & vbLf)
            env.WriteConfig("idcontratto", "u1", "pin", "4321", "client", "R&D 1", "ssh_ok", "0")
            env.StartWinSync()
            Assert.True(env.WaitSts("1001"))
            Assert.Contains("998:contratto o pin errato", env.Log())

            File.WriteAllText(env.ServerFile, File.ReadAllText(env.ServerFile).Replace("pin=1234", "pin=4321"))
            env.Saggio(3)
            Assert.True(env.WaitSts("2"))
            Assert.Equal("10", env.Setting("ssh_ok"))
            Assert.Equal("1", env.Setting("idpc"))
            Assert.Contains("pc=1;R&D 1", File.ReadAllText(env.ServerFile))
            Dim installata As String = Path.Combine(env.Prg, "rsync", "repo", "u1")
            Assert.Equal(chiave, File.ReadAllText(installata))
            Assert.Equal("700", TestEnv.Run("stat", "-c %a " & installata).Trim())
        End Using
    End Sub

    ' W1 from "Impostazioni generali" (already registered): OK saves the rsync folder picked with
    ' the browse button.
    <Fact>
    Public Sub SetupSavesTheChosenRsyncFolder()
        TestEnv.WriteConfigFile(TestEnv.InHost("WinSync.config", ""), "http_handle", "http://127.0.0.1/svcinfosync.php", "idcontratto", "u1", "idpc", "1", "ssh_ok", "10")
        Try
            WinSync.g.OptSet = New WinSync.clsIni()
            Using f As New WinSync.frmSetup
                f.Show()
                f.Controls.Find("lblPathRsync", True)(0).Text = "/opt/strumenti"
                Assert.True(f.DownLoadSetup())
            End Using
            Assert.Equal("/opt/strumenti", WinSync.g.OptSet.GetSettings("defaults", "rsync_path", ""))
        Finally
            TestEnv.InHost("WinSync.config")
        End Try
    End Sub
End Class
