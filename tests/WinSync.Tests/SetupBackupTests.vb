Imports System.IO
Imports System.Reflection
Imports SetupBackupPlugin

' S1-S5: the SetupBackup plug-in as WinSync opens it (Plugin.Aggiorna -> SetupBackup.ShowDialog),
' driven from Forms timers while its dialogs run, against the stand-in control server.
Public Class SetupBackupTests
    Implements IDisposable

    Private ReadOnly Env As New TestEnv()
    Private Errore As Exception

    ' The stand-in with these lines, and the plug-in's WinSync.config in the test host's folder.
    Private Sub Avvia(ParamArray righe() As String)
        Env.StartServer(String.Join(vbLf, righe))
        TestEnv.WriteConfigFile(SetupHelpers.NomeFileConfig, "http_handle", Env.Handle, "idcontratto", "C1", "idpc", "7")
        SetupHelpers._OnLine = False
    End Sub

    Private Function Dati() As String()
        Return File.ReadAllLines(Env.ServerFile)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(SetupHelpers.NomeFileConfig)
        Env.Dispose()
    End Sub

    Private Function Dir(nome As String) As String
        Return Directory.CreateDirectory(Path.Combine(Env.Folder, nome)).FullName
    End Function

    ' A WithEvents control, component or menu item of a form (VB keeps it in the field "_<name>").
    Private Shared Function F(frm As Object, nome As String) As Object
        Return frm.GetType().GetField("_" & nome, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
    End Function

    Private Shared Function Voci(cmb As ComboBox) As String()
        Return cmb.Items.Cast(Of String)().ToArray()
    End Function

    Private Shared Function Righe(lv As ListView) As String()
        Return lv.Items.Cast(Of ListViewItem).Select(Function(x) x.Text).Where(Function(s) s <> "").OrderBy(Function(s) s).ToArray()
    End Function

    ' Runs azione on the first shown T from a Forms timer of the dialog loop that shows it, then closes it.
    Private Sub Quando(Of T As Form)(azione As Action(Of T))
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                Dim frm As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                If frm Is Nothing OrElse Not frm.Visible Then Return
                                tm.Stop()
                                Try
                                    azione(frm)
                                Catch ex As Exception
                                    If Errore Is Nothing Then Errore = ex
                                    ' no confirmation box on the way out of a failed test
                                    If TypeOf frm Is SetupBackup Then GetType(SetupBackup).GetField("DatiJobModificati", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, False)
                                End Try
                                If frm.Visible Then frm.Close()
                            End Sub
        tm.Start()
    End Sub

    Private Sub Apri(azione As Action(Of SetupBackup))
        Quando(azione)
        Assert.Equal(0, New Plugin().Aggiorna())
        If Errore IsNot Nothing Then Throw New Exception("in the form", Errore)
    End Sub

    <Fact>
    Public Sub PathsLoadSaveRereadNewAndMissing()
        Dim a As String = Dir("a"), b As String = Dir("b"), c As String = Dir("c")
        Avvia("contratto=C1", "pc=7;test", "path=11;" & a & ";1;5;1;* * * * *;", "path=12;" & b & ";4;3;2;* * * * *;",
              "list.e.11=*.tmp", "list.i.11=docs/", "list.i.12=x/")
        Apri(Sub(frm)
                 ' S1: the paths, and the lists and settings of the selected one
                 Assert.Equal({a, b}, Voci(F(frm, "cmbPath")))
                 Assert.Equal({"*.tmp"}, Righe(F(frm, "lvExc")))
                 Assert.Equal({"docs/"}, Righe(F(frm, "lvInc")))
                 F(frm, "cmbPath").SelectedIndex = 1
                 Assert.Equal({"x/"}, Righe(F(frm, "lvInc")))
                 Assert.Equal(3, F(frm, "cmbTipoBackup").SelectedIndex)
                 ' S2: a change saved is what the server keeps and what RILEGGI reads back; S5: RILEGGI drops an unsaved edit
                 F(frm, "txtNmod").Text = "9"
                 F(frm, "AGGIORNAToolStripMenuItem").PerformClick()
                 Assert.Contains("path=12;" & b & ";4;9;2;* * * * *;", Dati())
                 F(frm, "txtTimeSec").Text = "6"
                 F(frm, "RILEGGIToolStripMenuItem1").PerformClick()
                 F(frm, "cmbPath").SelectedIndex = 1
                 Assert.Equal({"9", "2"}, {F(frm, "txtNmod").Text, F(frm, "txtTimeSec").Text})
                 ' S5: NUOVO; a path that does not exist is refused, an existing one gets its id from the server
                 F(frm, "NUOVOToolStripMenuItem").PerformClick()
                 F(frm, "cmbPath").Text = Path.Combine(Env.Folder, "manca")
                 Dim prima() As String = Dati()
                 F(frm, "AGGIORNAToolStripMenuItem").PerformClick()
                 Assert.Equal(prima, Dati())
                 Assert.NotEqual("", F(frm, "ErrorProvider1").GetError(F(frm, "cmbPath")))
                 F(frm, "cmbPath").Text = c
                 F(frm, "lvExc").Items.Add("*.bak")
                 F(frm, "AGGIORNAToolStripMenuItem").PerformClick()
                 Assert.Contains("path=13;" & c & ";1;5;1;* * * * *;", Dati())
                 Assert.Contains("list.e.13=*.bak", Dati())
                 Assert.Equal(c, F(frm, "cmbPath").SelectedItem)
             End Sub)
    End Sub

    <Fact>
    Public Sub CronAndExplorerPickers()
        Dim r As String = Dir("r")
        Directory.CreateDirectory(Path.Combine(r, "docs"))
        Directory.CreateDirectory(Path.Combine(r, "src"))
        File.WriteAllText(Path.Combine(r, "src", "a.txt"), "a")
        File.WriteAllText(Path.Combine(r, "src", "b.txt"), "b")
        TestEnv.WriteFiles(Path.Combine(r, "lib"), "c.txt", "d.txt")
        Directory.CreateDirectory(Path.Combine(r, "via"))
        Avvia("contratto=C1", "pc=7;test", "path=21;" & r & ";4;1;1;* * * * *;")
        Dim cron As String = "0,30" & vbTab & "2" & vbTab & "*" & vbTab & "*" & vbTab & "0,4"
        Apri(Sub(frm)
                 ' S3: minutes 0 and 30, hour 2, Monday and Friday make the tab-separated string, and it reads back
                 Quando(Of frmCron)(Sub(fc)
                                        F(fc, "lstMinuti").SetSelected(0, True) : F(fc, "lstMinuti").SetSelected(30, True)
                                        F(fc, "lstOre").SetSelected(2, True)
                                        F(fc, "lstGS").SetSelected(0, True) : F(fc, "lstGS").SetSelected(4, True)
                                        F(fc, "btnOK").PerformClick()
                                    End Sub)
                 F(frm, "btnClock").PerformClick()
                 Quando(Of frmCron)(Sub(fc)
                                        Assert.Equal({0, 30}, CType(F(fc, "lstMinuti"), ListBox).SelectedIndices.Cast(Of Integer)())
                                        Assert.Equal({0, 4}, CType(F(fc, "lstGS"), ListBox).SelectedIndices.Cast(Of Integer)())
                                        Assert.True(F(fc, "chkGiorno").Checked And F(fc, "chkMese").Checked And Not F(fc, "chkOre").Checked)
                                        Assert.Equal(cron, fc.Tempo)
                                        F(fc, "btnOK").PerformClick()
                                    End Sub)
                 F(frm, "btnClock").PerformClick()
                 ' S4: a ticked folder, a file ticked in an unticked folder and the files left ticked in a
                 ' ticked folder, relative to the root; a folder gone meanwhile opens empty, with the reason
                 Quando(Of Explorer)(Sub(x)
                                         Dim tv As TreeView = F(x, "TreeView")
                                         tv.Nodes(0).Expand()
                                         Dim nodo = Function(n As String) tv.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(t) t.Text = n)
                                         Dim voce = Function(n As String) CType(F(x, "ListView"), ListView).Items.Cast(Of ListViewItem).First(Function(i) i.Text = n)
                                         Dim clic = Sub(n As String) GetType(TreeView).GetMethod("OnNodeMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tv, {New TreeNodeMouseClickEventArgs(nodo(n), MouseButtons.Left, 1, 0, 0)})
                                         nodo("docs").Checked = True
                                         clic("src")
                                         voce("a.txt").Checked = True
                                         nodo("lib").Checked = True
                                         clic("lib")
                                         voce("d.txt").Checked = False
                                         Directory.Delete(Path.Combine(r, "via"))
                                         nodo("via").Expand()
                                         Assert.NotEqual("", F(x, "ToolStripStatusLabel").Text)
                                         F(x, "ToolStripDropDownButton1").PerformClick()
                                     End Sub)
                 F(frm, "btnInc").PerformClick()
                 Assert.Equal({"docs/", "lib/c.txt", "src/a.txt"}, Righe(F(frm, "lvInc")))
                 F(frm, "AGGIORNAToolStripMenuItem").PerformClick()
                 Assert.Contains("path=21;" & r & ";4;1;1;" & cron & ";", Dati())
                 Assert.Equal({"list.i.21=docs/", "list.i.21=lib/c.txt", "list.i.21=src/a.txt"}, Dati().Where(Function(l) l.StartsWith("list.i.21=")).OrderBy(Function(l) l))
             End Sub)
    End Sub

End Class
