Imports System.Text.RegularExpressions
Imports System.Net.Mail
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32

Public Module SetupHelpers

    ''' <summary>
    ''' With Firma 100 the package file is dati\pack100 and GetPackageDrs reads the table named
    ''' step100.
    ''' </summary>
    Public Const Firma As Integer = 100
    Public Const SezPlugin As String = "plug100"

    Public Const SEZ_ProxySettings As String = "ProxySettings"
    Public Const KEY_ProxyUrl As String = "ProxyUrl"
    Public Const KEY_ProxyPort As String = "ProxyPort"
    Public Const KEY_ProxyUsr As String = "ProxyUser"
    Public Const KEY_ProxyPwd As String = "ProxyPwd"

    Public NomeFileConfig As String = Path.Combine(Application.StartupPath, "WinSync.config")

    ''' <summary>
    ''' Gestore del file di configurazione (.ini) dell'agent
    ''' </summary>
    Public OptSet As New clsIni("")
    ''' <summary>
    ''' Http stays Nothing until InitAll runs, so every web call below needs InitAll first.
    ''' </summary>
    Public Http As clsHttpHelper

    ''' <summary>
    ''' IDcontratto and _IDpc are filled from the defaults section by InitAll, while _IDtoken is set
    ''' only by InitSyncSystem.
    ''' </summary>
    Private IDcontratto As String
    Private _IDpc As Integer
    Private _IDtoken As String
    ''' <summary>
    ''' Being public, _OnLine can be set to False from outside, which makes the next web call open a
    ''' new session.
    ''' </summary>
    Public _OnLine As Boolean

