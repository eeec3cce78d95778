' Holds the plugin's shared state: settings read from WinSync.config through OptSet, small XML
' key/value files under the dati folder, local rsync paths, and an HTTP session with a remote
' handle. InitAll must run first, because it builds OptSet and Http and loads the contract id, pc
' id and saggio flag. HttpDataLink and BuildRedirectHandle open the session lazily through
' InitSyncSystem, which stores the token and _OnLine flag they reuse. Registry helpers read and
' write the Belrinor install path.
Imports System.Text

Friend Module SyncModule
    ''' <summary>
    ''' Appended to package file and table names, so the default package file is dati\pack100 and
    ''' its tables are plg100 and step100.
    ''' </summary>
    Public Const Firma As Integer = 100
    Public Const SezPlugin As String = "plug100"
    Public Const SEZ_ProxySettings As String = "ProxySettings"
    Public Const KEY_ProxyUrl As String = "ProxyUrl"
    Public Const KEY_ProxyPort As String = "ProxyPort"
    Public Const KEY_ProxyUsr As String = "ProxyUser"
    Public Const KEY_ProxyPwd As String = "ProxyPwd"


    Public Http As clsHttpHelper
    Public NomeFileConfig As String = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "WinSync.config")
    Public OptSet As clsIni = New clsIni("")

    Public bSaggio As Boolean
    Private IDcontratto As String

    Function contratto() As String
        Return IDcontratto
    End Function

    Private _IDpc As Integer
    Private _IDtoken As String

    ''' <summary>
    ''' While False, the next HttpDataLink or BuildRedirectHandle call retries the handshake.
    ''' </summary>
    Public _OnLine As Boolean

    ''' <summary>
    ''' Reads one column of row 0 of the first table in the package file; a missing file, missing
    ''' column or unreadable file gives an empty string, as does a null value through SafeString.
    ''' </summary>
    Function GetPackageKey(ByVal TagKey As String, Optional ByVal tagFile As String = "pack") As String
        Dim sPackagePath As String = SyncModule.PackageInfoFile(tagFile)
        Dim Ds As New DataSet
        If Not IO.File.Exists(sPackagePath) Then Return ""

        Try
            Ds.ReadXml(sPackagePath)
            Return CvType.SafeString(Ds.Tables(0).Rows(0).Item(TagKey), "")
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of table step100, or Nothing when the file is missing or unreadable; an
    ''' absent table makes the property access throw, which also yields Nothing.
    ''' </summary>
    Function GetPackageDrs(Optional ByVal tagFile As String = "pack") As DataRowCollection
        Dim sPackagePath As String = SyncModule.PackageInfoFile(tagFile)
        Dim Ds As New DataSet
        If Not IO.File.Exists(sPackagePath) Then Return Nothing

        Try
            Ds.ReadXml(sPackagePath)
            Return Ds.Tables("step" & SyncModule.Firma.ToString).Rows
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Function PackageInfoFile(Optional ByVal tag As String = "pack") As String
        Return System.IO.Path.Combine(SyncModule.LocalCache, tag & Firma.ToString)
    End Function


    Sub WritePackageKey(ByVal TagKey As String, ByVal Value As String, Optional ByVal tagFile As String = "pack")

        Dim sPackagePath As String = SyncModule.PackageInfoFile(tagFile)
        Dim drx As DataRow


        Dim Ds As New DataSet
        ' The first write creates a one-row table plg100 whose id column holds "setup plugin:100",
        ' so the read below finds a row 0 to extend.
        If Not IO.File.Exists(sPackagePath) Then
            Dim Dsx As New DataSet
            Dim sTableName As String = "plg" & SyncModule.Firma.ToString
            With Dsx
                .Tables.Add(sTableName)
                .Tables(sTableName).Columns.Add("id", GetType(String))
            End With

            drx = Dsx.Tables(sTableName).NewRow
            With drx
                .BeginEdit()
                .Item("id") = "setup plugin:" & SyncModule.Firma
                .EndEdit()
            End With
            Dsx.Tables(sTableName).Rows.Add(drx)

            Dsx.WriteXml(sPackagePath, XmlWriteMode.WriteSchema)
            Dsx = Nothing
        End If


        Try
            Ds.ReadXml(sPackagePath)
            ' A key seen for the first time becomes a new String column; the whole file is then
            ' rewritten with its schema, and any failure is silently ignored.
            If Not SyncModule.isItemPresent(Ds.Tables(0).Rows(0), TagKey) Then _
               Ds.Tables(0).Columns.Add(TagKey, GetType(String))
            Ds.Tables(0).Rows(0).Item(TagKey) = Value
            Ds.WriteXml(sPackagePath, XmlWriteMode.WriteSchema)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' True when the column exists, whatever its value, null included.
    ''' </summary>
    Private Function isItemPresent(ByVal rc As DataRow, ByVal itmName As String) As Boolean
        Try
            ' DataRow.Item throws ArgumentException for an unknown column name, which the catch
            ' turns into False.
            Dim s As Object = rc.Item(itmName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Sub InitAll()
        'Configurazione generale
        OptSet = New clsIni(NomeFileConfig)
        ' OptSet has to be rebuilt first, because http_handle reads the handle address from it.
        Http = New clsHttpHelper(SyncModule.http_handle)
        IDcontratto = CvType.SafeString(SyncModule.OptSet.GetSettings("defaults", "idcontratto", ""), "")
        _IDpc = CvType.SafeInt(SyncModule.OptSet.GetSettings("defaults", "idpc", ""), 0)
        ' On only when the setting parses to exactly 1; empty or non-numeric text gives 0.
        bSaggio = CvType.SafeInt(SyncModule.OptSet.GetSettings("defaults", "saggio", ""), 0) = 1


    End Sub


    Function http_handle() As String
        Return SyncModule.OptSet.GetSettings("defaults", "http_handle", "")
    End Function

    Function debug_level() As Integer
        Return CvType.SafeInt(SyncModule.OptSet.GetSettings("defaults", "debug_level", ""), 0)
    End Function

    Function max_numTrials() As Integer
        ' "10" is the default passed to GetSettings; text that does not parse as an integer
        ' becomes 0.
        Return CvType.SafeInt(SyncModule.OptSet.GetSettings("defaults", "max_numTrials", "10"), 0)
    End Function

    Function LocalCache() As String
        Return IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "dati")

    End Function

    Function LocalLog() As String
        Return IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "logs")
    End Function


    ''' <summary>
    ''' $p expands to the startup folder and forward slashes become backslashes, so "$p/tools" gives
    ''' &lt;startup&gt;\tools, which then gets \rsync.exe appended because it lacks it; an empty
    ''' setting falls back to &lt;startup&gt;\rsync\rsync.exe.
    ''' </summary>
    Function LocalRsyncCmd() As String
        Dim sPath As String
        sPath = OptSet.GetSettings("defaults", "rsync_path", "").Replace("$p", System.Windows.Forms.Application.StartupPath).Replace("/", "\")
        If sPath.Length = 0 Then sPath = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "rsync\rsync.exe")
        If sPath.IndexOf("\rsync.exe") < 0 Then sPath &= "\rsync.exe"
        Return sPath
    End Function

    Function LocalRsyncRepo() As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(LocalRsyncCmd), "repo")
    End Function

    Function LocalRsyncPath() As String
        Return IO.Path.GetDirectoryName(LocalRsyncCmd)
    End Function

    Function RemoveSpecialChars(ByVal strPath As String) As String
        ' Builds a regex character class from every character invalid in a file name; each match
        ' becomes an underscore, so "a/b:c" gives "a_b_c".
        Dim strReservedChars As String = "[" + Text.RegularExpressions.Regex.Escape(New String(IO.Path.GetInvalidFileNameChars())) + "]"
        Dim r As Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex( _
                                            strReservedChars, System.Text.RegularExpressions.RegexOptions.Compiled _
                                            Or System.Text.RegularExpressions.RegexOptions.Singleline _
                                            Or System.Text.RegularExpressions.RegexOptions.CultureInvariant)
        Return r.Replace(strPath, "_")
    End Function

    ''' <summary>
    ''' Sends the contract and pc ids and expects "500:" followed by at least three
    ''' semicolon-separated fields, keeping only the first as the token: "500:abc;x;y" stores abc
    ''' and goes online, while "500:abc;x" or any other reply leaves the module offline.
    ''' </summary>
    Private Function InitSyncSystem() As Boolean

        Dim sRet As String = Http.HttpGet("id=" & IDcontratto & "&pc=" & _IDpc.ToString)
        If sRet.StartsWith("500:") Then
            Dim sInfo() As String = sRet.Substring(4).Split(New Char() {";"c})
            If sInfo.Length < 3 Then
                SyncModule._OnLine = False
                Return False
            Else
                SyncModule._IDtoken = sInfo(0)
                SyncModule._OnLine = True
                Return SyncModule._OnLine
            End If
        Else
            SyncModule._OnLine = False
            SyncModule._IDtoken = ""
            Return SyncModule._OnLine
        End If

    End Function

    ''' <summary>
    ''' Dati is appended to the query as is, after the token and pc id, so each extra parameter
    ''' needs its own leading &amp;.
    ''' </summary>
    Public Function HttpDataLink(ByVal Dati As String) As String
        If Not _OnLine Then SyncModule._OnLine = SyncModule.InitSyncSystem()
        If Not _OnLine Then Return ""

        Return Http.HttpGet("t=" & _IDtoken & "&pc=" & _IDpc.ToString & Dati)

    End Function

    Public Function BuildRedirectHandle(ByVal dati As String) As String
        If Not _OnLine Then SyncModule._OnLine = SyncModule.InitSyncSystem()
        If Not _OnLine Then Return ""
        ' The nocache value is the current tick count, making each built URL different.
        Return SyncModule.http_handle & "?c=901" & dati & "&t=" & _IDtoken & "&nocache=" & System.DateTime.Now.Ticks.ToString

    End Function

    ''' <summary>
    ''' Opens the Belrinor key under HKEY_LOCAL_MACHINE read-only; a missing key, missing PathName
    ''' value or any exception gives an empty string.
    ''' </summary>
    Function GetBelrinorDir() As String
        Try
            Dim regBelrinor As Microsoft.Win32.RegistryKey = _
            Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Example Vendor\Belrinor", False)
            If regBelrinor Is Nothing Then Return ""

            Dim oPathName As String  'que es el path de instalacion
            oPathName = CStr(regBelrinor.GetValue("PathName", ""))
            regBelrinor.Close()
            Return oPathName
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored path on success, or an empty string when the key is missing or the write
    ''' throws, for example without write access.
    ''' </summary>
    Function PutBelrinorDirInKeys(ByVal PathBelrinor As String) As String
        Try
            Dim regBelrinor As Microsoft.Win32.RegistryKey = _
            Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Example Vendor\Belrinor", True)
            If regBelrinor Is Nothing Then Return ""

            regBelrinor.SetValue("PathName", PathBelrinor)

            regBelrinor.Close()
            Return PathBelrinor
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' An empty argument falls back to the registry path; the folder counts only when
    ''' inst\config.srv exists under it.
    ''' </summary>
    Function IsBelrinorDirOk(Optional ByVal BelrinorPath As String = "") As Boolean
        If BelrinorPath.Length = 0 Then BelrinorPath = GetBelrinorDir()

        If BelrinorPath.Length > 0 Then
            If System.IO.File.Exists(System.IO.Path.Combine(BelrinorPath, "inst\config.srv")) Then Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' Base64-encodes the ASCII bytes of the text, so "abc" becomes "YWJj"; on an exception the
    ''' input comes back unchanged.
    ''' </summary>
    Function EncryptString(ByVal strToEncrypt As String) As String
        Try
            Dim b As Byte() = System.Text.Encoding.ASCII.GetBytes(strToEncrypt)
            Return Convert.ToBase64String(b)
        Catch
            Return strToEncrypt
        End Try

    End Function


    ''' <summary>
    ''' Text that is not valid Base64 makes FromBase64String throw, and the input is then returned
    ''' unchanged.
    ''' </summary>
    Function DecryptString(ByVal encrString As String) As String
        Try
            Dim b As Byte() = Convert.FromBase64String(encrString)
            Return System.Text.Encoding.ASCII.GetString(b)
        Catch
            Return encrString
        End Try
    End Function


End Module
