' Lets the user name a server host and a key file, resolves the host's IP, and shows the local
' .ssh folder and repo folder as destinations. RefreshDs recomputes those paths and enables the
' install button once the fields are filled, then installakey hands every value to InstKeys.
Imports System.Net

Public Class frmInstallKey

    Public Property RsyncRoot As String
    Public Property RsyncServerUrl As String

    Private Sub btnLookupDns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLookupDns.Click
        ' look for server ip address:
        Dim found As IPHostEntry
        ' Cleared first so a failed lookup leaves it empty and RefreshDs is never reached.
        lblIP.Text = ""
        Try
            found = Dns.GetHostEntry(txtIPsrv.Text)
            ' Only the first resolved address is shown.
            lblIP.Text = found.AddressList(0).ToString
            RefreshDs()
        Catch ex As Exception
            MsgBox("Impossibile determinare l'IP per :" + txtIPsrv.Text + Chr(13) + ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "ERRORE")
            Exit Sub
        End Try
    End Sub

    Private Sub btnBrowseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseFile.Click
        With of1
            .Title = "Indicare il file da importare"
            .FileName = lblPathKey.Text
            .Multiselect = False
            If .ShowDialog = DialogResult.OK Then
                lblPathKey.Text = .FileName
                RefreshDs()
            End If
        End With
    End Sub


    Private Sub RefreshDs()
        lblDest.Text = IO.Path.Combine(GetSshHome, ".ssh")
        lblDestKey.Text = IO.Path.Combine(_RsyncRoot, "repo")
        ' All three labels need more than one character; the button is only ever enabled here,
        ' never disabled.
        If lblDest.Text.Length > 1 And lblIP.Text.Length > 1 And lblPathKey.Text.Length > 1 Then btnInstall.Enabled = True
        If _RsyncServerUrl.Length > 0 Then
            ' When a server URL is set, each refresh puts its host back into the field, replacing
            ' typed text.
            txtIPsrv.Text = HostOnly(_RsyncServerUrl)
        End If
        lblErrors.Text = "Scegliere destinazione e chiave prima di premere 'installa'"
    End Sub

    Private Sub frmInstallKey_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RefreshDs()
        ' Set after RefreshDs, so the button always starts disabled.
        btnInstall.Enabled = False
    End Sub

    Private Sub btnInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstall.Click
        ' The form closes only when the install succeeds; on failure lblErrors holds the error
        ' text.
        If installakey() Then
            MsgBox("Controllo SSL disabilitato, nessuna chiave installata.", MsgBoxStyle.OkOnly, "FINE LAVORO")
            Me.Close()
        End If
    End Sub

    Private Function installakey() As Boolean
        Dim lk As New InstKeys
        lk.ServerUrl = txtIPsrv.Text
        ' Overwrite is always on.
        lk.OverWriteKey = True
        lk.FingerTipPath = lblDest.Text
        lk.DestKeyPath = lblDestKey.Text
        lk.InstPubKeyFlag = chkAllFlag.Checked
        lk.InstPathKey = lblPathKey.Text
        If Not lk.installakey() Then
            lblErrors.Text = lk.LastError
            Return False
        Else
            lblErrors.Text = ""
            Return True
        End If
    End Function

End Class
