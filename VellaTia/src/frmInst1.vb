' Builds a local copy of the program's folder with rsync and shows the progress in a panel on this
' form. The copy button starts StartRepository, which runs these steps in order: fetch the include
' and exclude filters over HTTP, check that the destination folder is empty, run rsync once to
' learn the total size, compare that size with the free disk space, then run rsync again to copy.
' The rsync output events update megaContati and the progress bar while each run is going. The
' workProgress state decides what the single stop button does: resume, stop, or reset the form.
Imports System.IO
Imports PluginAPI  'API di comunicazione verso il programma BELRINOR

Public Class frmInst1

#Region " Dichiarazioni "
    ''' <summary>
    ''' States 2 and 3 mean a step has paused until the user presses the stop button, now labelled
    ''' "prosegui". State 9 marks any finished run, whether it worked or failed, and the next press
    ''' of that button resets the form.
    ''' </summary>
    Private Enum FlagProgress
        Inattivo = 0
        InEsecuzione = 1
        InAttesaDiInputStep2 = 2
        InAttesaDiInputStep3 = 3
        EseguitoUnaVolta = 9
    End Enum
    Dim iniData As clsIni
    Dim LevelDir As Integer
    Dim btnStopPressed As Boolean = False
    Dim workProgress As FlagProgress = FlagProgress.Inattivo
    Dim DaEscludereByCfg As String = ""
    Dim DaIncludereByCfg As String = ""
    ''' <summary>
    ''' WithEvents lets the Rsync_* handlers below receive this object's output and debug events.
    ''' </summary>
    Dim WithEvents Rsync As clsRsyncTools
    Dim numElementi As Integer = 0
    ''' <summary>
    ''' Total size parsed from the rsync "total size is" line, compared with the free space before
    ''' the copy starts.
    ''' </summary>
    Dim megaContati As Double = 0
    ''' <summary>
    ''' Cleared only when the user chooses to go on past the non-empty destination warning.
    ''' </summary>
    Dim flagVerificaDirVuota As Boolean = True
#End Region

#Region " Gestione form "
    ''' <summary>
    ''' Sends the close command and clears _OnLine, the same flag GetInitSetupByHttp checks before
    ''' it trusts a reply.
    ''' </summary>
    Private Sub frmInst1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'Genera la riga di log della chiusura del plugin
        HttpDataLink("&c=9")
        _OnLine = False
        'Non intercetto eventuali errori in chiusura tanto se ne esce.
    End Sub
    Private Sub frmInst1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        panGo.Visible = False
        'determina la sorgente del belrinor corrente e la destinazione della cartella dati 
        txtDirMx.Text = GetBelrinorDir()
        ' Without a valid program folder the copy button stays disabled and the reason is shown
        ' next to the path box.
        If Not IsBelrinorDirOk(txtDirMx.Text) Then
            ErrorProvider1.SetError(txtDirMx, "Impossibile proseguire, eseguire prima il setup del plugin!")
            btnCrea.Enabled = False
        End If
        iniData = New clsIni(NomeFileConfig)
        ' The value stored under the "sorgente" key is used as the destination folder.
        txtRepLoc.Text = iniData.GetSettings("plug100", "sorgente", "")
    End Sub
#End Region

    Private Sub btnCrea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCrea.Click
        ' Disabled so a second run cannot start; only the reset branch of btnStop_Click enables it
        ' again.
        btnCrea.Enabled = False
        panGo.Visible = True
        panGo.BringToFront()
        panGo.Refresh()
        pbar.Step = 1
        flagVerificaDirVuota = True
        workProgress = FlagProgress.InEsecuzione
        StartRepository()
    End Sub

    Private Function StartRepository() As Boolean
        Dim dnfo As System.IO.DriveInfo
        Dim strSpazioNecessario As String
        Dim strSpazioDisponibile As String
        btnStop.Text = "stop"
        lblPbWork.Text = "Calcolo dello spazio necessario..."
        lblPbWork.Refresh()
        LevelDir = 0
        btnStopPressed = False
        If Not GetInitSetupByHttp() Then
            'Avvisa l'utente di un errore di accesso ai dati, il lavoro verrà ripreso dal via 
            workProgress = FlagProgress.InAttesaDiInputStep2
            btnStop.Text = "prosegui"
            Exit Function
        End If
        ' AndAlso skips the directory read entirely after the user has confirmed the warning.
        If flagVerificaDirVuota AndAlso DirNotEmpty(txtRepLoc.Text) Then
            lblPbWork.Text = "ATTENZIONE:" & vbCr & _
                                "La cartella di destinazione non è vuota, il contenuto andrà perso!"
            workProgress = FlagProgress.InAttesaDiInputStep3
            btnStop.Text = "prosegui"
            Exit Function
        End If
        'Pronti per iniziare
        numElementi = 0
        'Verifica spazio
        Rsync = New clsRsyncTools(LocalRsyncCmd())
        With Rsync
            .sorgente = txtDirMx.Text
            .destinazione = txtRepLoc.Text
            ' The filters come from GetInitSetupByHttp; when the server reports no setup, they
            ' keep their previous values, which start empty.
            .add_exclude(DaEscludereByCfg)
            .add_include(DaIncludereByCfg)
            .DebugFlag = clsRsyncTools.LivelloDebug.Verbose
            ' The first run has no extra options; its output only feeds megaContati through
            ' Rsync_RsyncOutputData.
            If Not .EsegueRsync() Then
                lblPbWork.Text = "Errore grave ispezionando la cartella sorgente."
                GenLog("Errore ispezionando path sorgente:" & .comando_rsync)
                workProgress = FlagProgress.EseguitoUnaVolta
                Return False
            End If
        End With
        ' Divides by 1,024,000, so for example 2,048,000 counted bytes show as 2.00 Mb.
        strSpazioNecessario = String.Format("spazio necessario: {0:#,###.00} Mb", megaContati / 1024000)
        lblPbWork.Text = strSpazioNecessario
        ' The stop flag is only checked here, between the measuring run and the copying run; the
        ' next press of the button then resets the form.
        If btnStopPressed Then workProgress = FlagProgress.EseguitoUnaVolta : Exit Function
        dnfo = New DriveInfo(txtRepLoc.Text)
        strSpazioDisponibile = String.Format("spazio disponibile : {0:#,###.00} Mb", dnfo.TotalFreeSpace / 1024000)
        ' Both values are raw byte counts, so the comparison ignores the Mb rounding shown in the
        ' label.
        If dnfo.TotalFreeSpace < megaContati Then
            lblPbWork.Text = strSpazioNecessario & " " & strSpazioDisponibile & " impossibile copiare!"
            workProgress = FlagProgress.EseguitoUnaVolta
            Return False
        Else
            lblPbWork.Text = strSpazioNecessario & " " & strSpazioDisponibile & " proseguo!"
        End If
        'Avvia la copiatura
        numElementi = 0
        With Rsync
            .ClearOptions()
            ' --delete removes destination files that are missing from the source, which is why a
            ' non-empty destination is reported first.
            .add_options(" -avzi --delete ")
            If Not .EsegueRsync() Then
                lblPbWork.Text = "Errore grave copiando la cartella sorgente."
                GenLog("Errore copiando path sorgente:" & .comando_rsync)
                workProgress = FlagProgress.EseguitoUnaVolta
                Return False
            End If
        End With
        lblPbWork.Text = "Il lavoro è ultimato: si può procedere con la normale elaborazione."
        pbar.Value = pbar.Minimum
        workProgress = FlagProgress.EseguitoUnaVolta
        btnStop.Text = "fine"
    End Function
    Private Function GetInitSetupByHttp() As Boolean
        Dim risposta As String
        Dim dati() As String
        risposta = HttpDataLink("&c=10&fi=" & Firma.ToString)
        ' An empty reply or an offline link keeps the form waiting at step 2, so pressing
        ' "prosegui" retries the whole start.
        If risposta.Length = 0 Or Not _OnLine Then
            lblPbWork.Text = "ATTENZIONE:impossibile determinare la configurazione di base...(1)"
            'Genera la riga di log anche se non dovesse andare a buon fine...
            GenLog("Errore http cmd=10:" & risposta)
            Return False
        End If
        ' This check must come before the general "205:" test, because "205:1" also starts with
        ' "205:".
        If risposta.StartsWith("205:1") Then
            GenLog("Warning http cmd=10: nessun setup presente per " & Firma.ToString)
            Return True
        End If
        If Not risposta.StartsWith("205:") Then
            lblPbWork.Text = "ATTENZIONE:impossibile determinare la configurazione di base...(2)"
            'Genera la riga di log anche se non dovesse andare a buon fine...
            GenLog("Errore http cmd=10:" & risposta)
            Return False
        End If
        Try
            ' Pipes are stripped before splitting on semicolons. For example, "205:x;*.tmp;data/"
            ' gives exclude "*.tmp" and include "data/".
            dati = risposta.Replace("|", "").Split(";"c)
            If dati.Length < 3 Then
                lblPbWork.Text = "ERRORE:la configurazione è illeggibile."
                GenLog("Errore http cmd=10:" & risposta)
                Return False
            Else
                DaIncludereByCfg = dati(2).Trim
                DaEscludereByCfg = dati(1).Trim
                Return True
            End If
        Catch ex As Exception
            lblPbWork.Text = "ERRORE:impossibile proseguire per un errore leggendo la configurazione."
            GenLog("Errore http cmd=10:" & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Adds up file lengths recursively. Only the call made with StartLevel 1 updates the label,
    ''' because the recursive calls pass the default of 0. If the stop flag is set or the checkbox
    ''' is clear, it returns 0.
    ''' </summary>
    Public Function GetDirectorySizeByApi(ByVal DirPath As String, Optional ByVal StartLevel As Integer = 0) As Long
        Dim FilInDir As System.IO.FileInfo
        Dim SubDir As DirectoryInfo
        Dim nextDir As DirectoryInfo = New DirectoryInfo(DirPath)
        Dim TempLong As Long
        Dim DirTotalSize As Long
        If btnStopPressed Or Not chkVeriSpace.Checked Then Exit Function
        For Each FilInDir In nextDir.GetFiles()
            DirTotalSize = DirTotalSize + FilInDir.Length
        Next
        'End File loop
        For Each SubDir In nextDir.GetDirectories()
            TempLong = GetDirectorySizeByApi(SubDir.FullName)
            DirTotalSize = DirTotalSize + TempLong
            If StartLevel = 1 Then
                lblPbWork.Text = String.Format("Spazio: {0:0,000.00} Mb", DirTotalSize / 1024000)
                lblPbWork.Refresh()
            End If
        Next
        Return DirTotalSize
    End Function
    Private Function DirNotEmpty(ByVal DirPath As String) As Boolean
        Try
            Dim di As New IO.DirectoryInfo(DirPath)
            Dim aryFi As IO.FileInfo() = di.GetFiles()
            Dim aryDi As IO.DirectoryInfo() = di.GetDirectories()
            ' An error while reading, such as a missing folder, returns True, so the user gets the
            ' warning and must confirm.
            Return aryFi.Count > 0 Or aryDi.Count > 0
        Catch ex As Exception
            GenLog("Errore leggendo la directory:" & ex.Message)
            Return True
        End Try
    End Function

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        ' The first case catches states 2 and 3, so "Is <> EseguitoUnaVolta" only matches Inattivo
        ' and InEsecuzione, where a press just raises the stop flag.
        Select Case workProgress
            Case FlagProgress.InAttesaDiInputStep2, FlagProgress.InAttesaDiInputStep3
                If workProgress = FlagProgress.InAttesaDiInputStep3 Then _
                    flagVerificaDirVuota = False
                btnStop.Text = "stop"
                workProgress = FlagProgress.InEsecuzione
                StartRepository()
            Case Is <> FlagProgress.EseguitoUnaVolta
                btnStopPressed = True
            Case FlagProgress.EseguitoUnaVolta
                panGo.Visible = False
                btnCrea.Enabled = True
                btnStopPressed = False
                workProgress = FlagProgress.Inattivo
        End Select
    End Sub

    Private Sub Rsync_DebugMessages(ByVal tipoMsg As clsRsyncTools.TipoInfo, ByVal strOut As String) Handles Rsync.DebugMessages
        GenLog(strOut)
    End Sub

    ''' <summary>
    ''' Each call gets one line of rsync output.
    ''' </summary>
    Private Sub Rsync_RsyncOutputData(ByVal testo As String) Handles Rsync.RsyncOutputData
        Dim pos As Integer
        If testo.StartsWith("total size is ") Then
            pos = testo.IndexOf("  speedup is ")
            ' "total size is " has 14 characters, so the number lies between index 14 and the
            ' speedup marker. For "total size is 5000  speedup is 1.00", pos is 18 and the text
            ' read is "5000".
            If pos > 14 Then megaContati = CvType.SafeDouble(testo.Substring(14, pos - 14), 0)
        ElseIf numElementi = 0 Then
            ' Counting starts only once the root entry ending in "./" appears, so header lines are
            ' ignored.
            If testo.EndsWith("./") Then numElementi = 1
        Else
            numElementi += 1
            ' The bar moves one step every 10 items and wraps back to its minimum, so it shows
            ' activity rather than a percentage.
            If numElementi Mod 10 = 0 Then
                pbar.PerformStep()
                If pbar.Value >= pbar.Maximum Then pbar.Value = pbar.Minimum
                lblPbWork.Text = String.Format("Verifica in corso, elementi trattati:{0:#,##0}", numElementi)
                lblPbWork.Refresh()
                pbar.Refresh()
            End If
        End If
    End Sub
    Private Sub GenLog(ByVal msg As String)
        ' One file per day for each Firma, named with the date as day, month and two-digit year.
        Dim logFile As String = Path.Combine(LocalLog(), String.Format("setup-plg{1}-{0:ddMMyy}.txt", Date.Now, Firma))
        Try
            ' Each entry is a timestamp, the message in parentheses, then a line break.
            File.AppendAllText(logFile, String.Format("{0:ddMMyy HHmmss}({1}) {2}", Date.Now, msg, vbCrLf))
        Catch ex As Exception
            ErrorProvider1.SetError(btnCrea, "Errore creando il file di LOG: " & logFile)
        End Try
    End Sub

End Class