#Region "Got req. from belrinor repo"
    ''' <summary>
    ''' Legge un info del package belrinor
    ''' </summary>
    Public Function GetPackageKey(TagKey As String) As String
        Dim FileName As String = PackageInfoFile()
        Dim Ds As New DataSet
        If Not File.Exists(FileName) Then
            Return String.Empty
        End If
        Try
            Ds.ReadXml(FileName)
            ' TagKey names a column of the first row of the first table. A missing table, row or
            ' column gives an empty string, and so does a DBNull cell through Convert.ToString.
            Return CvType.SafeString(Ds.Tables(0).Rows(0)(TagKey), "")
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Legge le righe del package belrinor
    ''' </summary>
    Public Function GetPackageDrs() As DataRowCollection
        Dim FileName As String = PackageInfoFile()
        Dim Ds As New DataSet
        If Not File.Exists(FileName) Then
            Return Nothing
        End If
        Try
            Ds.ReadXml(FileName)
            ' Callers must test for Nothing, which comes back when the file is absent or has no
            ' table step100.
            Return Ds.Tables("step" & Firma.ToString).Rows
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Restituisce il percorso del file info del package belrinor
    ''' </summary>
    Public Function PackageInfoFile() As String
        Return Path.Combine(LocalCache(), "pack" & Firma.ToString)
    End Function

    ''' <summary>
    ''' Scrive un info del package belrinor
    ''' </summary>
    Public Sub WritePackageKey(TagKey As String, Value As String)
        Dim Fname As String = Path.Combine(LocalCache(), "pack" & Firma.ToString)
        ' A missing file is not created here, so the write is skipped without notice.
        If Not File.Exists(Fname) Then Return
        Dim Ds As New DataSet
        Try
            Ds.ReadXml(Fname)
            ' TagKey must already be a column, or the assignment throws and the catch leaves the
            ' file as it was. WriteSchema keeps the column types for the next ReadXml.
            Ds.Tables(0).Rows(0)(TagKey) = Value
            Ds.WriteXml(Fname, XmlWriteMode.WriteSchema)
        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Must run before any web or package-setting call. OptSet is replaced first because
    ''' http_handle, used on the next line, reads the new OptSet.
    ''' </summary>
    Sub InitAll()

        OptSet = New clsIni(NomeFileConfig)
        Http = New clsHttpHelper(http_handle())
        IDcontratto = CvType.SafeString(OptSet.GetSettings("defaults", "idcontratto", ""), "")
        ' A missing or non-numeric idpc becomes 0 and is still sent as pc=0.
        _IDpc = CvType.SafeInt(OptSet.GetSettings("defaults", "idpc", ""), 0)

    End Sub

    ''' <summary>
    ''' Legge il path per on-line
    ''' </summary>
    Function http_handle() As String
        Return OptSet.GetSettings("defaults", "http_handle", "")
    End Function

    Public Function debug_level() As Integer
        ' A missing or non-numeric debug_level gives 0.
        Return CvType.SafeInt(OptSet.GetSettings("defaults", "debug_level", ""), 0)
    End Function

    ''' <summary>
    ''' Restituisce la cartella locale di cache
    ''' </summary>
    Public Function LocalCache() As String
        Return Path.Combine(Application.StartupPath, "dati")
    End Function

    ''' <summary>
    ''' Restituisce la cartella locale dei log
    ''' </summary>
    Public Function LocalLog() As String
        Return Path.Combine(Application.StartupPath, "logs")
    End Function

    Public Function LocalRsyncCmd() As String
        Dim ret As String = OptSet.GetSettings("defaults", "rsync_path", "").Replace("$p", Application.StartupPath).Replace("/", "\")
        If ret.Length = 0 Then
            ret = Path.Combine(Application.StartupPath, "rsync\rsync.exe")
        End If
        ' The test is case-sensitive, so a folder such as "C:\tools" becomes "C:\tools\rsync.exe",
        ' while "C:\tools\RSYNC.EXE" would also get the suffix appended.
        If ret.IndexOf("\rsync.exe") < 0 Then ret = ret & "\rsync.exe"
        Return ret
    End Function

    Public Function LocalRsyncRepo() As String
        ' The repo folder sits beside rsync.exe, by default <startup>\rsync\repo.
        Return Path.Combine(Path.GetDirectoryName(LocalRsyncCmd()), "repo")
    End Function

    Public Function LocalRsyncPath() As String
        Return Path.GetDirectoryName(LocalRsyncCmd())
    End Function

    '
    ' Remove invalid characters for a file or folder name
    '
    Function RemoveSpecialChars(ByVal strPath As String) As String
        ' Every invalid file-name character becomes "_". On Windows this includes the backslash
        ' and the colon, so a whole path is flattened: "C:\a" gives "C__a".
        Dim regexInvalidChars As String = "[" & Regex.Escape(New String(Path.GetInvalidFileNameChars())) & "]"

        Dim reg As Regex = New Regex(regexInvalidChars, RegexOptions.Compiled Or RegexOptions.Singleline Or RegexOptions.CultureInvariant)

        Return reg.Replace(strPath, "_")
    End Function


#Region "Gestione sincronizzazione su web service"

    ''' <summary>
    ''' Inizializza la sincronia web-service
    ''' </summary>
    Private Function InitSyncSystem() As Boolean
        ' The session request carries no token. Only a reply starting with "500:" brings one.
        Dim ret As String = Http.HttpGet("id=" & IDcontratto & "&pc=" & _IDpc.ToString)
        Dim Ar As String()
        If ret.StartsWith("500:") Then  'routine di lancio ossia da sistema
            ' "500:abc;x;y" splits into three fields and gives the token "abc". With fewer fields
            ' the session stays offline and the earlier _IDtoken is left as it was.
            Ar = ret.Substring(4).Split(";"c)
            If Ar.Length < 3 Then
                _OnLine = False
                Return False
            End If
            _IDtoken = Ar(0)
            _OnLine = True
            Return _OnLine
        Else
            _OnLine = False
            _IDtoken = ""
            Return _OnLine
        End If
    End Function

    ''' <summary>
    ''' The session opens lazily and is retried on each call while offline, and an empty string
    ''' comes back if it still fails. Dati is appended as is, so it must begin with "&amp;".
    ''' </summary>
    Public Function HttpDataLink(Dati As String) As String
        If Not _OnLine Then
            _OnLine = InitSyncSystem()
        End If
        If Not _OnLine Then Return String.Empty
        Return Http.HttpGet("t=" & _IDtoken & "&pc=" & _IDpc.ToString & Dati)
    End Function

    Public Function HttpDataLinkPost(ParAdd As String, Dati As String) As String
        If Not _OnLine Then
            _OnLine = InitSyncSystem()
        End If
        If Not _OnLine Then Return String.Empty
        ' ParAdd extends the query string, which here begins with "?", and Dati is handed to
        ' HttpPost separately.
        Return Http.HttpPost("?t=" & _IDtoken & "&pc=" & _IDpc.ToString & ParAdd, Dati)
    End Function

    ''' <summary>
    ''' Restituisce il produttore del link
    ''' </summary>
    Public Function BuildRedirectHandle(dati As String) As String
        If Not _OnLine Then
            _OnLine = InitSyncSystem()
        End If
        If Not _OnLine Then Return String.Empty
        ' The tick count makes each URL distinct, so no cached reply is reused. dati must begin
        ' with "&".
        Return http_handle() & "?c=901" & dati & "&t=" & _IDtoken & "&nocache=" & DateTime.Now().Ticks.ToString()
    End Function

#End Region


    Public Function GetBelrinorDir() As String
        Try
            ' The key is opened read-only under HKEY_LOCAL_MACHINE, and a missing key gives an
            ' empty string.
            Dim SubReg As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Weldenia srl\Belrinor", False)
            If SubReg Is Nothing Then
                Return String.Empty
            End If
            Dim strPath As String = CStr(SubReg.GetValue("PathName", ""))
            SubReg.Close()
            Return strPath
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Restitusce vero se c'è un sistema Belrinor
    ''' </summary>
    Public Function IsBelrinorDirOk(Optional BelrinorPath As String = "") As Boolean
        ' An empty argument falls back to the registry path. A folder counts only when
        ' inst\config.srv exists in it.
        If BelrinorPath.Length = 0 Then BelrinorPath = GetBelrinorDir()
        If BelrinorPath.Length > 0 AndAlso File.Exists(Path.Combine(BelrinorPath, "inst\config.srv")) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Codifica una stringa
    ''' </summary>
    Public Function EncryptString(strToEncrypt As String) As String
        Try
            ' This is Base64 of the ASCII bytes, so "hi" gives "aGk=". Characters outside ASCII
            ' become "?" and do not round-trip.
            Return Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(strToEncrypt))
        Catch
            Return strToEncrypt
        End Try
    End Function

    ''' <summary>
    ''' Decodifica una stringa codificata con la funzione EncryptString
    ''' </summary>
    Public Function DecryptString(encrString As String) As String
        Try
            ' Input that is not valid Base64 comes back unchanged, so "hi", whose length is not a
            ' multiple of four, passes straight through.
            Dim b As Byte() = Convert.FromBase64String(encrString)
            Return System.Text.Encoding.ASCII.GetString(b)
        Catch
            Return encrString
        End Try
    End Function

End Module
