''' <summary>
''' Logs in to an HTTP control server through clsHttpHelper, loads the job list and server settings,
''' and builds rsync command lines for program updates, shared data, backups, uploads and restores.
''' Each constructor calls Restart, which gets a session token from InitSyncSystem and then fills
''' the private settings fields through RefreshTasks. Every command builder reads those fields.
''' Later requests send the token as "t=", and a reply counts as successful only when it starts with
''' "001:". The builders share path helpers that put the rsync user in front of the host, add the
''' "::" or ":/" server suffix, turn drive paths into /cygdrive form and quote paths that contain
''' spaces. Test4Stop and ConfigurazioneScaduta count calls against the polling interval so the
''' caller can decide when to stop or reload.
''' </summary>
Public Class clsCommPrc
    Private Const VersioneATTESA As String = "1.0.1.11"
    Public IDsync As Integer = 0
    ''' <summary>
    ''' Holds the jobs parsed from "200:" entries in RefreshTasks. It is cleared at the start of
    ''' each refresh, and Jobs exposes its list.
    ''' </summary>
    Private lstSyncs As New ListJobSync(Me)
    Private Http As clsHttpHelper
    Private _NeedUpdate As Boolean = False
    ''' <summary>
    ''' Filled from the second field of the SendCliInfo reply. The numeric values must match what
    ''' the server sends.
    ''' </summary>
    Public Enum BlockStatus
        NoBlock = 0
        NoAggiornamenti = 1
        NoBackup = 2
        NoTutto = 3
    End Enum
    Private _ClientBlock As BlockStatus = BlockStatus.NoBlock
    Public Event InitToken(Token As String, MsgError As String)
    Public ReadOnly Property ClientStopped() As BlockStatus
        Get
            Return _ClientBlock
        End Get
    End Property
    Public ReadOnly Property NeedUpdate() As Boolean
        Get
            Return _NeedUpdate
        End Get
    End Property
    Private _VersioneServer As String
    Public Property VersioneServer() As String
        Get
            Return _VersioneServer
        End Get
        Set(ByVal value As String)
            _VersioneServer = value
        End Set
    End Property
    ''' <summary>
    ''' Reads a shared counter on JobSync, so the value covers every instance and not only this one.
    ''' </summary>
    Public Function ProcessCount() As Integer
        Return JobSync.ProcessRunning
    End Function

    Private _PollingConfig As Integer
    Public Property PollingConfig() As Integer
        Get
            Return _PollingConfig
        End Get
        Set(ByVal value As Integer)
            _PollingConfig = value
        End Set
    End Property
    Private _bSendRSyncOutput As Boolean
    Public Property SendRSyncOutput() As Integer
        Get
            Return _bSendRSyncOutput
        End Get
        Set(ByVal value As Integer)
            _bSendRSyncOutput = value
        End Set
    End Property
    Private _RemoteBackupServer As String = ""
    Public Property RemoteBackupServer() As String
        Get
            Return _RemoteBackupServer
        End Get
        Set(ByVal value As String)
            _RemoteBackupServer = value
        End Set
    End Property

    Private _UrlRsyncServer As String = ""
    Public Property UrlRsync() As String
        Get
            Return _UrlRsyncServer
        End Get
        Set(ByVal value As String)
            _UrlRsyncServer = value
        End Set
    End Property
    Private _TipoAuth As Integer
    Public Property TipoAuth() As Integer
        Get
            Return _TipoAuth
        End Get
        Set(ByVal value As Integer)
            _TipoAuth = value
        End Set
    End Property
    Private _LocalBackupPathSaggio As String = ""
    Private _LocalBackupPathRoot As String = ""
    Public Property LocalBackupPathRoot() As String
        Get
            Return _LocalBackupPathRoot
        End Get
        Set(ByVal value As String)
            _LocalBackupPathRoot = value
        End Set
    End Property
    Private _LocalRepository As String = ""
    Public Property LocalRepository() As String
        Get
            Return _LocalRepository
        End Get
        Set(ByVal value As String)
            _LocalRepository = value
        End Set
    End Property

    Private _RemoteRepositoryRoot As String = ""
    Public Property RemoteRepository() As String
        Get
            Return _RemoteRepositoryRoot
        End Get
        Set(ByVal value As String)
            _RemoteRepositoryRoot = value
        End Set
    End Property

    Private _RemoteBackupRoot As String = ""
    Public Property RemoteBackupRoot() As String
        Get
            Return _RemoteBackupRoot
        End Get
        Set(ByVal value As String)
            _RemoteBackupRoot = value
        End Set
    End Property
    Private _IDcontratto As String = ""
    Public Property IDcontratto() As String
        Get
            Return _IDcontratto
        End Get
        Set(ByVal value As String)
            _IDcontratto = value
        End Set
    End Property
    Private _IDpc As Integer
    Public Property IDpc() As Integer
        Get
            Return _IDpc
        End Get
        Set(ByVal value As Integer)
            _IDpc = value
        End Set
    End Property
    Private _IDtoken As String
    Public Property IDtoken() As String
        Get
            Return _IDtoken
        End Get
        Set(ByVal value As String)
            _IDtoken = value
        End Set
    End Property
    Private _OnLine As Boolean
    Public Property OnLine() As Boolean
        Get
            Return _OnLine
        End Get
        Set(ByVal value As Boolean)
            _OnLine = value
        End Set
    End Property
    Private _OpzioniAggPrg As String = ""
    Public Property OpzioniAggPrg() As String
        Get
            Return _OpzioniAggPrg
        End Get
        Set(ByVal value As String)
            _OpzioniAggPrg = value
        End Set
    End Property
    Private _OpzioniBackup As String = ""
    Public Property OpzioniBackup() As String
        Get
            Return _OpzioniBackup
        End Get
        Set(ByVal value As String)
            _OpzioniBackup = value
        End Set
    End Property
    Private _RemoteUrlDatiVari As String = ""
    Public Property RemoteUrlDatiVari() As String
        Get
            Return _RemoteUrlDatiVari
        End Get
        Set(ByVal value As String)
            _RemoteUrlDatiVari = value
        End Set
    End Property
    ''' <summary>
    ''' Replaced by the first field of a "202:0" entry. The value becomes 100 when that field does
    ''' not parse.
    ''' </summary>
    Private _Tentativi As Integer = 10
    Public Property Tentativi() As Integer
        Get
            Return _Tentativi
        End Get
        Set(ByVal value As Integer)
            _Tentativi = value
        End Set
    End Property
    Private _NumTickCount As Integer = 0
    ''' <summary>
    ''' Reading this property increments the counter, so each read counts as one tick. Only Restart
    ''' and the setter bring it back down.
    ''' </summary>
    Public Property RunningTick() As Integer
        Get
            _NumTickCount += 1
            Return _NumTickCount
        End Get
        Set(ByVal value As Integer)
            _NumTickCount = value
        End Set
    End Property
    Private _MaxBanda As Integer = 0
    Public Property MaxBanda() As Integer
        Get
            Return _MaxBanda
        End Get
        Set(ByVal value As Integer)
            _MaxBanda = value
        End Set
    End Property
    ''' <summary>
    ''' True when any one of the three addresses is empty, so a single missing value is enough to
    ''' turn special data off.
    ''' </summary>
    Public ReadOnly Property SpecialDataDisabled() As Boolean
        Get
            Return RemoteUrlDatiVari.Length = 0 Or
                RemoteBackupServer.Length = 0 Or
                UrlRsync.Length = 0
        End Get
    End Property
    ''' <summary>
    ''' Each call adds one tick through RunningTick. With PollingConfig 600, the call that takes the
    ''' count to 601 returns True, and later calls keep returning True until Restart resets the
    ''' count.
    ''' </summary>
    Public Function ConfigurazioneScaduta() As Boolean
        Return RunningTick > (_PollingConfig)
    End Function
    Private _ssh_is_ok As Boolean
    Public Property ssh_is_ok() As Boolean
        Get
            Return _ssh_is_ok
        End Get
        Set(ByVal value As Boolean)
            _ssh_is_ok = value
        End Set
    End Property
    Private FlagServerErrato As Boolean = False
    Public Property ServerHttpErrato() As Boolean
        Get
            Return FlagServerErrato
        End Get
        Set(ByVal value As Boolean)
            FlagServerErrato = value
        End Set
    End Property
    ''' <summary>
    ''' Used as the threshold in Test4Stop only while PollingConfig is zero or negative.
    ''' </summary>
    Private _Polling4Stop As Integer = 30
    Public Property Polling4Stop() As Integer
        Get
            Return _Polling4Stop
        End Get
        Set(ByVal value As Integer)
            _Polling4Stop = value
        End Set
    End Property
    Private _NumTikPolling4Stop As Integer = 0

    ''' <summary>
    ''' Counts calls and returns True once the count passes the threshold, then starts again from
    ''' zero. With PollingConfig 600, the 601st call returns True. With PollingConfig 0, the
    ''' threshold is Polling4Stop, so with the default 30 the 31st call returns True.
    ''' </summary>
    Public Function Test4Stop() As Boolean
        _NumTikPolling4Stop += 1
        If _PollingConfig <= 0 Then
            If _NumTikPolling4Stop > _Polling4Stop Then
                _NumTikPolling4Stop = 0
                Return True
            Else
                Return False
            End If
        Else
            If _NumTikPolling4Stop > _PollingConfig Then
                _NumTikPolling4Stop = 0
                Return True
            Else
                Return False
            End If
        End If
    End Function
    Public Property NumTikTestStop() As Integer
        Get
            Return _NumTikPolling4Stop
        End Get
        Set(ByVal value As Integer)
            _NumTikPolling4Stop = value
        End Set
    End Property
    Public Property RemoteUploadServer As String = ""
    Public Property RemoteUploadRoot As String = ""
    ''' <summary>
    ''' Stores the contract id and PC number before Restart, because InitSyncSystem sends both in
    ''' its login request.
    ''' </summary>
    Public Sub New(ByVal Contratto As String, idPcNum As Integer)
        _IDcontratto = Contratto
        _IDpc = idPcNum
        Restart()
    End Sub
    Public Sub New()
        Restart()
    End Sub
    ''' <summary>
    ''' Builds a new HTTP helper and logs in again. The task refresh runs only after a successful
    ''' login, so OnLine stays False when the login fails.
    ''' </summary>
    Public Sub Restart()
        Http = New clsHttpHelper(g.http_handle)
        If InitSyncSystem() Then
            Log.Write("RESTART OK", "", Log.TipoErrore.Info)

            _LocalBackupPathSaggio = g.repo_path
            ' RefreshTasks sends _LocalBackupPathSaggio as the repo argument, so that field has to
            ' be set first.
            _OnLine = RefreshTasks()
            ' Assigned after RefreshTasks, so it overrides any data URL that a "202:0" entry
            ' supplied.
            _RemoteUrlDatiVari = g.varie_path
        End If
        Log.Write("RESTART GNEGNE", "", Log.TipoErrore.Info)
        ' Restarts the tick count that ConfigurazioneScaduta uses.
        _NumTickCount = 0
    End Sub
    ''' <summary>
    ''' Logs in with the contract id and PC number. It returns True only for a reply that starts
    ''' with "500:", has at least three ';' fields, and whose second field starts with
    ''' VersioneATTESA. In that case the first field becomes the token.
    ''' </summary>
    Private Function InitSyncSystem() As Boolean
        Dim DatiLogin As String = Http.HttpGet("id=" & IDcontratto & "&pc=" & _IDpc.ToString)
        Log.Write(">>> InitSyncSystem id=" & IDcontratto & "&pc=" & _IDpc.ToString, "", Log.TipoErrore.Info)
        ' Resets the session state first, so a failed login leaves no token and OnLine False.
        _NeedUpdate = False
        _OnLine = False
        _IDtoken = String.Empty
        FlagServerErrato = False
        ' An empty reply is flagged as a server problem and the function returns False.
        If DatiLogin.Length = 0 Then
            Log.Write("FlagServerErrato", "", Log.TipoErrore.Info)
            FlagServerErrato = True

        ElseIf DatiLogin.StartsWith("500:") Then
            ' The first four characters are removed before splitting. The first field is the token
            ' and the second is the server version string.
            Dim ris() As String = DatiLogin.Substring(4).Split(";")

            If ris.Length < 3 Then
                Log.Write("Errore inizializzando il sistema, formato risposta errato:" & DatiLogin, "", Log.TipoErrore.Info)
                Return False
            Else
                _VersioneServer = ris(1)
                ' A version mismatch sets NeedUpdate and keeps the client offline without storing
                ' the token.
                If ris(1).StartsWith(VersioneATTESA) = False Then
                    Log.Write("Errore inizializzando il sistema, server errato, attesa:" & VersioneATTESA & " trovata:" & ris(1), "", Log.TipoErrore.Info)
                    _NeedUpdate = True
                    Return False
                Else
                    _IDtoken = ris(0)
                    _OnLine = True

                    Log.Write("ONLINE", "", Log.TipoErrore.Info)
                    Return _OnLine
                End If
            End If
        Else
            ' Any other reply is logged both as HTML and as text, and the function returns False
            ' because OnLine was cleared above.
            FlagServerErrato = True
            Log.WriteHTMLdata(DatiLogin)
            Log.Write("Errore inizializzando il sistema:" & DatiLogin, "", Log.TipoErrore.Info)
            Return _OnLine
        End If
    End Function
    ''' <summary>
    ''' Sends command 9 with the current token. Returns False when offline, when the reply does not
    ''' start with "001:", or when the request throws.
    ''' </summary>
    Public Function ClearToken() As Boolean
        Dim cmd As New System.Text.StringBuilder
        Try
            If _OnLine = False Then Return False
            With cmd
                .Append("t=")
                .Append(_IDtoken)
                .Append("&c=9")
            End With
            Return Http.HttpGet(cmd.ToString).StartsWith("001:")
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends command 80 with the PC number and six machine and program details as m1 to m6. The
    ''' assembly version goes in m5.
    ''' </summary>
    Public Function SendCliInfo() As Boolean
        Dim cmd As New System.Text.StringBuilder
        Try
            If _OnLine = False Then Return False
            With cmd
                .Append("t=")
                .Append(_IDtoken)
                .Append("&c=80&pc=")
                .Append(_IDpc.ToString)
                .Append("&m1=")
                .Append(GetSpecialInfo.GetMacAddress)
                .Append("&m2=")
                .Append(GetSpecialInfo.GetHdPartitionSN)
                .Append("&m3=")
                .Append(GetSpecialInfo.GetCertificazioneWeldenia)
                .Append("&m4=")
                .Append(GetSpecialInfo.GetRivenditoreWeldenia)
                .Append("&m5=")
                .Append(System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString)
                .Append("&m6=")
                .Append(GetSpecialInfo.GetOSstamp)
            End With
            Dim rispostaServer As String = Http.HttpGet(cmd.ToString)
            Dim ris() As String = rispostaServer.Split(";")
            ' Split always returns at least one element, so the "001:" prefix is the condition
            ' that decides the result.
            If (ris.Length > 0) And rispostaServer.StartsWith("001:") Then
                ' Only a reply with a second ';' field changes ClientStopped. It is converted with
                ' CvType.SafeInt, with 0 as its second argument.
                If ris.Length > 1 Then _ClientBlock = CvType.SafeInt(ris(1), 0)

                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Replaces "$p" with the program folder before the conversion. For example, "$p\repo" under a
    ''' program folder on drive C ends up as a lower-case "/cygdrive/c/.../repo/".
    ''' </summary>
    Public Function ConvWinPath2CgwPath(Path2 As String) As String
        Return ExpandDriveCw(Path2.Replace("$p", Application.StartupPath), "c")
    End Function
    Public Function ConvWinPath2CgwPathInPar(Path2 As String) As String
        Return ExpandDriveCwInPar(Path2.Replace("$p", Application.StartupPath), "c")
    End Function
    Public Function LocalRsyncCmd() As String
        Return ApiciInPath(g.LocalRsyncCmd)
    End Function
    Public Function LocalSpecialData() As String
        Return g.repo_path
    End Function

    ''' <summary>
    ''' Downloads the task configuration with command 1. Entries are separated by '|' and fields by
    ''' ';'. "200:" entries become jobs, "201:1" to "201:4" set backup, update, output and upload
    ''' settings, and "202:0" sets general options. Returns False on any "998:" entry or exception,
    ''' and otherwise returns the result of Test4Allkeys.
    ''' </summary>
    Public Function RefreshTasks() As Boolean

        Try
            Dim DatiLogin As String = Http.HttpGet("t=" & _IDtoken & "&c=1&repo=" & _LocalBackupPathSaggio)
            If DatiLogin.StartsWith("998:") Then
                Log.Write("Errore:" & DatiLogin, "RefreshTasks", Log.TipoErrore.Info)
                Return False
            End If
            ' An entry that matches no known prefix is ignored.
            Dim datiSaggio() As String = DatiLogin.Split("|")
            ' The list is emptied before parsing, so a "998:" entry part-way through leaves only
            ' the jobs read before it.
            lstSyncs.Clear()
            For Each saggio In datiSaggio
                If saggio.StartsWith("998:") Then
                    Log.Write("ERRORE:" & saggio, "SETUP", Log.TipoErrore.Erro)

                    Return False
                ElseIf saggio.StartsWith("200:") Then
                    ' Passes the raw entry text, which ListJobSync turns into a job.
                    lstSyncs.Add(saggio)
                Else
                    ' Field 0 still holds the prefix, so settings start at index 1.
                    Dim Val() As String = Split(saggio, ";")
                    ' "201:1" sets the backup server, the remote backup root and the local backup
                    ' root. Fields 4 and 5 are the sync id and the auth type.
                    If saggio.StartsWith("201:1") Then
                        If Val.Length >= 5 Then
                            _RemoteBackupServer = Val(1)
                            _RemoteBackupRoot = Val(2)
                            _LocalBackupPathRoot = Val(3)
                            ' IDsync is taken only while it is still 0, so the first section that
                            ' carries one wins. A value that does not parse becomes 900.
                            If IDsync = 0 Then
                                If Integer.TryParse(Val(4), IDsync) = False Then
                                    IDsync = 900 'sicuro
                                End If
                            End If
                            ' Auth type 1 is used when field 5 is missing or does not parse. Each
                            ' section overwrites it, so the last section processed decides it.
                            If Val.Length < 6 OrElse Integer.TryParse(Val(5), _TipoAuth) = False Then
                                _TipoAuth = 1
                            End If
                        End If
                    ElseIf saggio.StartsWith("201:2") Then
                        ' "201:2" sets the rsync update server, the remote repository root and the
                        ' local repository, with the same sync-id and auth rules as "201:1".
                        If Val.Length >= 5 Then
                            _UrlRsyncServer = Val(1)
                            _RemoteRepositoryRoot = Val(2)
                            _LocalRepository = Val(3)
                            If IDsync = 0 Then
                                If Integer.TryParse(Val(4), IDsync) = False Then
                                    IDsync = 900 'sicuro
                                End If
                            End If
                            If Val.Length < 6 OrElse Integer.TryParse(Val(5), _TipoAuth) = False Then
                                _TipoAuth = 1
                            End If
                        End If
                    ElseIf saggio.StartsWith("201:3") Then
                        ' "201:3" turns block upload of rsync output on only when field 1 is
                        ' exactly "1".
                        If Val.Length >= 2 Then
                            _bSendRSyncOutput = IIf(Val(1) = "1", True, False)
                        End If
                    ElseIf saggio.StartsWith("201:4") Then
                        ' "201:4" sets the upload server and root. Here the sync id and auth type
                        ' sit one field earlier, in fields 3 and 4.
                        If Val.Length >= 4 Then
                            _RemoteUploadServer = Val(1)
                            _RemoteUploadRoot = Val(2)
                            If IDsync = 0 Then
                                If Integer.TryParse(Val(3), IDsync) = False Then
                                    IDsync = 900
                                End If
                            End If
                            If Val.Length < 5 OrElse Integer.TryParse(Val(4), _TipoAuth) = False Then
                                _TipoAuth = 1
                            End If
                        End If

                    ElseIf saggio.StartsWith("202:0") Then
                        ' "202:0" needs at least five fields. Field 1 is the retry count, field 2
                        ' the data URL, fields 3 and 4 the update and backup options, and fields 5
                        ' to 7 are optional.
                        If Val.Length >= 5 Then
                            _RemoteUrlDatiVari = Val(2)
                            If Integer.TryParse(Val(1), _Tentativi) = False Then
                                _Tentativi = 100
                            End If
                            _OpzioniAggPrg = Val(3)
                            _OpzioniBackup = Val(4)
                            ' The polling value is in minutes. It is raised to at least 10 and
                            ' then multiplied by 60. For example, "5" becomes 10 and then 600, and
                            ' a missing value also gives 600.
                            If Val.Length < 6 OrElse Integer.TryParse(Val(5), _PollingConfig) = False Then
                                _PollingConfig = 10
                            End If
                            If _PollingConfig < 10 Then
                                _PollingConfig = 10
                            End If
                            _PollingConfig *= 60
                            If Val.Length > 6 Then
                                If Integer.TryParse(Val(6), _MaxBanda) = False Then
                                    _MaxBanda = 0
                                End If
                            End If
                            ' An eighth field overrides any rsync URL set by "201:2", depending on
                            ' which entry comes later.
                            If Val.Length > 7 Then
                                _UrlRsyncServer = Val(7)
                            End If
                        End If
                    End If
                End If
            Next
            ' When no entry supplied an rsync URL, updates use the backup server.
            If _UrlRsyncServer.Length = 0 Then
                _UrlRsyncServer = _RemoteBackupServer
            End If
            Return Test4Allkeys()
        Catch ex As Exception
            Log.Write(ex.Message, "RefreshTasks", Log.TipoErrore.Info)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets ssh_is_ok and returns True, so a RefreshTasks run that reaches its end always reports
    ''' success.
    ''' </summary>
    Public Function Test4Allkeys() As Boolean
        _ssh_is_ok = True
        Return True
    End Function
    Public ReadOnly Property Jobs() As Generic.List(Of JobSync)
        Get
            Return lstSyncs.GetListJob
        End Get
    End Property

    ''' <summary>
    ''' The tick-based "nocache" value makes each URL different. The family defaults to 900.
    ''' </summary>
    Public Function BuildRedirectHandle(ByVal id_redire As String, Optional ByVal famiglia As Integer = 900) As String
        Return g.http_handle & "?nocache=" & Date.Now.Ticks.ToString & "&c=" & famiglia.ToString & "&r=" & id_redire & "&t=" & _IDtoken
    End Function
    Private Function Encode2Hex(ByVal valore As String) As String
        Return valore
    End Function
    ''' <summary>
    ''' When SendRSyncOutput is on, posts Dati in blocks of up to 512 KiB as command 50, numbered
    ''' from 1. It then sends command 51 with the next block number to mark the end. Each request is
    ''' retried up to g.max_numTrials times, with g.retry_timeout between tries, and any block that
    ''' never gets "001:" makes the function return False.
    ''' </summary>
    Public Function SendToHttpResponse(ByVal Dati As String, Optional ByVal idTipoRisorsa As Integer = 1, Optional ByVal idRisorsa As Integer = 1, Optional ByVal LastRsyncExitCode As Integer = 0, Optional ByVal Tag As Integer = 0) As Boolean
        Dim Start As Integer = 0
        Dim numBlock As Integer = 1
        Dim c As Integer = 50
        Dim m As String = ""
        If _bSendRSyncOutput Then
            ' The condition uses <=, so an empty Dati still posts one empty block. For 1,200,000
            ' characters, the posts are 524,288, 524,288 and 151,424 characters, and the end
            ' notice carries b=4.
            While Start <= Dati.Length
                For t = 1 To g.max_numTrials
                    m = Http.HttpPost("t=" & _IDtoken & "&b=" & numBlock & "&c=" & c.ToString & "&r=" & idTipoRisorsa.ToString & "&i=" & idRisorsa.ToString & "&e=" & LastRsyncExitCode.ToString, Encode2Hex(Dati.Substring(Start, IIf(Dati.Length - Start > 512 * 1024, 512 * 1024, Dati.Length - Start))))
                    If m.StartsWith("001:") Then
                        Exit For
                    Else
                        Log.Write("[Tentativo " & t & "] fallito. c=" & c.ToString & " - " & m, "", Log.TipoErrore.Info)
                        Threading.Thread.Sleep(g.retry_timeout)
                    End If
                Next
                ' m holds the last reply, so this test tells whether the retry loop ended with a
                ' success.
                If m.StartsWith("001:") = False Then
                    Log.Write("Impossibile notificare:" & m & " blocco:" & numBlock.ToString & "-" & idTipoRisorsa.ToString & "-" & idRisorsa.ToString, "AggiornaProgrammi", Log.TipoErrore.Info)
                    Return False
                End If
                numBlock += 1
                Start += (512 * 1024)
            End While
        End If
        ' This end notice is sent even when block posting is off. In that case b=1.
        For t = 1 To g.max_numTrials
            m = Http.HttpGet("t=" & _IDtoken & "&c=" & (c + 1).ToString & "&r=" & idTipoRisorsa.ToString & "&i=" & idRisorsa.ToString & "&e=" & LastRsyncExitCode.ToString & "&b=" & numBlock.ToString)
            If m.StartsWith("001:") Then
                Exit For
            Else
                Log.Write("[Tentativo " & t & "] fallito. c=" & (c + 1).ToString & " - " & m, "", Log.TipoErrore.Info)
                Threading.Thread.Sleep(g.retry_timeout)
            End If
        Next
        If m.StartsWith("001:") = False Then
            Log.Write("Impossibile notificare fine:" & m & " blocchi:" & numBlock.ToString & "-" & idTipoRisorsa.ToString & "-" & idRisorsa.ToString, "AggiornaProgrammi", Log.TipoErrore.Info)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Builds the command that pulls the shared data folder into LocalSpecialData. The source is
    ''' the data URL under the contract id. A local or UNC source has its folder created and is
    ''' converted to /cygdrive form.
    ''' </summary>
    Public Function getCmdAggiornaDatiVari() As String
        Dim drvLetterCW As String = ExpandDriveCw(LocalSpecialData, "c")
        Dim targetData As String
        Dim cmd As New System.Text.StringBuilder(BuildPathServerComune)
        If IsLocalUrl(_RemoteUrlDatiVari) Then
            ' A drive-letter data URL replaces the server prefix completely instead of being
            ' appended to it.
            If _RemoteUrlDatiVari.Substring(1, 1) = ":" Then
                cmd.Length = 0
                cmd.Append(_RemoteUrlDatiVari)
            Else
                cmd.Append(IIf((_RemoteUrlDatiVari.StartsWith("/") Or _RemoteUrlDatiVari.StartsWith("\")), _RemoteUrlDatiVari.Substring(1), _RemoteUrlDatiVari))
            End If
            ' For a local source, the contract id is joined with a backslash and the folder is
            ' created before the path is converted.
            targetData = JoinBarre(cmd.ToString, IDcontratto, "\")
            If Not System.IO.Directory.Exists(targetData) Then
                System.IO.Directory.CreateDirectory(targetData)
            End If
            targetData = ExpandDriveCw(targetData, "c")
        Else
            cmd.Append(IIf((_RemoteUrlDatiVari.StartsWith("/") Or _RemoteUrlDatiVari.StartsWith("\")), _RemoteUrlDatiVari.Substring(1), _RemoteUrlDatiVari))
            ' For a remote source, the contract folder is joined with '/' after the conversion.
            targetData = JoinBarre(ExpandDriveCw(cmd.ToString, "c"), IDcontratto, "/")
        End If
        Return LocalRsyncCmd() & " -avuzb --delete --partial " & targetData & " " & drvLetterCW
    End Function

    ''' <summary>
    ''' Builds the rsync command that updates a job's program folder from the update server or a
    ''' local repository. CustomSrc that starts with a slash goes before the module, and otherwise
    ''' after it. With repository "repo" and module "m", "/x" gives "repo/x/m/" and "x" gives
    ''' "repo/m/x/".
    ''' </summary>
    Public Function getCmdAggiornaProgrammiParteComune(job As JobSync, Optional CustomOptions As String = "",
                                                       Optional CustomSrc As String = "",
                                                       Optional CustomDst As String = "") As String
        Dim targetSRC As String
        Dim targetDST As String
        ' BuildPathServerComune adds the user and the "::" or ":/" suffix. A local or UNC server
        ' address stays as it is.
        Dim cmd As New System.Text.StringBuilder(BuildPathServerComune(_UrlRsyncServer.Trim))
        If Not IsLocalUrl(cmd.ToString) Then
            AppendPathToSb(cmd, _RemoteRepositoryRoot.Trim)
            If CustomSrc.Length > 0 AndAlso (CustomSrc.StartsWith("/") Or CustomSrc.StartsWith("\")) Then AppendPathToSb(cmd, CustomSrc.Trim)
            AppendPathToSb(cmd, job.Modulo.Trim)
            If CustomSrc.Length > 0 AndAlso Not (CustomSrc.StartsWith("/") Or CustomSrc.StartsWith("\")) Then AppendPathToSb(cmd, CustomSrc.Trim)
            ' The trailing slash makes rsync copy the folder's contents rather than the folder
            ' itself.
            If Not cmd.ToString.EndsWith("/") Then cmd.Append("/")
            targetSRC = cmd.ToString
        Else
            ' A drive-letter repository root replaces the server prefix.
            If _RemoteRepositoryRoot.Substring(1, 1) = ":" Then
                cmd.Length = 0
                cmd.Append(_RemoteRepositoryRoot.Trim)
            Else
                AppendPathToSb(cmd, _RemoteRepositoryRoot.Trim)
            End If
            If CustomSrc.Length > 0 AndAlso (CustomSrc.StartsWith("/") Or CustomSrc.StartsWith("\")) Then AppendPathToSb(cmd, CustomSrc.Trim)
            If job.Modulo.Length > 0 Then AppendPathToSb(cmd, job.Modulo.Trim)
            If CustomSrc.Length > 0 AndAlso Not (CustomSrc.StartsWith("/") Or CustomSrc.StartsWith("\")) Then AppendPathToSb(cmd, CustomSrc.Trim)
            targetSRC = ExpandDriveCw(cmd.ToString, "c")
        End If

        ' This also creates the destination folder when it is missing.
        targetDST = BuildDestinazioneAggiornamenti(job, CustomDst)
        ' Without custom options, the defaults are used. Otherwise itemize, archive, verbose,
        ' compress and partial are added when absent. Each check matches only an option that is
        ' followed by a space.
        If CustomOptions.Length = 0 Then
            CustomOptions = "-avzi --delete --partial"
        Else

            If (CustomOptions.IndexOf("-i ") < 0 And CustomOptions.IndexOf("--itemize-changes ") < 0) Then CustomOptions &= " -i "
            If (CustomOptions.IndexOf("-a ") < 0 And CustomOptions.IndexOf("--archive ") < 0) Then CustomOptions &= " --archive "
            If (CustomOptions.IndexOf("-v ") < 0 And CustomOptions.IndexOf("--verbose ") < 0) Then CustomOptions &= " --verbose "
            If (CustomOptions.IndexOf("-z ") < 0 And CustomOptions.IndexOf("--compress ") < 0) Then CustomOptions &= " --compress "
            If CustomOptions.IndexOf("--partial ") < 0 Then CustomOptions &= " --partial "
        End If
        Dim bkDir As String = ""
        ' A positive RelBetaOnLine keeps replaced files under the backup path in Modulo/RepoVers/.
        If job.RelBetaOnLine > 0 Then
            bkDir = "--backup --backup-dir=" & ApiciInPath(ExpandDriveCw(g.repo_bk_path, "c") & job.Modulo & "/" & job.RepoVers & "/")
        End If
        ' The parts are joined in this order: rsync executable, options, bandwidth limit,
        ' filter-file options, extra update options, auth options, backup dir, source, then the
        ' quoted /cygdrive destination.
        Return LocalRsyncCmd() & " " & CustomOptions & " " & _
            IIf(_MaxBanda > 0, "--bwlimit=" & _MaxBanda.ToString & " ", "") & _
            Test2AddFilters(job) & _
            ConvWinPath2CgwPathInPar(_OpzioniAggPrg) & " " &
            OpzioniSicurezza() & bkDir & " " & targetSRC & " " & ApiciInPath(ExpandDriveCw(targetDST, "c"))
    End Function
    ''' <summary>
    ''' Appends one CRLF-terminated line to the step file for this signature.
    ''' </summary>
    Public Function WriteStep4Plugin(ByVal dati As String, ByVal firma As Integer) As Boolean
        System.IO.File.AppendAllText(FileNameStep4Plugin(firma), dati & vbCrLf)
        Return True
    End Function
    ''' <summary>
    ''' Starts a new step file that contains only the "#&lt;firma&gt;;start;" header line.
    ''' </summary>
    Public Function ResetStep4Plugin(ByVal firma As Integer) As Boolean
        Dim nf = FileNameStep4Plugin(firma)
        If System.IO.File.Exists(nf) Then
            System.IO.File.Delete(nf)
        End If
        WriteStep4Plugin("#" & firma.ToString & ";start;", firma)
    End Function
    ''' <summary>
    ''' The step file is named after the number followed by "x.pax", in the program folder.
    ''' </summary>
    Public Function FileNameStep4Plugin(ByVal firma As Integer) As String
        Return System.IO.Path.Combine(Application.StartupPath, firma.ToString & "x.pax")
    End Function
    ''' <summary>
    ''' Returns the local folder for a job's update, made from LocalRepository and Modulo. It
    ''' creates the folder when it can and only logs when it cannot.
    ''' </summary>
    Public Function BuildDestinazioneAggiornamenti(job As JobSync, Optional CustomDst As String = "") As String
        Dim targetDST As String = JoinBarre(_LocalRepository.Trim, job.Modulo.Trim, "\")
        ' A bare drive root such as "D:" or "D:\", or a path with ".." after the first character,
        ' is replaced by the program folder's "repo" folder plus the module.
        If targetDST.Length <= 3 And Mid(targetDST, 2, 1) = ":" Or targetDST.IndexOf("..") > 0 Then
            Dim newTarget As String = System.IO.Path.Combine(System.IO.Path.Combine(Application.StartupPath, "repo"), job.Modulo)
            Dim yMsg = "ATTENZIONE: per motivi di sicurezza la destinazione programmata :" & targetDST & " verrà modificata in " & newTarget
            Log.Write(yMsg, "", Log.TipoErrore.Info)
            targetDST = newTarget
        End If
        ' An empty or slash-only target becomes a fixed folder named after IDaggio.
        If targetDST = "\" Or targetDST = "/" Or targetDST = "" Then
            targetDST = "\rootpath\prg" & job.IDaggio.ToString
        End If
        ' Relative targets are placed under the program folder. Path.Combine returns a rooted
        ' second argument unchanged, so a path that starts with a backslash keeps its form.
        If Not (targetDST.StartsWith("\\") Or Mid(targetDST, 2, 2) = ":\") Then
            targetDST = System.IO.Path.Combine(Application.StartupPath, targetDST)
        End If
        ' A leading slash is removed from CustomDst so that Path.Combine appends it instead of
        ' treating it as rooted.
        If CustomDst.Length > 0 Then
            targetDST = System.IO.Path.Combine(targetDST.Trim, IIf(CustomDst.StartsWith("/") Or CustomDst.StartsWith("\"), CustomDst.Substring(1), CustomDst.Trim))
        End If
        Try
            If Not System.IO.Directory.Exists(targetDST) Then
                System.IO.Directory.CreateDirectory(targetDST)
            End If
        Catch ex As Exception
            Dim yMsg = "Errore in accesso alla dir programmi:" & targetDST & " " & ex.Message
            Log.Write(yMsg, "", Log.TipoErrore.Info)
        End Try
        Return targetDST
    End Function

    ''' <summary>
    ''' Wraps a path in double quotes only when it contains a space and has no quote yet.
    ''' </summary>
    Private Function ApiciInPath(ByVal strpath As String) As String
        If strpath.IndexOf(" ") >= 0 Then
            If strpath.IndexOf("""") < 0 Then
                Return """" & strpath & """"
            End If
        End If
        Return strpath
    End Function
    ''' <summary>
    ''' Appends one path segment to sb with a separator. An absolute drive path longer than three
    ''' characters replaces the whole builder. No separator is added after "/", "\" or "::", and a
    ''' leading slash on the segment is dropped. For example, "user@host::" plus "mod" gives
    ''' "user@host::mod".
    ''' </summary>
    Private Sub AppendPathToSb(ByRef sb As System.Text.StringBuilder, ByVal PathAdd As String, Optional ByVal Separatore As String = "/")
        If PathAdd.Length > 0 Then
            If PathAdd.Length > 3 AndAlso PathAdd.Substring(1, 2) = ":\" Then
                sb.Length = 0
                sb.Append(PathAdd)
                Exit Sub
            End If
            ' An empty builder does not end with a separator, so the first segment gets a leading
            ' '/'. For example, "a" then "b" gives "/a/b".
            If Not (sb.ToString.EndsWith("/") Or sb.ToString.EndsWith("\") Or sb.ToString.EndsWith("::")) Then sb.Append(Separatore)
            sb.Append(IIf(PathAdd.StartsWith("/") Or PathAdd.StartsWith("\"), PathAdd.Substring(1), PathAdd))
        End If
    End Sub
    ''' <summary>
    ''' Builds the backup command for pathInclude and also returns, through cmdBkParte1, the same
    ''' options without source and destination. DestinazioneRemotaListaDir receives one remote path
    ''' for each level of the included folder. Returns an empty string when the local target folder
    ''' cannot be created.
    ''' </summary>
    Public Overloads Function getCmdBackup(job As JobSync, ByVal pathInclude As String,
                                           ByVal listPathExclude As Generic.List(Of String),
                                           ByRef DestinazioneRemotaListaDir As List(Of String), ByRef cmdBkParte1 As String) As String
        Dim cmd As String = ""
        Dim targetSRC As String
        Dim targetDST As String
        Dim incrbkBack As String = ""
        DestinazioneRemotaListaDir.Clear()
        ' Job types 2, 3, 5 and 6 with auth type 1 or 2 send the copy under the local backup root
        ' to the remote server. Every other case copies pathInclude into a local folder.
        Dim isRestoreLike4Param As Boolean = (job.TipoJob = 2 Or job.TipoJob = 3 Or job.TipoJob = 5 Or job.TipoJob = 6) And (TipoAuth = 1 Or TipoAuth = 2)
        ' For "C:\Data\Docs", the drive is removed and the splits give the cumulative paths
        ' "/Data" and "/Data/Docs".
        Dim listServPath() As String = GetPathWithoutDrive(pathInclude).Split({"\"c, "/"c})
        Dim differenzialeBK = New System.Text.StringBuilder()
        For Each Sp As String In listServPath
            If Sp.Length > 0 Then
                AppendPathToSb(differenzialeBK, Sp)
                DestinazioneRemotaListaDir.Add(differenzialeBK.ToString)
            End If
        Next
        ' Without a local backup root, the job's service path becomes the target.
        If _LocalBackupPathRoot.Length = 0 Then
            Dim yMsg = "La path di backup locale non è stata specificata. la copia non verrà compressa."
            Log.Write(yMsg, "getCmdBackupParteComune", Log.TipoErrore.Erro)
            targetDST = job.ServicePath
        Else
            ' The source here is the copy under the local backup root and the bkpRemoto_root
            ' folder, not pathInclude itself.
            If isRestoreLike4Param Then
                Dim cmd1 As New System.Text.StringBuilder
                cmd1.Append(_LocalBackupPathRoot)
                AppendPathToSb(cmd1, g.bkpRemoto_root)
                AppendPathToSb(cmd1, GetPathWithoutDrive(pathInclude))
                incrbkBack = cmd1.ToString

                'BKP extra prima della condivisione
                cmd1.Length = 0
                cmd1.Append(BuildPathServerComune(_RemoteBackupServer.Trim))
                AppendPathToSb(cmd1, _RemoteBackupRoot.Trim)
                If _IDcontratto.Length > 0 Then
                    AppendPathToSb(cmd1, _IDcontratto)
                    ' The level paths get the server, backup root and contract prefix only when a
                    ' contract id exists. For example, ".../contract" plus "/Data" gives
                    ' ".../contract/Data" in /cygdrive form.
                    For ix = 0 To DestinazioneRemotaListaDir.Count - 1
                        DestinazioneRemotaListaDir(ix) = cmd1.ToString & DestinazioneRemotaListaDir(ix)
                        DestinazioneRemotaListaDir(ix) = ExpandDriveCw(DestinazioneRemotaListaDir(ix), "c")
                    Next

                    AppendPathToSb(cmd1, GetPathWithoutDrive(pathInclude))
                End If
                targetDST = cmd1.ToString
            Else
                Dim cmd1 As New System.Text.StringBuilder
                cmd1.Append(_LocalBackupPathRoot)
                AppendPathToSb(cmd1, g.bkpLocale_root)
                AppendPathToSb(cmd1, GetPathWithoutDrive(pathInclude))
                targetDST = cmd1.ToString
            End If
        End If
        ' A local target is created with backslashes only when both g.CommandUser and
        ' g.CommandPassword are empty.
        If Not isRestoreLike4Param = True Then
            If g.CommandUser.Length = 0 And g.CommandPassword.Length = 0 Then
                targetDST = targetDST.Replace("/", "\").Trim
                If Not System.IO.Directory.Exists(targetDST) Then
                    Try
                        System.IO.Directory.CreateDirectory(targetDST)
                    Catch ex As Exception
                        Dim yMsg = "Errore in accesso alla dir destinazione backup locale:" & targetDST & " " & ex.Message
                        Log.Write(yMsg, "", Log.TipoErrore.Info)
                        Return ""
                    End Try
                End If
            End If
        End If
        targetDST = ExpandDriveCw(targetDST, "c")
        'relativo incrementale oppure completo
        If job.TipoJob = 4 Or job.TipoJob = 5 Then
            ' For job types 4 and 5, pending changes are written to a list file and passed as
            ' --files-from, so rsync copies only those files.
            If ModificheOnLine(job) Then
                cmd = " --files-from=" & NomeListaOnLine(job, True) & " "
            End If
        End If
        ' The first-part command uses chmod ugo=rwX and omits source and destination. The full
        ' command uses u=rwX for the remote case.
        cmdBkParte1 = LocalRsyncCmd() & IIf(isRestoreLike4Param, " -avrz --delete --partial --chmod=ugo=rwX ",
             " -avrz --delete --partial --no-p --no-g --chmod=ugo=rwX ") &
            IIf(_MaxBanda > 0, "--bwlimit=" & _MaxBanda.ToString & " ", "") &
            ConvWinPath2CgwPathInPar(_OpzioniAggPrg) & " " &
            cmdExcludePart(pathInclude, listPathExclude) & cmd & IIf(isRestoreLike4Param, OpzioniSicurezza, "")

        ' The source is the local backup copy in the remote case and pathInclude otherwise. Both
        ' are converted to /cygdrive form and quoted.
        Return LocalRsyncCmd() & IIf(isRestoreLike4Param, " -avrz --delete --partial --chmod=u=rwX ",
             " -avrz --delete --partial --no-p --no-g ") &
            IIf(_MaxBanda > 0, "--bwlimit=" & _MaxBanda.ToString & " ", "") &
            ConvWinPath2CgwPathInPar(_OpzioniAggPrg) & " " &
            cmdExcludePart(pathInclude, listPathExclude) & cmd & IIf(isRestoreLike4Param, OpzioniSicurezza, "") &
        IIf(isRestoreLike4Param, ApiciInPath(ExpandDriveCw(incrbkBack, "c")), ApiciInPath(ExpandDriveCw(pathInclude, "c"))) & " " & ApiciInPath(targetDST)
    End Function
    ''' <summary>
    ''' Builds the command that copies the job's service path to the upload server under Modulo. The
    ''' remote path is held in targetSRC. DestinazioneRemotaListaDir receives one remote path for
    ''' each level of the module path, and cmdParte1 receives the options without paths.
    ''' </summary>
    Public Function getCmdUpload(job As JobSync, ByRef DestinazioneRemotaListaDir As List(Of String), ByRef cmdParte1 As String) As String
        Dim targetSRC As String
        Dim targetDST As String = ""
        DestinazioneRemotaListaDir.Clear()
        job.Modulo = job.Modulo.Replace("\", "/").Trim
        Dim cmd2 As String = ""
        ' Backslashes were turned into '/' just above, so splitting on '/' alone finds every
        ' level.
        Dim listServPath() As String = GetPathWithoutDrive(job.Modulo).Split("/")
        Dim differenzialeBK = New System.Text.StringBuilder()
        For Each Sp As String In listServPath
            If Sp.Length > 0 Then
                AppendPathToSb(differenzialeBK, Sp)
                DestinazioneRemotaListaDir.Add(differenzialeBK.ToString)
            End If
        Next

        Dim dd = New System.Text.StringBuilder

        'BKP extra prima della condivisione

        targetDST = job.ServicePath
        dd.Length = 0
        ' The level paths get the upload server and root prefix before the module itself is
        ' appended.
        dd.Append(BuildPathServerComune(RemoteUploadServer.Trim))
        AppendPathToSb(dd, RemoteUploadRoot.Trim)
        For ix = 0 To DestinazioneRemotaListaDir.Count - 1
            DestinazioneRemotaListaDir(ix) = dd.ToString & DestinazioneRemotaListaDir(ix)
            DestinazioneRemotaListaDir(ix) = ExpandDriveCw(DestinazioneRemotaListaDir(ix), "c")
        Next

        ' dd now ends with the full module path, which becomes the remote destination.
        AppendPathToSb(dd, GetPathWithoutDrive(job.Modulo))
        targetSRC = dd.ToString

        targetSRC = ExpandDriveCw(targetSRC, "c")
        ' The bandwidth limit is followed by a space only when it is present, and OpzioniSicurezza
        ' supplies the auth part.
        cmdParte1 = LocalRsyncCmd() & " -avrz --delete --partial --perms --chmod=ugo=rwX " &
            IIf(_MaxBanda > 0, "--bwlimit=" & _MaxBanda.ToString, "") & " " & OpzioniSicurezza()

        ' job.UploadRsyncParams is inserted as given, so its options are added to the fixed set.
        Return LocalRsyncCmd() & " -avrz --delete --partial --perms " & job.UploadRsyncParams & " " &
            IIf(_MaxBanda > 0, "--bwlimit=" & _MaxBanda.ToString, "") & " " &
            OpzioniSicurezza() & " " &
            ApiciInPath(ExpandDriveCw(targetDST, "c")) & " " &
            ApiciInPath(targetSRC)
    End Function
    ''' <summary>
    ''' Turns each exclusion that lies under iPath into a path relative to it. For iPath "C:\Data\"
    ''' and "C:\Data\Temp", the cut starts at 8 and gives " --exclude=Temp/". Exclusions that do not
    ''' contain iPath, ignoring case, are skipped.
    ''' </summary>
    Private Function cmdExcludePart(ByVal iPath As String, ByVal ePath As Generic.List(Of String)) As String
        Dim cmd = " "
        If iPath.EndsWith("\") Then
            iPath = iPath.Substring(0, iPath.Length - 1)
        End If
        ' The one extra character skips the separator after iPath.
        Dim cutStart = iPath.Length + 1
        For Each ex As String In ePath
            Dim indexOff = ex.IndexOf(iPath, StringComparison.OrdinalIgnoreCase)
            If indexOff <> -1 Then
                Dim CldPatn = ApiciInPath(ex.Substring(indexOff + cutStart)).Replace("\", "/").Trim
                If Not CldPatn.EndsWith("/") Then CldPatn &= "/"
                cmd &= " --exclude=" & CldPatn
            End If
        Next
        cmd &= " "
        Return cmd
    End Function

    ''' <summary>
    ''' Keeps the exclude and include files for a job in step with the server. Command 705 returns a
    ''' check value. Both lists are downloaded with command 704 when that value differs from the
    ''' cached one or when either file is missing. Any failure, including a reply shorter than four
    ''' characters, returns False.
    ''' </summary>
    Public Function GetIncludeExcludeBackup(job As JobSync) As Boolean
        Try
            Dim PathExFile As String = MyUniqueIdFile("ex", job)
            Dim PathInFile As String = MyUniqueIdFile("inc", job)
            Dim cliPath As String = MyUniqueIdFile("ck", job)
            Dim updatechk As Boolean = True
            Dim rispo As String = Http.HttpGet("t=" & _IDtoken & "&c=705&ir=" & job.IDaggio)
            Dim serverCheck As String = rispo.Substring(4).Replace(";", "").Trim
            ' The cached value is compared only when the cache file exists and the server answered
            ' "001:". Otherwise the lists are downloaded.
            If System.IO.File.Exists(cliPath) And rispo.StartsWith("001:") Then
                updatechk = CvType.SafeInt(System.IO.File.ReadAllText(cliPath), 0) <> CvType.SafeInt(serverCheck, 0)
            End If
            If Not updatechk Then
                updatechk = Not System.IO.File.Exists(PathExFile) Or Not System.IO.File.Exists(PathInFile)
            End If
            ' Old files are deleted first, so a list the server returns as empty leaves no file
            ' and Test2AddFilters leaves that option out.
            If updatechk Then
                If System.IO.File.Exists(PathExFile) Then System.IO.File.Delete(PathExFile)
                If System.IO.File.Exists(PathInFile) Then System.IO.File.Delete(PathInFile)
                Dim rispoExFile As String = String.Empty
                For trc = 1 To g.max_numTrials
                    rispoExFile = Http.HttpGet("t=" & _IDtoken & "&c=704&ie=e&ir=" & job.IDaggio)
                    If rispoExFile.StartsWith("001:") Then
                        Exit For
                    Else
                        Log.Write("[Tentativo " & trc & "] fallito. c=704 incl - " & rispoExFile, "", Log.TipoErrore.Info)
                        Threading.Thread.Sleep(g.retry_timeout)
                    End If
                Next
                If rispoExFile.StartsWith("001:") = False Then Return False
                ' A body of two characters or fewer after the prefix is treated as empty, and the
                ' file is split on line feeds.
                If rispoExFile.Substring(4).Trim.Length > 2 Then
                    System.IO.File.WriteAllLines(PathExFile, rispoExFile.Substring(4).Trim.Split(Chr(10)))
                End If
                Dim rispoInFile As String = String.Empty
                For trc = 1 To g.max_numTrials
                    rispoInFile = Http.HttpGet("t=" & _IDtoken & "&c=704&ie=i&ir=" & job.IDaggio)
                    If rispoInFile.StartsWith("001:") Then
                        Exit For
                    Else
                        Log.Write("[Tentativo " & trc & "] fallito. c=704 excl - " & rispoInFile, "", Log.TipoErrore.Info)
                        Threading.Thread.Sleep(g.retry_timeout)
                    End If
                Next
                If rispoInFile.StartsWith("001:") = False Then Return False
                If rispoInFile.Substring(4).Trim.Length > 2 Then
                    System.IO.File.WriteAllLines(PathInFile, rispoInFile.Substring(4).Trim.Split(Chr(10)))
                End If
            End If
            ' The check value is saved only after both lists are handled, so a failed download
            ' leads to a new attempt on the next call.
            System.IO.File.WriteAllText(cliPath, serverCheck)
            Return True
        Catch ex As Exception
            Log.Write(ex.Message, "GetIncludeExcludeBackup", Log.TipoErrore.Erro)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Fetches the exclude and include lists into the given lists, with the same retries. Empty
    ''' lines are dropped. Returns False for a Nothing job, leaving both lists empty, or when either
    ''' request never gets "001:".
    ''' </summary>
    Public Function GetIncludeExcludeBackupSaggio(job As JobSync, ByRef incl As Generic.List(Of String), ByRef escl As Generic.List(Of String)) As Boolean
        incl.Clear()
        escl.Clear()
        If job Is Nothing Then Return False
        Dim esclData As String = ""
        Dim inclData As String = ""
        For trc = 1 To g.max_numTrials
            esclData = Http.HttpGet("t=" & _IDtoken & "&c=704&ie=e&ir=" & job.IDaggio)
            If esclData.StartsWith("001:") Then
                Exit For
            Else
                Log.Write("[Tentativo " & trc & "] fallito. c=704 excl - " & esclData, "", Log.TipoErrore.Info)
                Threading.Thread.Sleep(g.retry_timeout)
            End If
        Next
        If esclData.StartsWith("001:") = False Then Return False
        ' Lines are split on line feed only, so a carriage return stays at the end of each line.
        Dim ListaExl As String() = esclData.Substring(4).Split(Chr(10))
        For Each Line4 As String In ListaExl
            If Line4.Length > 0 Then
                escl.Add(Line4)
            End If
        Next
        For trc = 1 To g.max_numTrials
            inclData = Http.HttpGet("t=" & _IDtoken & "&c=704&ie=i&ir=" & job.IDaggio)
            If inclData.StartsWith("001:") Then
                Exit For
            Else
                Log.Write("[Tentativo " & trc & "] fallito. c=704 incl - " & inclData, "", Log.TipoErrore.Info)
                Threading.Thread.Sleep(g.retry_timeout)
            End If
        Next
        If inclData.StartsWith("001:") = False Then Return False
        Dim ListaIncl As String() = inclData.Substring(4).Split(Chr(10))
        For Each Line3 As String In ListaIncl
            If Line3.Length > 0 Then
                incl.Add(Line3)
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Writes the job's pending file list to its list file and clears the pending set. A second
    ''' call without new changes returns False.
    ''' </summary>
    Private Function ModificheOnLine(job As JobSync) As Boolean
        Try
            If job.GetNumeroModifiche < 1 Then Return False
            System.IO.File.WriteAllText(NomeListaOnLine(job), job.GetElencoFilesModificati(True))
            job.ClearModificheOnLine()
            Return True
        Catch ex As Exception
            Log.Write(ex.Message, "ModificheOnLine", Log.TipoErrore.Erro)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' The relative form is written into rsync commands and is resolved from the shell's current
    ''' folder. The absolute form is used when writing the file.
    ''' </summary>
    Private Function NomeListaOnLine(job As JobSync, Optional pathRelativoSync As Boolean = False) As String
        If Not pathRelativoSync Then
            Return System.IO.Path.Combine(g.LocalRsyncRepo, "tck" & job.IDaggio & ".inc")
        Else
            Return "./repo/tck" & job.IDaggio & ".inc"
        End If
    End Function
    ''' <summary>
    ''' Builds a restore command. With ListOnly, it builds a --list-only command that has only a
    ''' source. The source is the remote backup under contract and module, or the local backup root
    ''' plus module. The destination is the service path, the local backup root for type 3, or
    ''' _DestAlternativa when given.
    ''' </summary>
    Public Function getRestoreParteComune(job As JobSync, Optional ListOnly As Boolean = True,
                                Optional _OpzioniAggPrg2 As String = "", Optional _DestAlternativa As String = "") As String
        Dim mytargetSRC As New System.Text.StringBuilder()
        Dim targetDST As String
        Dim cmd As New System.Text.StringBuilder
        ' Unlike getCmdBackup, type 6 is not part of the remote case.
        Dim remoto As Boolean = (job.TipoJob = 2 Or job.TipoJob = 3 Or job.TipoJob = 5) And (TipoAuth = 1 Or TipoAuth = 2)

        If remoto Then
            cmd.Append(BuildPathServerComune(_RemoteBackupServer.Trim))
            AppendPathToSb(cmd, _RemoteBackupRoot.Replace("\", "/").Trim)
            ' The contract id is added as its own folder with slashes on both sides.
            If _IDcontratto.Length > 0 Then
                If cmd.ToString.EndsWith("/") = False Then cmd.Append("/")
                cmd.Append(_IDcontratto)
                cmd.Append("/")
            End If
            AppendPathToSb(cmd, job.Modulo.Replace("\", "/").Trim)
            If cmd.ToString.EndsWith("/") = False Then cmd.Append("/")
            mytargetSRC.Append(cmd.ToString)
            If _DestAlternativa.Length = 0 Then
                ' A remote type-3 restore goes to the local backup root plus module, and goes
                ' straight to the service path when no root is set.
                If job.TipoJob = 3 Then
                    If _LocalBackupPathRoot.Length = 0 Then
                        Dim yMsg = "La path di backup locale non è stata specificata. il ripristino avverrà direttamente."
                        Log.Write(yMsg, "getRestoreParteComune", Log.TipoErrore.Erro)
                        targetDST = ExpandDriveCw(job.ServicePath, "c")
                    Else
                        Dim EndsBr As String = _LocalBackupPathRoot.Replace("\", "/")
                        If Not EndsBr.EndsWith("/") Then EndsBr &= "/"
                        targetDST = ExpandDriveCw(EndsBr & job.Modulo.Replace("\", "/").Trim, "c")
                    End If
                Else
                    targetDST = ExpandDriveCw(job.ServicePath, "c")
                End If
            Else
                targetDST = ExpandDriveCw(_DestAlternativa, "c")
            End If
        Else
            ' In the local case, a missing local or UNC backup root is created first. A failure is
            ' only logged.
            If IsLocalUrl(_LocalBackupPathRoot.Trim) Then
                If Not System.IO.Directory.Exists(_LocalBackupPathRoot.Trim) Then
                    Try
                        System.IO.Directory.CreateDirectory(_LocalBackupPathRoot.Trim)
                    Catch ex As Exception
                        Dim yMsg = "Errore in accesso alla dir backup locale:" & _LocalBackupPathRoot & " " & ex.Message
                        Log.Write(yMsg, "", Log.TipoErrore.Info)
                    End Try
                End If
            End If
            mytargetSRC.Append(ExpandDriveCw(_LocalBackupPathRoot.Trim, "c"))
            ' A module given as a local or UNC path replaces the backup root as the source.
            If IsLocalUrl(job.Modulo) Then
                mytargetSRC.Length = 0
                mytargetSRC.Append(ExpandDriveCw(job.Modulo.Trim, "c"))
            Else
                AppendPathToSb(mytargetSRC, job.Modulo.Trim)
            End If
            If mytargetSRC.ToString.EndsWith("/") = False Then mytargetSRC.Append("/")
            If _DestAlternativa.Length = 0 Then
                targetDST = ExpandDriveCw(job.ServicePath, "c")
            Else
                targetDST = ExpandDriveCw(_DestAlternativa, "c")
            End If

        End If
        ' Only the remote case adds the auth options.
        If ListOnly Then
            Return LocalRsyncCmd() & " -av --list-only " & IIf(_MaxBanda > 0, "--bwlimit=" & _MaxBanda.ToString, "") &
                ConvWinPath2CgwPathInPar(_OpzioniAggPrg2) & " " & IIf(remoto, OpzioniSicurezza(), "") &
                ApiciInPath(mytargetSRC.ToString)
        Else
            Return LocalRsyncCmd() & " -avzr --delete --partial " & IIf(_MaxBanda > 0, "--bwlimit=" & _MaxBanda.ToString, "") &
                ConvWinPath2CgwPathInPar(_OpzioniAggPrg2) & " " & IIf(remoto, OpzioniSicurezza(), "") &
                ApiciInPath(mytargetSRC.ToString) & " " & ApiciInPath(ExpandDriveCw(targetDST, "c"))
        End If

    End Function
    ''' <summary>
    ''' Adds --exclude-from and --files-from only for the filter files that exist. The options use
    ''' the relative path form.
    ''' </summary>
    Private Function Test2AddFilters(job As JobSync) As String
        Dim cmd As New System.Text.StringBuilder
        If System.IO.File.Exists(MyUniqueIdFile("ex", job)) Then
            cmd.Append(" --exclude-from=")
            cmd.Append(MyUniqueIdFile("ex", job, True))
            cmd.Append(" ")
        End If
        If System.IO.File.Exists(MyUniqueIdFile("inc", job)) Then
            cmd.Append(" --files-from=")
            cmd.Append(MyUniqueIdFile("inc", job, True))
            cmd.Append(" ")
        End If
        Return cmd.ToString
    End Function
    ''' <summary>
    ''' The file name combines prefix, job type and IDaggio. For example, "ex", 1 and 42 give
    ''' "ex_1_42.txt" under the repo folder.
    ''' </summary>
    Private Function MyUniqueIdFile(ByVal prefix As String, ByVal job As JobSync, Optional pathRelativoSync As Boolean = False) As String
        If pathRelativoSync Then
            Return String.Format("./repo/{0}_{1}_{2}.txt", prefix, job.TipoJob, job.IDaggio)
        Else
            Return String.Format("{0}/{1}_{2}_{3}.txt", g.LocalRsyncRepo(), prefix, job.TipoJob, job.IDaggio)
        End If

    End Function
#Region " internal function "
    ''' <summary>
    ''' An empty string counts as local. Otherwise a path is local when it is UNC or has a colon as
    ''' its second character.
    ''' </summary>
    Private Function IsLocalUrl(ByVal Url As String) As Boolean
        If Url.Length < 1 Then Return True
        Return Url.StartsWith("\\") Or Mid(Url, 2, 1) = ":"
    End Function
    ''' <summary>
    ''' Turns a server address into an rsync prefix. For example, "host" becomes "user@host::" with
    ''' auth type 1 and "user@host:/" with auth type 2. An empty argument uses the rsync URL.
    ''' </summary>
    Private Function BuildPathServerComune(Optional ByVal UrlServer As String = "") As String
        If UrlServer.Length = 0 Then
            UrlServer = _UrlRsyncServer
        End If
        Dim cmd As New System.Text.StringBuilder(AppendUsernameIf(UrlServer))
        ' Auth type 3 only makes sure there is a trailing backslash.
        If _TipoAuth = 3 Then
            If cmd.ToString.EndsWith("\") = False Then
                cmd.Append("\")
            End If
        Else
            ' Removes any existing "::/", ":/", "::" or ":" ending before the suffix for the auth
            ' type is added.
            If cmd.ToString.EndsWith("::/") Then
                cmd.Remove(cmd.Length - 3, 3)
            End If
            If cmd.ToString.EndsWith(":/") Then
                cmd.Remove(cmd.Length - 2, 2)
            End If
            If cmd.ToString.EndsWith("::") Then
                cmd.Remove(cmd.Length - 2, 2)
            End If
            If cmd.ToString.EndsWith(":") Then
                cmd.Remove(cmd.Length - 1, 1)
            End If
            If _TipoAuth = 2 Then
                If cmd.ToString.EndsWith(":") = False Then
                    cmd.Append(":")
                End If
                If cmd.ToString.EndsWith("/") = False Then
                    cmd.Append("/")
                End If
            ElseIf _TipoAuth = 1 Then
                ' Together with the check above, this leaves exactly one "::" ending.
                If cmd.ToString.EndsWith(":") = False Then
                    cmd.Append("::")
                ElseIf cmd.ToString.EndsWith("::") = False Then
                    cmd.Append(":")
                End If
            End If
        End If
        Return cmd.ToString
    End Function
    ''' <summary>
    ''' Remote addresses get g.rsusername, or the contract id when that is empty, followed by "@".
    ''' Local ones are returned as they are.
    ''' </summary>
    Private Function AppendUsernameIf(ByVal RsyncServer As String) As String
        If IsLocalUrl(RsyncServer) Then
            Return RsyncServer
        Else
            Return IIf(g.rsusername.Length > 0, g.rsusername, g.idcontratto) & "@" & RsyncServer
        End If
    End Function
    ''' <summary>
    ''' Auth type 2 passes an ssh command with a key file named after the contract id in the repo
    ''' folder. Every other type uses a password file with that name and ".pwd".
    ''' </summary>
    Private Function OpzioniSicurezza() As String
        If _TipoAuth = 2 Then
            Dim cmdRet As String = String.Format(" -e '{0} -i {1}' ", ExpandDriveCw(g.RsyncDirectory) & "ssh", ExpandDriveCw(g.RsyncDirectory) & "repo/" & g.idcontratto)
            ' Host key checking is turned off only when g.strictHostKeyChecking is 0.
            Select Case g.strictHostKeyChecking
                Case 0
                    cmdRet = String.Format(" -e '{0} -i {1} -o StrictHostKeyChecking=no' ", ExpandDriveCw(g.RsyncDirectory) & "ssh", ExpandDriveCw(g.RsyncDirectory) & "repo/" & g.idcontratto)
                Case Else
                    cmdRet = String.Format(" -e '{0} -i {1}' ", ExpandDriveCw(g.RsyncDirectory) & "ssh", ExpandDriveCw(g.RsyncDirectory) & "repo/" & g.idcontratto)
            End Select
            Return cmdRet
        Else
            Return String.Format(" --password-file=./repo/{0}.pwd ", g.idcontratto)
        End If
    End Function
    Private Function PathRsyncPrgCw() As String
        Return ExpandDriveCw(g.RsyncDirectory)
    End Function
    ''' <summary>
    ''' Joins two parts with a single separator. A trailing slash on p1 sets the separator, then a
    ''' leading slash on p2, then the argument, then '/'. For example, "a/" and "\b" give "a/b".
    ''' </summary>
    Private Overloads Function JoinBarre(ByVal p1 As String, ByVal p2 As String, Optional slash As String = "") As String
        If p2.Length = 0 Then Return p1
        If p1.Length = 0 Then Return p2
        Dim p1s As String = ""
        Dim p2s As String = ""
        Dim ilastC As String = ""
        Dim ilastD As String = ""
        If p1.Length > 0 Then ilastC = p1.Substring(p1.Length - 1, 1)
        If p2.Length > 0 Then ilastD = p2.Substring(0, 1)

        If ilastC = "/" Or ilastC = "\" Then
            slash = ilastC
            p1s = p1.Substring(0, p1.Length - 1)
        Else
            p1s = p1
        End If
        If ilastD = "/" Or ilastD = "\" Then
            If slash.Length = 0 Then slash = ilastD
            p2s = p2.Substring(1)
        Else
            p2s = p2
        End If
        If slash.Length = 0 Then slash = "/"
        ' A local or UNC second part is returned alone. A p2 of only "/" becomes empty, which
        ' counts as local, so the result is empty.
        If IsLocalUrl(p2s) Then Return p2s
        Return p1s & slash & p2s
    End Function

    ''' <summary>
    ''' Turns a drive path into Cygwin form. "D:\Data\x" becomes "/cygdrive/d/data/x/" because the
    ''' drive letter in the path overrides drv. Other paths only get '/' separators. A trailing '/'
    ''' is added unless isFile is set.
    ''' </summary>
    Public Function ExpandDriveCw(ByVal MyPath As String, ByVal Optional drv As String = "c", Optional ByVal isFile As Boolean = False) As String
        If MyPath.Length = 0 Then Return MyPath
        If MyPath.Substring(1, 1) = ":" Then
            drv = MyPath.Substring(0, 1).ToLower
        End If
        ' The whole path is lower-cased on this branch, not only the drive letter.
        If MyPath.ToLower.StartsWith(drv & ":\") Then
            Dim str As String = MyPath.ToLower.Replace(drv & ":\", "/cygdrive/" & drv & "/").Replace("\", "/")
            Return IIf(str.EndsWith("/"), str, str & IIf(isFile, "", "/"))
        Else
            Return IIf(MyPath.EndsWith("/"), MyPath, MyPath & IIf(isFile, "", "/")).ToString.Replace("\", "/")
        End If
    End Function

    ''' <summary>
    ''' Works like ExpandDriveCw but trims the result and never adds a trailing slash, so that
    ''' values passed as options keep their form.
    ''' </summary>
    Public Function ExpandDriveCwInPar(ByVal MyPath As String, ByVal Optional drv As String = "c") As String
        If MyPath.Length = 0 Then Return MyPath
        If MyPath.Substring(1, 1) = ":" Then
            drv = MyPath.Substring(0, 1).ToLower
        End If
        If MyPath.ToLower.StartsWith(drv & ":\") Then
            Return MyPath.ToLower.Replace(drv & ":\", "/cygdrive/" & drv & "/").Replace("\", "/").Trim
        Else
            Return MyPath.Trim.Replace("\", "/")
        End If


    End Function

    ''' <summary>
    ''' Removes everything up to and including the first colon, so "C:\a\b" becomes "\a\b". A
    ''' leading "\\" or "//" is dropped from paths that have no colon.
    ''' </summary>
    Public Shared Function GetPathWithoutDrive(ByVal path As String) As String
        Dim indxSep As Integer = path.IndexOf(":"c) + 1
        If indxSep > 0 Then Return path.Substring(indxSep)
        If path.StartsWith("\\") Or path.StartsWith("//") Then
            Return path.Substring(2)
        Else
            Return path
        End If
    End Function

#End Region

End Class
