Imports System.IO
Imports System.Net
Imports System.Net.Sockets

' One WinSync installation for a test, with the stand-ins of stubs/. Use:
'   Using env As New TestEnv()       ' env.Folder: a new temp folder; env.Prg: a copy of out/ in it
'                                    ' (program, plug-ins, rsync\ tools; no settings, logs or state)
'     env.StartServer(data)          ' control server on a free port with this data text (format at
'                                    ' the top of stubs/ControlServer/ControlServer.vb); env.Handle is
'                                    ' its http_handle, env.ServerFile its data file, where it also
'                                    ' keeps what clients post
'     env.StartRsyncd("u1", "pw", "mod=" & path, ...)  ' rsync daemon on a free port (env.RsyncPort)
'                                    ' with these modules; writes Prg/rsync/repo/u1.pwd (mode 600)
'     env.WriteConfig("idcontratto", "u1", ...)  ' Prg/WinSync.config: saggio=1, http_handle,
'                                    ' retry_timeout=0, max_numTrials=2, then the given pairs
'     env.StartWinSync()             ' (its Process) mono WinSync.exe in Prg with MONO_IOMAP=all, stubs/ (cmd.exe)
'                                    ' on PATH, HOME=Folder/home, RSYNC_PORT=env.RsyncPort
'     env.Saggio(2)                  ' writes WinSync.in ("<id>$2", then the values), returns the
'                                    ' lines of the WinSync.out that answers it
'     env.WaitSts("11")              ' True once WinSync.sts holds that line (60 s at most)
'     env.Setting("idpc"), env.Log() ' a value of WinSync.config's defaults; WinSync's log text
'   End Using                        ' kills what it started and deletes Folder
' TestEnv.Run(program, args) runs a program and returns its output; WaitFor(condition, seconds)
' polls it; WriteFiles(folder, names) writes files holding their own names. Code run in the test process
' sees the test host's Application.StartupPath (HostPath(name)): TestEnv.InHost(name, text) writes a file there
' (text Nothing: deletes it) and returns its path; TestEnv.WriteConfigFile(file, pairs) writes a
' config in clsIni's format, e.g. WriteConfigFile(InHost(Application.ProductName & ".config", ""), ...).
Public Class TestEnv
    Implements IDisposable

    Public Shared ReadOnly Root As String = FindRoot()
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "winsync-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Prg As String = Path.Combine(Folder, "prg")
    Public Handle As String = ""
    Public ServerFile As String = Path.Combine(Folder, "server.txt")
    Public RsyncPort As Integer
    Private Processi As New List(Of Process)
    Private NumMessaggio As Integer

    Public Sub New()
        Directory.CreateDirectory(Prg)
        Directory.CreateDirectory(Path.Combine(Folder, "home"))
        Run("rsync", "-a --exclude=/rsync/repo --include=/rsync/ --include=/rsync/* --include=/*.exe --include=/*.exe.config --include=/*.dll --include=/*.DLL --exclude=* """ & Root & "/out/"" """ & Prg & "/""")
    End Sub

    Public Sub StartServer(dati As String)
        File.WriteAllText(ServerFile, dati)
        Dim porta As Integer = PortaLibera()
        Avvia(Info("mono", """" & Root & "/stubs/bin/ControlServer.exe"" " & porta & " """ & ServerFile & """"), porta)
        Handle = "http://127.0.0.1:" & porta & "/svcinfosync.php"
    End Sub

    Public Sub StartRsyncd(utente As String, password As String, ParamArray moduli() As String)
        RsyncPort = PortaLibera()
        Dim argomenti As New List(Of String) From {Path.Combine(Folder, "rsyncd"), RsyncPort, utente, password}
        argomenti.AddRange(moduli)
        Avvia(Info(Root & "/stubs/rsyncd.sh", """" & String.Join(""" """, argomenti) & """"), RsyncPort)
        Dim pwd As String = Path.Combine(Prg, "rsync", "repo", utente & ".pwd")
        Directory.CreateDirectory(Path.GetDirectoryName(pwd))
        File.WriteAllText(pwd, password & vbLf)
        Run("chmod", "600 """ & pwd & """")
    End Sub

    Public Sub WriteConfig(ParamArray coppie() As String)
        Dim tutte As New List(Of String) From {"saggio", "1", "http_handle", Handle, "retry_timeout", "0", "max_numTrials", "2"}
        tutte.AddRange(coppie)
        WriteConfigFile(Path.Combine(Prg, "WinSync.config"), tutte.ToArray())
    End Sub

    Public Function StartWinSync() As Process
        Dim psi As ProcessStartInfo = Info("mono", "WinSync.exe")
        psi.WorkingDirectory = Prg
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("PATH") = Root & "/stubs:" & Environment.GetEnvironmentVariable("PATH")
        psi.EnvironmentVariables("HOME") = Path.Combine(Folder, "home")
        If RsyncPort > 0 Then psi.EnvironmentVariables("RSYNC_PORT") = RsyncPort
        Return Avvia(psi, 0)
    End Function

    Public Function Saggio(comando As Integer, ParamArray valori() As String) As String()
        Dim fileIn As String = Path.Combine(Prg, "WinSync.in")
        Dim fileOut As String = Path.Combine(Prg, "WinSync.out")
        NumMessaggio += 1
        File.Delete(fileOut)
        File.WriteAllLines(fileIn & ".tmp", New String() {NumMessaggio & "$" & comando}.Concat(valori))
        File.Move(fileIn & ".tmp", fileIn)
        If Not WaitFor(Function() File.Exists(fileOut) And Not File.Exists(fileIn), 60) Then Throw New TimeoutException("no WinSync.out for command " & comando)
        Threading.Thread.Sleep(200)
        Return File.ReadAllLines(fileOut)
    End Function

    Public Function WaitSts(riga As String, Optional secondi As Integer = 60) As Boolean
        Dim sts As String = Path.Combine(Prg, "WinSync.sts")
        Return WaitFor(Function() File.Exists(sts) AndAlso File.ReadAllLines(sts).Contains(riga), secondi)
    End Function

    Public Function Setting(chiave As String) As String
        Dim ds As New DataSet
        ds.ReadXml(Path.Combine(Prg, "WinSync.config"), XmlReadMode.ReadSchema)
        Return ds.Tables("defaults").Rows(0)(chiave).ToString()
    End Function

    Public Function Log() As String
        Dim cartella As String = Path.Combine(Prg, "logs")
        If Not Directory.Exists(cartella) Then Return ""
        Return String.Concat(Directory.GetFiles(cartella, "log*.txt").Select(Function(f) File.ReadAllText(f)))
    End Function

    Public Shared Function Run(programma As String, argomenti As String) As String
        Dim psi As ProcessStartInfo = Info(programma, argomenti)
        psi.RedirectStandardError = False
        Using p As Process = Process.Start(psi)
            Dim uscita As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return uscita
        End Using
    End Function

    Public Shared Function HostPath(nome As String) As String
        Return Path.Combine(Application.StartupPath, nome)
    End Function

    Public Shared Function InHost(nome As String, Optional testo As String = Nothing) As String
        Dim f As String = HostPath(nome)
        If testo Is Nothing Then File.Delete(f) Else File.WriteAllText(f, testo)
        Return f
    End Function

    ' Writes each named file (subfolders made as needed) holding its own name; returns the folder.
    Public Shared Function WriteFiles(cartella As String, ParamArray nomi() As String) As String
        For Each n In nomi
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(cartella, n)))
            File.WriteAllText(Path.Combine(cartella, n), n)
        Next
        Return cartella
    End Function

    Public Shared Sub WriteConfigFile(nomeFile As String, ParamArray coppie() As String)
        Dim ds As New DataSet
        Dim t As DataTable = ds.Tables.Add("defaults")
        For i As Integer = 0 To coppie.Length - 2 Step 2
            If Not t.Columns.Contains(coppie(i)) Then t.Columns.Add(coppie(i), GetType(String))
        Next
        Dim r As DataRow = t.NewRow()
        For i As Integer = 0 To coppie.Length - 2 Step 2
            r(coppie(i)) = coppie(i + 1)
        Next
        t.Rows.Add(r)
        ds.WriteXml(nomeFile, XmlWriteMode.WriteSchema)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In Processi
            Try
                If Not p.HasExited Then p.Kill()
                p.WaitForExit(5000)
            Catch ex As Exception
            End Try
        Next
        Try
            Directory.Delete(Folder, True)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Function Info(programma As String, argomenti As String) As ProcessStartInfo
        Return New ProcessStartInfo(programma, argomenti) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
    End Function

    ' Starts a process whose output is read and dropped; with a port, waits until it listens there.
    Private Function Avvia(psi As ProcessStartInfo, porta As Integer) As Process
        Dim p As Process = Process.Start(psi)
        Processi.Add(p)
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        If porta > 0 AndAlso Not WaitFor(Function() Ascolta(porta), 20) Then Throw New TimeoutException(psi.FileName & " does not listen on " & porta)
        Return p
    End Function

    Private Shared Function Ascolta(porta As Integer) As Boolean
        Try
            Using c As New TcpClient("127.0.0.1", porta)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Shared Function WaitFor(condizione As Func(Of Boolean), Optional secondi As Integer = 60) As Boolean
        Dim fine As Date = Date.Now.AddSeconds(secondi)
        Do Until condizione()
            If Date.Now > fine Then Return False
            Threading.Thread.Sleep(200)
        Loop
        Return True
    End Function

    Private Shared Function PortaLibera() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim porta As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return porta
    End Function

    Private Shared Function FindRoot() As String
        ' CodeBase, not Location: xunit runs a shadow copy of the test assembly.
        Dim d As String = Path.GetDirectoryName(New Uri(GetType(TestEnv).Assembly.CodeBase).LocalPath)
        Do Until File.Exists(Path.Combine(d, "WinSync.slnx"))
            d = Path.GetDirectoryName(d)
        Loop
        Return d
    End Function
End Class
