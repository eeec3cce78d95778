' Runs the client setup dialog: it fills the fields from the global settings, and on OK it checks
' the input and, if SSH setup is not yet at the required level, registers the client with the
' controller over HTTP and installs the returned key. It then writes every setting back through
' g.OptSet. DownLoadSetup decides whether the dialog closes with OK, while Cancel closes it with
' Abort. The auto-run checkbox adds or deletes the program's value under the current user's Run
' registry key.
Imports Microsoft.Win32
Public Class frmSetup

    ''' <summary>
    ''' Created inside DownLoadSetup with the controller URL typed in txtUrl, and only when
    ''' registration has to run.
    ''' </summary>
    Private Http As clsHttpHelper

    Private Sub frmSetup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A stored level below DEF_LevelOK is treated as a first run, so the registration text is
        ' shown instead of the settings text.
        If g.cfg_level_ok() < g.DEF_LevelOK Then
            lblMsg.Text = "Inizializzazione del client: sembra che questa sia la prima volta che il " & _
                "programma viene messo in esecuzione." & _
                "Occorre quindi registrarsi sul sito di controllo, fornendo ora le informazioni che seguono." & _
                "Premere OK per proseguire oppure RINUNCIA per chiudere il programma."
        Else
            lblMsg.Text = "Predisposizioni del client: immettere o correggere le informazioni basilari di" & _
                " 'setup' o di impostazione." & _
                "Nel caso non sia necessario utilizzare un proxy, lasciare per favore il campo " & _
                "dell'indirizzo vuoto." & _
                "Premere OK per proseguire oppure RINUNCIA per chiudere il programma."
        End If
        LoadDefaults()
        ' Setting Checked here raises CheckedChanged when the value differs from the designer
        ' default, which writes or deletes the Run value again.
        chkAutoRun.Checked = TestAtStartup(Application.ProductName)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Abort, not Cancel, is what the caller sees when the user gives up.
        Me.DialogResult = Windows.Forms.DialogResult.Abort
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' The form is disabled during the blocking HTTP and key install, and is re-enabled on both
        ' branches so it works again after a failure.
        Me.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        If DownLoadSetup() Then
            Cursor.Current = Cursors.Default
            Me.Enabled = True
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            ' On failure the dialog stays open, and lblResult holds the reason DownLoadSetup set.
            Cursor.Current = Cursors.Default
            Me.Enabled = True
        End If
    End Sub

    Public Sub LoadDefaults()
        txtUrl.Text = g.http_handle
        txtContratto.Text = g.idcontratto
        lblPathRsync.Text = g.LocalRsyncPath
        txtPin.Text = g.pin
        ' An empty stored client name falls back to the machine name.
        If g.client.Length < 1 Then
            txtNomePc.Text = My.Computer.Name
        Else
            txtNomePc.Text = g.client
        End If
        txtProxyUrl.Text = g.OptSet.GetSettings("ProxySettings", "ProxyUrl", "")
        txtProxyPort.Text = g.OptSet.GetSettings("ProxySettings", "ProxyPort", "")
        txtProxyUser.Text = g.OptSet.GetSettings("ProxySettings", "ProxyUser", "")
        ' The proxy password is stored encrypted and decrypted only for display; DownLoadSetup
        ' encrypts it again when saving.
        txtProxyPwd.Text = g.DecryptString(g.OptSet.GetSettings("ProxySettings", "ProxyPwd", ""))
    End Sub

    Public Function DownLoadSetup() As Boolean

        lblResult.Text = ""
        If txtNomePc.Text.Length < 1 Then
            lblResult.Text = "Il nome del client è obbligatorio."
            Log.Write("Il nome del client è obbligatorio.", "SETUP", Log.TipoErrore.Info)
            ' The name field is refilled with the machine name, so pressing OK again passes this
            ' check.
            txtNomePc.Text = My.Computer.Name
            Return False
        End If
        If txtUrl.Text.Length = 0 OrElse _
           Not (txtUrl.Text.StartsWith("http://") Or txtUrl.Text.StartsWith("https://")) Then
            lblResult.Text = "Per favore, indicare l'indirizzo del controllore."
            Log.Write("Per favore, indicare l'indirizzo del controllore.", "SETUP", Log.TipoErrore.Info)
            Return False
        End If
        txtContratto.Text = txtContratto.Text.Trim
        txtPin.Text = txtPin.Text.Trim
        txtNomePc.Text = txtNomePc.Text.Trim
        Dim newID_PC As String
        Dim newDEBUG_LEVEL As Integer
        Dim newSSH_OK As Integer
        ' Registration runs only while the stored ssh_ok differs from DEF_LevelOK; otherwise the
        ' stored id, level and debug level are reused unchanged.
        If CvType.SafeInt(g.OptSet.GetSettings("defaults", "ssh_ok", "0"), 0) <> g.DEF_LevelOK Then
            '
            ' prendi anche il file della chiave se non è già stato fatto
            '
            Http = New clsHttpHelper(txtUrl.Text)
            ' User values are escaped with Uri.EscapeDataString before going into the query; pc,
            ' os and c are sent as fixed literals.
            Dim sret As String = Http.HttpGet("id=" & Uri.EscapeDataString(txtContratto.Text) & "&pin=" & Uri.EscapeDataString(txtPin.Text) & _
                                             "&pc=0x000" & _
                                             "&npc=" & Uri.EscapeDataString(txtNomePc.Text) & _
                                             "&os=1" & _
                                             "&c=0")
            If sret.Length = 0 Then

                lblResult.Text = "Per favore controllare e modificare l'indirizzo del controllore: nessuna risposta."
                Log.Write("Per favore controllare e modificare l'indirizzo del controllore: nessuna risposta.", "SETUP", Log.TipoErrore.Info)
                Return False
            End If
            ' A reply starting with 998: is shown as is, while any other reply without the 001:
            ' prefix goes to g.MostraErroreHttp.
            If sret.StartsWith("998:") Then
                lblResult.Text = "Errore:" & sret
                Log.Write("Errore:" & sret, "SETUP", Log.TipoErrore.Info)
                Return False
            End If
            If Not sret.StartsWith("001:") Then
                g.MostraErroreHttp(sret)
                Log.Write("Errore:" & sret, "SETUP", Log.TipoErrore.Info)
                Return False
            End If
            lblResult.Text = "Installazione del certificato, attendere per favore..."
            g.OptSet.WriteSettings("defaults", "rsync_path", FormaContratta(lblPathRsync.Text))
            ' The reply is split on semicolons: field 1 becomes the new PC id, field 2 the server
            ' URL for key install and field 3 the key text, so at least four fields are needed.
            Dim sr() As String = Split(sret, ";")
            If sr.Length < 4 Then
                Log.Write(sret, "", Log.TipoErrore.Info)
                lblResult.Text = "Parametri forniti dal server insufficienti." & sr.Length.ToString
                Log.Write("Parametri forniti dal server insufficienti." & sr.Length.ToString, "SETUP", Log.TipoErrore.Info)
                Return False
            End If
            ' Key text shorter than 500 characters is rejected before anything is written to disk.
            If sr(3).Length < 500 Then
                lblResult.Text = "La chiave fornita è irregolare."
                Log.Write("La chiave fornita è irregolare:" & sret, "SETUP", Log.TipoErrore.Info)
                Return False
            End If
            Dim ik As New InstKeys
            ' The temporary key file is named after the trimmed contract id and placed in the
            ' application temp folder.
            Dim chiave As String = IO.Path.Combine(g.AppTempPath, txtContratto.Text)

            Try
                IO.File.WriteAllText(chiave, sr(3))
            Catch ex As Exception
                lblResult.Text = ex.Message
                Log.Write("eccezione!!!", "SETUP", Log.TipoErrore.Info)
                Return False
            End Try
            ' Clears any error icon left by an earlier failed attempt.
            ErrPrvd.SetError(lblResult, "")
            With ik
                .ServerUrl = sr(2)
                .OverWriteKey = True
                ' The fingerprint data goes to .ssh under the SSH home, and the key goes to a repo
                ' folder beside the rsync executable.
                .FingerTipPath = IO.Path.Combine(mMisc.GetSshHome(), ".ssh")
                .DestKeyPath = IO.Path.Combine(IO.Path.GetDirectoryName(g.LocalRsyncCmd), "repo")
                .InstPubKeyFlag = True
                .InstPathKey = chiave
                If Not (.installakey) Then
                    lblResult.Text = .LastError
                    ErrPrvd.SetError(lblResult, .LastError)
                    Log.Write("errore!!!" & .LastError, "SETUP", Log.TipoErrore.Info)
                    Return False
                End If
            End With
            ' The temporary key file is removed only after a successful install.
            If IO.File.Exists(chiave) Then
                IO.File.Delete(chiave)
            End If
            newID_PC = sr(1)
            newSSH_OK = g.DEF_LevelOK
            ' A fresh registration starts at debug level 2 and marks ssh_ok as DEF_LevelOK, so the
            ' next OK skips registration.
            newDEBUG_LEVEL = 2
        Else
            ' The stored idpc goes through CvType.SafeInt and back to text before it is written
            ' again.
            newID_PC = CStr(CvType.SafeInt(g.OptSet.GetSettings("defaults", "idpc", "0"), 0))
            newSSH_OK = CvType.SafeInt(g.OptSet.GetSettings("defaults", "ssh_ok", "0"), 0)
            newDEBUG_LEVEL = CvType.SafeInt(g.OptSet.GetSettings("defaults", "debug_level", "0"), 0)
        End If

        ' Both branches reach this point, so proxy and URL changes are saved even when
        ' registration is skipped.
        g.OptSet.WriteSettings("defaults", "rsync_path", FormaContratta(lblPathRsync.Text))
        g.OptSet.WriteSettings("defaults", "http_handle", txtUrl.Text)
        g.OptSet.WriteSettings("defaults", "idcontratto", txtContratto.Text)
        g.OptSet.WriteSettings("defaults", "debug_level", newDEBUG_LEVEL.ToString)
        g.OptSet.WriteSettings("defaults", "idpc", newID_PC)
        g.OptSet.WriteSettings("defaults", "ssh_ok", newSSH_OK.ToString)
        g.OptSet.WriteSettings("ProxySettings", "ProxyUrl", txtProxyUrl.Text)
        g.OptSet.WriteSettings("ProxySettings", "ProxyPort", txtProxyPort.Text)
        g.OptSet.WriteSettings("ProxySettings", "ProxyUser", txtProxyUser.Text)
        g.OptSet.WriteSettings("ProxySettings", "ProxyPwd", g.EncryptString(txtProxyPwd.Text))
        lblResult.Text = ""
        Return True

    End Function
    ''' <summary>
    ''' Stores paths under the program folder in short form: with StartupPath C:\App, C:\app\rsync
    ''' becomes $p\rsync. The prefix match ignores case, and the cut uses StartupPath's length.
    ''' </summary>
    Private Function FormaContratta(strPath As String) As String
        If strPath.ToLower.StartsWith(Application.StartupPath.ToLower) Then
            Return "$p" & strPath.Substring(Application.StartupPath.Length)
        End If
        Return strPath
    End Function
    '
    ' selezione di cartella
    '
    Private Sub btnBrw_Click(sender As Object, e As EventArgs) Handles btnBrw.Click
        With FolderBrowserDialog1
            ' The browser opens at the current rsync path, and a cancelled dialog leaves the label
            ' unchanged.
            .SelectedPath = lblPathRsync.Text
            If .ShowDialog = DialogResult.OK Then
                lblPathRsync.Text = .SelectedPath
            End If
        End With
    End Sub
    '
    ' avvio automatico del programma, durante lo startup
    '
    Private Sub chkAutoStart_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoRun.CheckedChanged
        ' Checking writes the Run value that points at the current executable, and unchecking
        ' deletes it.
        If chkAutoRun.Checked Then
            RunAtStartup(Application.ProductName, Application.ExecutablePath)
        Else
            RemoveValue(Application.ProductName)
        End If
    End Sub

    Public Sub RunAtStartup(ApplicationName As String, ApplicationPath As String)
        Try
            Dim RegKey As RegistryKey
            ' CreateSubKey opens the existing Run key for writing, or creates it, and the value is
            ' named after ProductName.
            RegKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")
            RegKey.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
            RegKey.SetValue(ApplicationName, ApplicationPath)
            RegKey.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub RemoveValue(ApplicationName As String)
        Try
            Dim RegKey As RegistryKey
            RegKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")
            RegKey.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
            ' Passing False makes DeleteValue do nothing when the value is absent instead of
            ' raising an error.
            RegKey.DeleteValue(ApplicationName, False)
            RegKey.Close()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' A missing value reads as an empty string, so the result is False. CreateSubKey creates the
    ''' Run key if it is absent.
    ''' </summary>
    Public Function TestAtStartup(ApplicationName As String) As Boolean
        Try
            Dim RegKey As RegistryKey
            RegKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")
            RegKey.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
            Dim value As String = CStr(RegKey.GetValue(ApplicationName, ""))
            RegKey.Close()
            Return value.Length > 0
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Applies the checkbox state to the Run key each time it changes, both from the user and from
    ''' the assignment made while loading.
    ''' </summary>
    Private Sub chkAutoRun_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoRun.CheckedChanged
        If chkAutoRun.Checked Then
            RunAtStartup(Application.ProductName, Application.ExecutablePath)
        Else
            RemoveValue(Application.ProductName)
        End If
    End Sub


    '
    ' valida ID e contratto
    '
    Private Function IsRejectedChar(c As Char) As Boolean
        ' Backspace has to pass, or the user could not delete characters in the contract field.
        If c = ChrW(Keys.Back) Then
            Return False
        End If
        ' Only the 26 ASCII letters in either case and the digits are accepted; any other
        ' character, including spaces and accented letters, is rejected.
        Return ("ABCDEFGHILMNOPQRSTUVZXKJYWabcdefghilmnopqrstuvzxkjyw" & "0123456789").IndexOf(c) < 0
    End Function

    Private Sub txtContratto_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtContratto.KeyPress
        If IsRejectedChar(e.KeyChar) Then
            ' Marking the key as handled discards the character before the text box inserts it.
            e.Handled = True
            txtContratto.Focus()
        End If

    End Sub

End Class
