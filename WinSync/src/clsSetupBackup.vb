''' <summary>
''' Loads the backup jobs from the control server, downloads each job's exclude and include lists,
''' and sends jobs and lists back. IsItOnline fills bkjobList from the c=701 reply and calls
''' DownLoadListe for each valid job. PostingData walks the same list: it posts each job with c=702,
''' stores the id the server returns, and then posts both lists with c=703. Every request goes
''' through the nested clsHttpSetupBkp, which logs in on first use and reuses the token. List
''' downloads and posts repeat up to g.max_numTrials times until a reply starts with "001:".
''' </summary>
Public Class clsSetupBackup
    Public bkjobList As New List(Of bkJob)
    Private hs As New clsHttpSetupBkp

    Public Enum TipoBackup
        Locale = 0
        Remota = 1
        RemotaZIP = 2
        Locale_online = 3
        Remota_online = 4
    End Enum

    Public Class bkJob
        Public Riga As Integer
        Public idRisorsa As Integer
        Public Path As String ' estremo sinistro
        Public Tipo As Integer
        Public NumMod As Integer
        Public NumSec As Integer
        Public Cron As String
        Public excList As New List(Of String)
        Public incList As New List(Of String)
        Public isValid As Boolean = False
        Public status As Integer

        ''' <summary>
        ''' A job built here is valid with type 1 and empty lists. The parsing constructor below
        ''' starts from the field defaults instead, with isValid False.
        ''' </summary>
        Public Sub New()
            Riga = 0
            idRisorsa = 0
            Path = ""
            Me.Cron = "* * * * *"
            Tipo = 1
            NumMod = 5
            NumSec = 1
            status = 0
            isValid = True
            excList.Clear()
            incList.Clear()
        End Sub

        ''' <summary>
        ''' Fields are read by position: 0 Riga, 1 Tipo, 2 Path, 4 Cron, 5 idRisorsa, 6 NumMod, 7
        ''' NumSec and an optional 8 status. Field 3 is skipped. A row with fewer than 8 fields
        ''' leaves the job invalid.
        ''' </summary>
        Public Sub New(dt As String)
            Dim sta() = dt.Split(";"c)
            If sta.Length >= 8 Then
                Riga = CvType.SafeInt(sta(0), 0)
                idRisorsa = CvType.SafeInt(sta(5), 0)
                Path = CvType.SafeString(sta(2), "")
                Me.Cron = CvType.SafeString(sta(4), "")
                Tipo = CvType.SafeInt(sta(1), 0)
                NumMod = CvType.SafeInt(sta(6), 0)
                NumSec = CvType.SafeInt(sta(7), 0)
                If sta.Length > 8 Then status = CvType.SafeInt(sta(8), 0)
                ' A job is usable only when Tipo is 1 to 5 and Path is not empty. For example,
                ' "3;2;D:\dati;;* * * * *;7;5;1" gives Tipo 2, id 7 and a valid job.
                isValid = (Tipo > 0) And (Tipo <= 5) And (Path.Length > 0)
                excList.Clear()
                incList.Clear()
            End If
        End Sub

    End Class

    Public Function IsItOnline() As Boolean
        Dim strDt As String = hs.HttpDataLink("&c=701")
        ' "001:" means the server has no jobs, so the list is emptied. "200:" carries one job per
        ' '|'-separated row.
        If strDt.StartsWith("001:") Then
            bkjobList.Clear()
            Return True
        ElseIf strDt.StartsWith("200:") Then
            Dim sta() = strDt.Split("|"c)
            For Each riga In sta
                Dim b As New bkJob(riga)
                If b.isValid Then
                    bkjobList.Add(b)
                    ' One failed list download stops the scan at once. The jobs already added stay
                    ' in bkjobList.
                    If Not DownLoadListe(b) Then
                        Return False
                    End If
                End If
            Next
            Return True
        Else
            Return False
        End If
    End Function

    Private Function DownLoadListe(ByRef j As bkJob) As Boolean
        If j Is Nothing Then Return True
        Dim strDt As String = ""
        Dim strDtI As String = ""
        Dim trials As Integer
        Dim maxtrials As Integer = g.max_numTrials()
        ' An empty or non-"001:" reply is logged and retried after g.retry_timeout. The check
        ' after the loop covers running out of trials.
        For trials = 1 To maxtrials
            strDt = hs.HttpDataLink("&c=704&ie=e&ir=" & j.idRisorsa)
            If strDt.StartsWith("001:") Then
                Exit For
            Else
                Dim msg As String = "[Tentativo " & trials & "] fallito. " & ("c=704&ie=e&ir=" & j.idRisorsa) & " - " & strDt
                Log.Write(msg, "", Log.TipoErrore.Info)
                Threading.Thread.Sleep(g.retry_timeout())
            End If
        Next
        If Not strDt.StartsWith("001:") Then Return False
        ' The four-character "001:" prefix is dropped and one entry is kept per LF line. A bare
        ' "001:" adds a single empty entry, which SendTvData later skips.
        Dim sRig() = strDt.Substring(4).Split(ControlChars.Lf)
        For Each item In sRig
            j.excList.Add(item)
        Next
        ' The include list is fetched with the same retry rule, using ie=i instead of ie=e.
        For trials = 1 To g.max_numTrials()
            strDtI = hs.HttpDataLink("&c=704&ie=i&ir=" & j.idRisorsa)
            If strDtI.StartsWith("001:") Then
                Exit For
            Else
                Dim msg As String = "[Tentativo " & trials & "] fallito. " & ("c=704&ie=i&ir=" & j.idRisorsa) & " - " & strDtI
                Log.Write(msg, "", Log.TipoErrore.Info)
                Threading.Thread.Sleep(g.retry_timeout())
            End If
        Next
        If Not strDtI.StartsWith("001:") Then Return False
        sRig = strDtI.Substring(4).Split(ControlChars.Lf)
        For Each item In sRig
            j.incList.Add(item)
        Next

        Return True
    End Function

    Public Function getIdRisorsaList() As List(Of String)
        Dim ris As New List(Of String)
        For Each j In bkjobList
            ris.Add(j.idRisorsa)
        Next
        Return ris
    End Function

    Public Sub PostingData()
        Dim strRes As String
        For Each j As bkJob In bkjobList
            Dim sb As New Text.StringBuilder
            With sb
                ' The body is "id;path;tipo;nummod;numsec;cron;status;;". An id of 0 asks the
                ' server to assign a new one.
                .AppendFormat("{0};", j.idRisorsa)
                .Append(j.Path)
                .AppendFormat(";")
                .Append(j.Tipo.ToString())
                .AppendFormat(";")
                .Append(j.NumMod.ToString())
                .AppendFormat(";")
                .Append(j.NumSec.ToString())
                .AppendFormat(";")
                .Append(j.Cron)
                .AppendFormat(";")
                .Append(j.status)
                .AppendFormat(";;")

            End With
            ' Any reply without the "001:" prefix is saved to disk for inspection, and the
            ' remaining jobs are not sent.
            strRes = hs.HttpDataLinkPost("&c=702", sb.ToString())
            If Not strRes.StartsWith("001:") Then
                WriteHTMLdata(strRes)
                Exit Sub

            Else
                ' The reply has the form "001:;<id>", so the second ';' field is the job's id. The
                ' list posts below are keyed on this id.
                j.idRisorsa = CvType.SafeInt(strRes.Substring(4).Split(";"c)(1), 0)
            End If
            If Not SendTvData(j, "e") Then Exit Sub
            If Not SendTvData(j, "i") Then Exit Sub
        Next

    End Sub

    Private Sub WriteHTMLdata(ByVal dataHtml As String)
        Try
            ' The file name carries a day-month-year-hour-minute-second stamp, for example
            ' htmlresp150324093005.html.
            IO.File.WriteAllText(IO.Path.Combine(g.LocalLog(), _
                   String.Format("htmlresp{0:ddMMyyHHmmss}.html", Date.Now)), dataHtml)
        Catch ex As Exception
            MsgBox("Errore interno grave:" & ex.Message)
        End Try
    End Sub

    Private Function SendTvData(ByVal j As bkJob, ByVal cmd As String) As Boolean
        Dim sb As New Text.StringBuilder
        ' Blank lines are left out, and each kept line ends with LF. An empty list is still posted
        ' as an empty body.
        For Each riga As String In IIf(cmd = "e", j.excList, j.incList)
            If riga.Trim().Length > 0 Then
                sb.Append(riga)
                sb.Append(ControlChars.Lf)
            End If
        Next
        Dim strResE As String = hs.HttpDataLinkPost("&ie=" & cmd & "&c=703&ir=" & j.idRisorsa.ToString(), sb.ToString())
        If Not strResE.StartsWith("001:") Then
            WriteHTMLdata(strResE)
            Return False
        End If
        Return True
    End Function

    Private Class clsHttpSetupBkp

        Private Http As clsHttpHelper
        Private _IDtoken As String
        Public _OnLine As Boolean

        Public Sub New()
            Http = New clsHttpHelper(g.http_handle())
        End Sub

        ''' <summary>
        ''' Logs in with the contract id and pc id. A "500:" reply with at least three ';' fields is
        ''' accepted, and its first field becomes the token. Any other reply clears the online flag.
        ''' </summary>
        Private Function InitSyncSystem() As Boolean
            Dim reply As String = Http.HttpGet("id=" & g.idcontratto() & "&pc=" & g.idpc().ToString())
            If reply.StartsWith("500:") Then
                Dim tokenStr() As String = reply.Substring(4).Split(";"c)
                If tokenStr.Length < 3 Then
                    _OnLine = False
                    Return False
                End If
                _IDtoken = tokenStr(0)
                _OnLine = True

            Else
                _OnLine = False
                _IDtoken = ""
            End If
            Return _OnLine
        End Function

        Public Function HttpDataLink(ByVal Dati As String) As String
            ' The login happens lazily and is retried on every call while offline. When offline,
            ' the empty string returned fails every "001:"/"200:" prefix check in the callers.
            If Not _OnLine Then
                _OnLine = InitSyncSystem()
            End If
            If Not _OnLine Then Return String.Empty
            Return Http.HttpGet("t=" & _IDtoken & "&pc=" & g.idpc().ToString() & Dati)
        End Function

        Public Function HttpDataLinkPost(ByVal ParAdd As String, ByVal Dati As String) As String
            Dim resp As String = ""
            If Not _OnLine Then
                _OnLine = InitSyncSystem()
            End If
            If Not _OnLine Then Return String.Empty
            Dim trials As Integer
            ' Only replies starting with "001:" end the loop. Otherwise the last reply is returned
            ' after maxtrials attempts.
            Dim maxtrials As Integer = g.max_numTrials
            For trials = 1 To maxtrials
                resp = Http.HttpPost("?t=" & _IDtoken & "&pc=" & g.idpc().ToString() & ParAdd, Dati)
                If resp.StartsWith("001:") Then
                    Exit For
                Else
                    Dim msg As String = "[Tentativo " & trials & "] fallito. " & ParAdd & " - " & resp
                    Log.Write(msg, "", Log.TipoErrore.Info)
                    Threading.Thread.Sleep(g.retry_timeout())
                End If
            Next
            Return resp
        End Function

        Public Function BuildRedirectHandle(ByVal dati As String) As String
            If Not _OnLine Then
                _OnLine = InitSyncSystem()
            End If
            If Not _OnLine Then Return String.Empty
            ' The Ticks value makes each redirect URL unique, so an earlier page is not served
            ' from a cache.
            Return (g.http_handle() & "?c=901" & dati & "&t=" & _IDtoken & "&nocache=" & DateTime.Now.Ticks.ToString())

        End Function

    End Class

End Class
