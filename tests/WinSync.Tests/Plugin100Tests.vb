Imports System.IO
Imports Microsoft.Win32
Imports Helpers = SetupBackupPlugin.SetupHelpers

' B1-B3 of JOBS.md: the Firma-100 plug-in (AppBelrinorByTorterioPlugin with VellaTia's forms).
Public Class Plugin100Tests
    Implements IDisposable

    Private ReadOnly Env As New TestEnv()
    Private ReadOnly Bel As String = Path.Combine(Env.Folder, "bel rinor")
    Private ReadOnly Src As String = Path.Combine(Env.Folder, "src")
    Private ReadOnly Bak As String = Path.Combine(Env.Folder, "bak")
    Private ReadOnly Made As New List(Of String)
    Private ReadOnly Percorsi As String = Environment.GetEnvironmentVariable("PATH")

    ' The test host's folder gets what the plug-in reads there: WinSync.config, the package of a
    ' Firma-100 update job (JobSync's dati\pack100), rsync\rsync.exe; cmd.exe comes from PATH.
    Public Sub New()
        ' Last on PATH: stubs/rsync, a folder, would hide Debian's rsync from Process.Start.
        Environment.SetEnvironmentVariable("PATH", Percorsi & ":" & TestEnv.Root & "/stubs")
        For Each d In {"rsync/repo", "dati", "logs"}
            If Not Directory.Exists(TestEnv.HostPath(d)) Then Made.Add(TestEnv.HostPath(d.Split("/"c)(0)))
            Directory.CreateDirectory(TestEnv.HostPath(d))
        Next
        File.Copy(TestEnv.Root & "/stubs/rsync/rsync.exe", TestEnv.HostPath("rsync/rsync.exe"), True)
        Dim ds As New DataSet
        ds.Tables.Add("pack100")
        For Each k In {"vatt", "aguid", "flagupd"}
            ds.Tables(0).Columns.Add(k, GetType(String))
        Next
        ds.Tables(0).Rows.Add("2.1", "7", "1")
        ds.WriteXml(TestEnv.HostPath("dati/pack100"), XmlWriteMode.WriteSchema)
        ' A Belrinor folder (its name holds a space) with its local data, and an update that brings
        ' its own data folder.
        Scrivi(Path.Combine(Bel, "inst", "config.srv"), "srv")
        Scrivi(Path.Combine(Bel, "app.exe"), "v1")
        Scrivi(Path.Combine(Bel, "dati", "archivio.db"), "locale")
        Scrivi(Path.Combine(Src, "inst", "config.srv"), "srv")
        Scrivi(Path.Combine(Src, "app.exe"), "v2 nuova")
        Scrivi(Path.Combine(Src, "dati", "vuoto.db"), "vuoto")
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Weldenia srl\Belrinor").SetValue("PathName", Bel)
        Impostazioni(Src)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Weldenia srl", False)
        TestEnv.InHost("dati/pack100", Nothing)
        TestEnv.InHost("WinSync.config", Nothing)
        For Each p In Made
            Directory.Delete(p, True)
        Next
        Env.Dispose()
        Helpers._OnLine = False
        Environment.SetEnvironmentVariable("PATH", Percorsi)
    End Sub


    Private Shared Sub Scrivi(f As String, testo As String)
        Directory.CreateDirectory(Path.GetDirectoryName(f))
        File.WriteAllText(f, testo)
    End Sub

    ' What PlugSetup saves when its checks pass.
    Private Sub Impostazioni(sorgente As String)
        TestEnv.WriteConfigFile(TestEnv.InHost("WinSync.config", ""), "http_handle", Env.Handle, "idcontratto", "u1", "idpc", "1")
        Dim ini As New VellaTia.clsIni(Helpers.NomeFileConfig)
        ini.WriteSettings("plug100", "checked", "6")
        ini.WriteSettings("plug100", "repository", Bak)
        ini.WriteSettings("plug100", "backup1", "1")
        ini.WriteSettings("plug100", "exclude", "dati/;")
        ini.WriteSettings("plug100", "sorgente", sorgente)
    End Sub

    ' Runs the plug-in as WinSync's menu does, pressing OK and then closing the form once it shows
    ' (PerformClick does nothing on a button that cannot be selected yet).
    Private Shared Function Applica() As Integer
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim f As Form = Application.OpenForms.OfType(Of VellaTia.ApplicaAggMgx).FirstOrDefault
                               If f Is Nothing OrElse Not f.Controls.Find("OKButton", True)(0).CanSelect Then Return
                               t.Stop()
                               CType(f.Controls.Find("OKButton", True)(0), Button).PerformClick()
                               f.Close()
                           End Sub
        t.Start()
        Return New AppBelrinorByTorterioPlugin.Plugin().Aggiorna()
    End Function

    <Fact>
    Public Sub B1_AppliesTheUpdateWithBackupAndExclusion()
        Assert.Equal(0, Applica())
        Assert.Equal("v2 nuova", File.ReadAllText(Path.Combine(Bel, "app.exe")))
        Assert.True(File.Exists(Path.Combine(Bel, "dati", "archivio.db")))
        Assert.False(File.Exists(Path.Combine(Bel, "dati", "vuoto.db")))
        Assert.Equal("v1", File.ReadAllText(Path.Combine(Bak, "app.exe")))
        Assert.Equal("2", Helpers.GetPackageKey("flagupd"))
    End Sub

    <Fact>
    Public Sub B1_FailingCopyHandsBackItsCode()
        Impostazioni(Path.Combine(Env.Folder, "manca"))
        Assert.Equal(23, Applica())
        Assert.Equal("v1", File.ReadAllText(Path.Combine(Bel, "app.exe")))
        Assert.Equal("1", Helpers.GetPackageKey("flagupd"))
    End Sub

    <Fact>
    Public Sub B2_SaveRefusesBackupInsideTheSourceTakesOneExcludedInBelrinor()
        Dim f As New VellaTia.PlugSetup
        f.Show()
        Dim salva As Button = f.Controls.Find("btnSave", True)(0)
        f.Controls.Find("txtDirRep", True)(0).Text = Path.Combine(Src, "bak")
        salva.PerformClick()
        Assert.True(f.Visible)
        Assert.Equal(Bak, New VellaTia.clsIni(Helpers.NomeFileConfig).GetSettings("plug100", "repository", ""))
        ' dati/ is in the exclusions, so a backup there is kept out of the copy.
        f.Controls.Find("txtDirRep", True)(0).Text = Path.Combine(Bel, "dati")
        salva.PerformClick()
        Assert.False(f.Visible)
        Assert.Equal(Path.Combine(Bel, "dati"), New VellaTia.clsIni(Helpers.NomeFileConfig).GetSettings("plug100", "repository", ""))
    End Sub

    <Fact>
    Public Sub B3_FirstInstallCopiesBelrinorAfterTheServerReply()
        Dim repo As String = Path.Combine(Env.Folder, "repo")
        Directory.CreateDirectory(repo)
        Env.StartServer("contratto=u1" & vbLf & "pc=1;pc1" & vbLf & "plugin.100=;dati/;" & vbLf)
        Impostazioni(repo)
        Helpers.InitAll()
        Helpers._OnLine = False
        Dim f As New VellaTia.frmInst1
        f.Show()
        CType(f.Controls.Find("btnCrea", True)(0), Button).PerformClick()
        f.Close()
        ' Closing logged out (c=9): the next call logs in again.
        Assert.StartsWith("205:", Helpers.HttpDataLink("&c=10&fi=100"))
        Assert.Equal("v1", File.ReadAllText(Path.Combine(repo, "app.exe")))
        Assert.True(File.Exists(Path.Combine(repo, "inst", "config.srv")))
        Assert.False(Directory.Exists(Path.Combine(repo, "dati")))
    End Sub
End Class
