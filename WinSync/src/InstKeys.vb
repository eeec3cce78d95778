''' <summary>
''' Holds the paths and flags for installing the private key. Failures are reported as text in
''' LastError while the methods return False instead of throwing.
''' </summary>
Public Class InstKeys
    Private _PathKey As String = ""
    Private _LastError As String = ""
    Private _DestKey As String = ""
    Private _FingerTipPath As String = ""
    Private _InstPubKeyFlag As Boolean = False
    Private _ServerUrl As String = ""
    Private _ServerIpAddress As String = ""
    Private _OverwriteKey As Boolean = False

    Public Property InstPathKey As String
        Set(value As String)
            _PathKey = value
        End Set
        Get
            Return _PathKey
        End Get
    End Property

    Public Property LastError As String
        Set(value As String)
            _LastError = value
        End Set
        Get
            Return _LastError
        End Get
    End Property

    Public Property DestKeyPath As String
        Set(value As String)
            _DestKey = value
        End Set
        Get
            Return _DestKey
        End Get
    End Property

    Public Property FingerTipPath As String
        Set(value As String)
            _FingerTipPath = value
        End Set
        Get
            Return _FingerTipPath
        End Get
    End Property
    ''' <summary>
    ''' Quando vero questo flag indica di installare la chiave pubblica in ./ssh/id_rsa
    ''' una sola volta per peerkey
    ''' </summary>
    ''' <returns></returns>
    Public Property InstPubKeyFlag As Boolean
        Set(value As Boolean)
            _InstPubKeyFlag = value
        End Set
        Get
            Return _InstPubKeyFlag
        End Get
    End Property

    Public Property ServerUrl As String
        Set(value As String)
            _ServerUrl = value
        End Set
        Get
            Return _ServerUrl
        End Get
    End Property

    Public Property ServerIpAddress As String
        Set(value As String)
            _ServerIpAddress = value
        End Set
        Get
            Return _ServerIpAddress
        End Get
    End Property

    Public Property OverWriteKey As Boolean
        Set(value As Boolean)
            _OverwriteKey = value
        End Set
        Get
            Return _OverwriteKey
        End Get
    End Property

    ''' <summary>
    ''' Steps run in order: the source key must exist, the fstab must be written, and an installed
    ''' key blocks the copy unless OverWriteKey is set. Both targets are then made writable, copied
    ''' and narrowed to 700. Any exception ends in False with the message in LastError.
    ''' </summary>
    Public Function installakey()
        Try
            ' Poberebbe non esistere ancora il file chiave
            If Not IO.File.Exists(_PathKey) Then
                _LastError = "Il file chiave non esiste!"
                Return False
            End If
            ' Assicuriamoci che il fstab sia solo come si vuole
            If Not CreaFstabFile() Then
                _LastError = ("Errore creando ../etc/fstab!.")
                Return False
            End If

            ' verifichiamo il problema multichiave automatica
            Dim DestKeyFile = IO.Path.Combine(_DestKey, IO.Path.GetFileName(_PathKey))
            ' A key already at the destination is kept unless OverWriteKey is True, so
            ' reinstalling needs that flag.
            If IO.File.Exists(DestKeyFile) And Not _OverwriteKey Then
                _LastError = "Il file chiave risulta già installato"
                Return False
            End If

            ' With an empty FingerTipPath no folder is created, and fingertip becomes the relative
            ' name "id_rsa".
            If Not IO.Directory.Exists(_FingerTipPath) And _FingerTipPath.Length > 0 Then
                IO.Directory.CreateDirectory(_FingerTipPath)
            End If

            Dim fingertip = IO.Path.Combine(_FingerTipPath, "id_rsa")
            Dim myshell As New ProcShell("chmod")

            '-------------------------
            ' rendiamo scrivibili: 
            '-------------------------
            If IO.File.Exists(DestKeyFile) Then
                ' Files left by an earlier install are made writable by their owner only, so the
                ' overwriting copy below can replace them and a failed copy leaves no key open.
                myshell.Comando = "chmod 700 " & DestKeyFile
                myshell.ExecuteGetString()
            End If
            If IO.File.Exists(fingertip) Then
                myshell.Comando = "chmod 700 " & fingertip
                myshell.ExecuteGetString()
            End If

            '----------------------------------------------
            ' Copiamo  il file
            '----------------------------------------------
            ' Equivalente di shell: "cp -f"
            IO.File.Copy(_PathKey, DestKeyFile, True)

            '--------------------------------------------------------------------
            ' versione 1.1.5 del 10/10/2019 se richiesto la copia della chiave SUPER! in ./ssh/id_rsa
            '--------------------------------------------------------------------
            If _InstPubKeyFlag Then
                ' The second copy to fingertip happens only when InstPubKeyFlag is set; the 700
                ' step below still applies to any file already there.
                IO.File.Copy(_PathKey, fingertip, True)
            End If

            '---------------------
            ' Media Sicurezza: 
            '---------------------
            If IO.File.Exists(DestKeyFile) Then
                myshell.Comando = "chmod 700 " & DestKeyFile
                myshell.ExecuteGetString()
            End If
            If IO.File.Exists(fingertip) Then
                myshell.Comando = "chmod 700 " & fingertip
                myshell.ExecuteGetString()
            End If
            Return True
        Catch ex As Exception
            _LastError = "Errore installando la chiave, riprovare [" & ex.Message & "]"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' estrarre da ./ssh/id_rsa.pub.
    ''' copia la chiave da installare in buffer metaforiche
    ''' </summary>
    ''' <param name="buffer"></param>
    ''' <returns></returns>
    Private Function ExtractRsaKey(buffer As String) As String
        ' Se non trova la correlazione di rsa-ssh
        ' esce con la stringa vuota

        If buffer.IndexOf(" ssh-rsa ") < 0 Then
            Return ""
        End If

        ' CR and LF become spaces so a key ending a line still matches the "= " check below.
        Dim cutBuff = buffer.Substring(buffer.IndexOf(" ssh-rsa ")).Replace(vbCr, " ").Replace(vbLf, " ")

        ' The key ends at its base64 padding: "==" first, else a single "= ". Posix + 2 keeps both
        ' padding characters, or the "=" and a space that Trim removes. " ssh-rsa AB== me" gives
        ' "ssh-rsa AB==".
        Dim Posix = cutBuff.IndexOf("==")
        If Posix < 0 Then
            Posix = cutBuff.IndexOf("= ")
        End If

        ' Non ha trovato un check  della chiave RSA 
        If Posix < 0 Then
            Return ""
        End If
        Return cutBuff.Substring(0, Posix + 2).Trim()
    End Function

    '------------------------------------------------
    ' Cerca di ottenere l'IP dietro l'url
    '------------------------------------------------
    Public Function GetIpByUrl() As String
        Try
            ' Only the first address returned is used; on failure ServerIpAddress is cleared and ""
            ' is returned.
            Dim ipHostEntry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(_ServerUrl)
            _ServerIpAddress = ipHostEntry.AddressList(0).ToString()
            Return _ServerIpAddress
        Catch ex As Exception
            _LastError = ex.Message & " [" & ServerUrl & "]"
            _ServerIpAddress = ""
            Return ""
        End Try
    End Function

    Public Function RefreshKeyAccess() As Boolean
        Try
            ' The key path comes from LocalRsyncRepo and idcontratto. A missing file shows a
            ' message box before returning False.
            Dim myKeyFile = IO.Path.Combine(LocalRsyncRepo, idcontratto)
            If Not IO.File.Exists(myKeyFile) Then
                MsgBox("Prima occorre installare la chiave", MsgBoxStyle.Critical, "ATTENZIONE")
                Return False
            End If

            Dim mypropshell As New ProcShell("chmod 700 " & myKeyFile)
            mypropshell.ExecuteGetString()

            ' On success LastError holds a confirmation message, not an error.
            _LastError = "La chiave è ora accessibile."
            Return True

        Catch ex As Exception
            _LastError = "Impossibile eseguire la richiesta."
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Aggiorna le chiavi pubbliche in id_rsa del file ~/.ssh/
    ''' al contenuto di id_rsa.pub installato.
    ''' </summary>
    ''' <returns></returns>
    Public Function RefreshDotSshFiles() As Boolean
        Return True

    End Function
    Public Function CreaFstabFile() As Boolean
        Return AssicuraFsTab()
    End Function
End Class
