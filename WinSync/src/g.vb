''' <summary>
''' Centralizes the program's settings and its folder layout under the startup folder. Shared
''' accessors read values from the one shared OptSet object, always from the "defaults" section.
''' They turn numeric values into integers, expand "$p" to the startup folder and turn forward
''' slashes into backslashes. Several path accessors create their folder when it is missing, so
''' calling them has side effects on disk. Helper functions check that the required directories and
''' a mount-table file exist, show HTML text in a browser window, and convert strings to and from
''' Base64.
''' </summary>
Public Class g

    ''' <summary>
    ''' Setting names used as keys under the "defaults" section. DEF_ constants supply the fallback
    ''' values passed with some of them.
    ''' </summary>
    Public Const KEY_http_handle As String = "http_handle"
    Public Const KEY_rsync_path As String = "rsync_path"
    Public Const KEY_idcontratto As String = "idcontratto"
    Public Const KEY_rsusername As String = "rsusername"
    Public Const KEY_debug_level As String = "debug_level"
    Public Const KEY_maxNumTrials As String = "max_numTrials"
    Public Const DEF_maxNumTrials As Integer = 10
    Public Const KEY_retryTimeout As String = "retry_timeout"
    Public Const DEF_retryTimeout As Integer = 1
    Public Const KEY_idpc As String = "idpc"
    Public Const KEY_ssh_ok As String = "ssh_ok"
    Public Const KEY_strictHostKeyChecking As String = "strictHostKeyChecking"
    Public Const DEF_LevelOK As Integer = 10
    Public Const KEY_varie_path As String = "varie_path"
    Public Const KEY_repo_path As String = "repo_path"
    Public Const KEY_repo_bk As String = "repo_bk"
    Public Const KEY_ZipPasswd As String = "ZipPassword"

    Public Const KEY_bkpLocale_root As String = "bkpLocale_root"
    Public Const KEY_bkpRemoto_root As String = "bkpRemoto_root"

    Public Const KEY_cmd_usr As String = "cmd_usr"
    Public Const KEY_cmd_pwd As String = "cmd_pwd"

    ''' <summary>
    ''' Section name for the proxy options; the keys that follow it are not read anywhere in this
    ''' class.
    ''' </summary>
    Public Const SEZ_ProxySettings As String = "ProxySettings"
    Public Const KEY_ProxyUrl As String = "ProxyUrl"
    Public Const KEY_ProxyPort As String = "ProxyPort"
    Public Const KEY_ProxyUsr As String = "ProxyUser"
    Public Const KEY_ProxyPwd As String = "ProxyPwd"

    Public Const KEY_client As String = "client"
    Public Const KEY_pin As String = "pin"

    ''' <summary>
    ''' One shared settings object that every accessor below reads through. reloadConfig asks it to
    ''' reload its settings.
    ''' </summary>
    Public Shared OptSet As New clsIni("")

    ''' <summary>
    ''' Writes a fixed set of example values into "defaults", including a rsync path that starts
    ''' with "$p" so that it resolves under the startup folder.
    ''' </summary>
    Public Shared Sub WriteDummyConfig()
        OptSet.WriteSettings("defaults", KEY_rsync_path, "$p/rsync/rsync.exe")
        OptSet.WriteSettings("defaults", KEY_http_handle, "http://localhost/WelsaVio/svcinfosync.php")
        OptSet.WriteSettings("defaults", KEY_idcontratto, "u00000001X")
        OptSet.WriteSettings("defaults", KEY_rsusername, "u00000001X")
        OptSet.WriteSettings("defaults", KEY_debug_level, "2")
        OptSet.WriteSettings("defaults", KEY_idpc, "1")
        OptSet.WriteSettings("defaults", KEY_ssh_ok, "1")
    End Sub

    Public Shared Sub reloadConfig()
        OptSet.ReloadSettings()
    End Sub

    Public Shared Function client() As String
        Return OptSet.GetSettings("defaults", g.KEY_client, "")
    End Function

    Public Shared Function pin() As String
        Return OptSet.GetSettings("defaults", g.KEY_pin, "")
    End Function

    Public Shared Function debug_level() As Integer
        Return CvType.SafeInt(OptSet.GetSettings("defaults", g.KEY_debug_level, ""), 0)
    End Function

    Public Shared Function max_numTrials() As Integer
        Return CvType.SafeInt(OptSet.GetSettings("defaults", g.KEY_maxNumTrials, DEF_maxNumTrials), 0)

    End Function

    Public Shared Function retry_timeout() As Integer
        ' Scales the setting by 60000, turning minutes into milliseconds: the default 1 gives
        ' 60000, and 5 gives 300000.
        Return CvType.SafeInt(OptSet.GetSettings("defaults", g.KEY_retryTimeout, DEF_retryTimeout), 0) * 60000

    End Function

    Public Shared Function idpc() As Integer
        Return CvType.SafeInt(OptSet.GetSettings("defaults", g.KEY_idpc, ""), 0)
    End Function

    Public Shared Function idcontratto() As String
        Return OptSet.GetSettings("defaults", g.KEY_idcontratto, "")
    End Function

    Public Shared Function http_handle() As String
        Return OptSet.GetSettings("defaults", g.KEY_http_handle, "")
    End Function

    Public Shared Function rsusername() As String
        Return OptSet.GetSettings("defaults", g.KEY_rsusername, "")
    End Function

    Public Shared Function ZipPassw() As String
        Return OptSet.GetSettings("defaults", g.KEY_ZipPasswd, "")
    End Function

    Public Shared Function CommandUser() As String
        Return OptSet.GetSettings("defaults", g.KEY_cmd_usr, "")
    End Function

    Public Shared Function CommandPassword() As String
        Return OptSet.GetSettings("defaults", g.KEY_cmd_pwd, "")
    End Function

    Public Shared Function cfg_level_ok() As Integer
        ' Reads the ssh_ok key, falling back to 1, and returns it as an integer.
        Return CvType.SafeInt(OptSet.GetSettings("defaults", g.KEY_ssh_ok, 1), 0)
    End Function

    Public Shared Function strictHostKeyChecking() As Integer
        Return CvType.SafeInt(OptSet.GetSettings("defaults", g.KEY_strictHostKeyChecking, 0), 0)
    End Function

    Public Shared Function repo_path() As String
        ' The default folder is built before the setting is read, so an absent key still yields
        ' StartupPath\repo. The folder is created on every call if it is missing.
        Dim p As String = IO.Path.Combine(Application.StartupPath, "repo")
        p = OptSet.GetSettings("defaults", g.KEY_repo_path, p).Replace("$p", Application.StartupPath).Replace("/", "\")
        If Not IO.Directory.Exists(p) Then IO.Directory.CreateDirectory(p)
        Return p
    End Function

    Public Shared Function varie_path() As String
        Dim p As String = IO.Path.Combine(Application.StartupPath, "varie")
        p = OptSet.GetSettings("defaults", g.KEY_varie_path, p).Replace("$p", Application.StartupPath).Replace("/", "\")
        If Not IO.Directory.Exists(p) Then IO.Directory.CreateDirectory(p)
        Return p
    End Function

    Public Shared Function bkpLocale_root() As String
        Return OptSet.GetSettings("defaults", g.KEY_bkpLocale_root, "bkpLocale")
    End Function

    Public Shared Function bkpRemoto_root() As String
        Return OptSet.GetSettings("defaults", g.KEY_bkpRemoto_root, "bkpRemoto")
    End Function

    Public Shared Function repo_bk_path() As String
        ' The default folder name reuses the key text "repo_bk", so with no setting the path
        ' becomes StartupPath\repo_bk.
        Dim p As String = IO.Path.Combine(Application.StartupPath, g.KEY_repo_bk)
        p = OptSet.GetSettings("defaults", g.KEY_repo_bk, p).Replace("$p", Application.StartupPath).Replace("/", "\")
        If Not IO.Directory.Exists(p) Then IO.Directory.CreateDirectory(p)
        If Not p.EndsWith("/") Then p &= "/"
        Return p
    End Function

    Public Shared Function LocalRsyncCmd() As String
        ' Example: "$p/rsync" with startup folder C:\App becomes C:\App\rsync. The check below
        ' then turns it into C:\App\rsync\rsync.exe.
        Dim p As String = OptSet.GetSettings("defaults", g.KEY_rsync_path, "").Replace("$p", Application.StartupPath).Replace("/", "\")
        If p.Length = 0 Then
            p = IO.Path.Combine(Application.StartupPath, "rsync\rsync.exe")
        End If
        ' A value that names only a folder gets the executable name appended. The test is a plain,
        ' case-sensitive substring search for "\rsync.exe".
        If p.IndexOf("\rsync.exe") < 0 Then
            p = p & "\rsync.exe"
        End If
        Return p
    End Function

    Public Shared Function LocalRsyncPath() As String
        Return IO.Path.GetDirectoryName(LocalRsyncCmd())
    End Function

    Public Shared Function LocalRsyncRepo() As String
        ' The repo folder sits beside the resolved rsync.exe, so it moves whenever the rsync_path
        ' setting moves.
        Return IO.Path.Combine(IO.Path.GetDirectoryName(LocalRsyncCmd()), "repo")
    End Function

    Public Shared Function LocalCache() As String
        Return IO.Path.Combine(Application.StartupPath, "dati")
    End Function

    Public Shared Function LocalLog() As String
        Return IO.Path.Combine(Application.StartupPath, "logs")
    End Function
    Public Shared Function RsyncDirectory() As String
        Return IO.Path.Combine(Application.StartupPath, "rsync")
    End Function

    Public Shared Function etcDirectory() As String
        Return IO.Path.Combine(Application.StartupPath, "etc")
    End Function

    Public Shared Function authHostDirectory() As String
        Return IO.Path.Combine(Application.StartupPath, "home")
    End Function

    Public Shared Function AssicuraFsTab() As Boolean
        Try
            If Not AssicuraDir(etcDirectory()) Then
                Return False
            End If
            ' Overwrites etc\fstab on each call with a single Cygwin-style mount line for
            ' /cygdrive with the noacl option. Any failure, including when the etc folder cannot
            ' be created, returns False.
            IO.File.WriteAllText(IO.Path.Combine(etcDirectory(), "fstab"), "none /cygdrive cygdrive noacl 0 0")
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True when the folder already exists or is created. Creation failures are logged and
    ''' reported as False instead of being thrown.
    ''' </summary>
    Public Shared Function AssicuraDir(ByVal PathId As String) As Boolean
        Try
            If Not IO.Directory.Exists(PathId) Then
                IO.Directory.CreateDirectory(PathId)
            End If
            Return True
        Catch ex As Exception
            Dim t As String = "Impossibile creare la directory " & PathId
            Log.Write(t, "[AssicuraDir]", Log.TipoErrore.Erro)
            Return False
        End Try
    End Function

    Public Shared Function AssicuraStrutturaDirectory() As Boolean
        ' Uses And rather than AndAlso, so all four folders are attempted even after one fails.
        ' The result is True only if every one succeeds.
        Return AssicuraDir(LocalLog()) And AssicuraDir(LocalCache()) _
                            And AssicuraDir(LocalRsyncRepo()) And AssicuraDir(g.repo_bk_path())
    End Function

    Public Shared Function MostraErroreHttp(ByVal Testo As String) As Boolean
        ' Each call overwrites the same tmp\tmp.html file with the given text. The browser window
        ' is then pointed at that file, and FixUrl is set to the same path.
        Dim fileHtml As String = IO.Path.Combine(g.AppTempPath(), "tmp.html")
        IO.File.WriteAllText(fileHtml, Testo)
        Dim jb As New miniBrw
        With miniBrw
            .WindowState = FormWindowState.Maximized
            .WebBrowser.Navigate(fileHtml)
            .Text = ".: messaggio :."
            .FixUrl = fileHtml
            .Show()
        End With
    End Function

    Public Shared Function AppTempPath() As String
        ' Creates the tmp folder under the startup folder on demand and returns its path.
        Dim pth As String = IO.Path.Combine(Application.StartupPath, "tmp")
        If Not IO.Directory.Exists(pth) Then
            IO.Directory.CreateDirectory(pth)
        End If
        Return pth
    End Function


    Public Shared Function EncryptString(ByVal strToEncrypt As String) As String
        Try
            ' Converts the string to ASCII bytes, which maps any non-ASCII character to "?", and
            ' returns those bytes as Base64. If an exception occurs, the input is returned
            ' unchanged.
            Return Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(strToEncrypt))
        Catch ex As Exception
            Return strToEncrypt
        End Try
    End Function


    Public Shared Function DecryptString(ByVal encrString As String) As String
        Try
            ' Text that is not valid Base64 throws here and falls through to returning the input
            ' as given. Plain, unencoded values therefore pass through unchanged.
            Dim b() As Byte = Convert.FromBase64String(encrString)
            Return System.Text.Encoding.ASCII.GetString(b)
        Catch ex As Exception
            Return encrString
        End Try
    End Function



End Class
