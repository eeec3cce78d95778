Imports System.IO

Public Class SetupTests
    ' W1 through the program's start in saggio mode (ssh_ok below 10 runs frmSetup.DownLoadSetup):
    ' a wrong pin gets the server's 998 reply; with the right one (saggio command 3) the pc is
    ' registered, the key installed by cmd.exe's chmod, ssh_ok 10 and the pc id written.
    <Fact>
    Public Sub RegistrationRefusesAWrongPinThenRegisters()
        Using env As New TestEnv()
            Dim chiave As String = New String("k"c, 600)
            env.StartServer("contratto=u1" & vbLf & "pin=1234" & vbLf & "rsync=127.0.0.1" & vbLf & "key=" & chiave & vbLf)
            env.WriteConfig("idcontratto", "u1", "pin", "4321", "client", "pc1", "ssh_ok", "0")
            env.StartWinSync()
            Assert.True(env.WaitSts("1001"))
            Assert.Contains("998:contratto o pin errato", env.Log())

            File.WriteAllText(env.ServerFile, File.ReadAllText(env.ServerFile).Replace("pin=1234", "pin=4321"))
            env.Saggio(3)
            Assert.True(env.WaitSts("2"))
            Assert.Equal("10", env.Setting("ssh_ok"))
            Assert.Equal("1", env.Setting("idpc"))
            Assert.Contains("pc=1;pc1", File.ReadAllText(env.ServerFile))
            Dim installata As String = Path.Combine(env.Prg, "rsync", "repo", "u1")
            Assert.Equal(chiave, File.ReadAllText(installata))
            Assert.Equal("700", TestEnv.Run("stat", "-c %a " & installata).Trim())
        End Using
    End Sub
End Class
