Imports System.Text.RegularExpressions

''' <summary>
''' Gestisce il passo della riga dei custom steps passati dal server (command 203)
''' Simula in parte il comportamento dei comandi Jobsync
''' </summary>
Public Class clsPassi
    ''' <summary>
    ''' One custom step parsed from a server line starting with "203:0". Compila must run before the
    ''' step's Opzioni, SrcAdd and DstAdd are used.
    ''' </summary>
    Public DaSaltare As Boolean = False
    Public Opzioni As String
    Public DstAdd As String
    Public SrcAdd As String
    Public NumRiga As Integer
    Public NextStep As Integer
    Public TipoMerge As Integer
    Public ComandoOk As Boolean = False
    Public Motivo As String
    Public Livello As Integer
    Public IDpasso As Integer
    Public Compiled As Boolean = False
    Private MyKeyStr As String
    Private Job As JobSync
    Private IDsuper As Integer = 0, IDaggio As Integer = 0, IDriga As Integer = 0, IDcliente As Integer = 0

    Public Sub New()
        ComandoOk = False
    End Sub

    ''' <summary>
    ''' Il comando deve essere almeno del tipo:
    ''' 
    ''' 203:0;1;3;|{RCONTRATTO}./remtoevo|;C:\;1;1;2365;
    ''' 
    ''' </summary>
    Public Sub New(Riga As String, Padre As JobSync)
        Job = Padre
        ComandoOk = False
        ' At least 12 ";"-separated fields are required. Field 0 holds the command code and is not
        ' read.
        Dim term = Split(Riga, ";")
        If term.Length < 12 Then
            Motivo = "Sequenza parametri errata"
            Exit Sub
        End If
        Livello = CvType.SafeInt(term(1), 0)
        IDpasso = CvType.SafeInt(term(2), 0)
        Opzioni = term(3)
        SrcAdd = term(4)
        DstAdd = term(5)
        TipoMerge = CvType.SafeInt(term(6), 0)
        NextStep = CvType.SafeInt(term(7), 0)
        NumRiga = CvType.SafeInt(term(8), 0)
        IDriga = CvType.SafeInt(term(9), 0)
        IDsuper = CvType.SafeInt(term(10), 0)
        IDcliente = CvType.SafeInt(term(11), 0)

        Compiled = False
        ComandoOk = True
    End Sub

    ''' <summary>
    ''' At least 4 comma fields are required. Field 0 gives IDaggio, and field 3 must equal NumRiga
    ''' or the key is rejected.
    ''' </summary>
    Private Function ParseKeyStr() As Boolean
        If MyKeyStr.Length < 4 Then Return False
        Dim Lt As String() = MyKeyStr.Split(",")

        If Lt.Length < 4 Then Return False
        IDaggio = CvType.SafeInt(Lt(0), 0)
        IDriga = CvType.SafeInt(Lt(3), 0)
        If IDriga <> NumRiga Then Return False
        Return True
    End Function

    ''' <summary>
    ''' il compila deve cercare gli sottointestali che richiedono interventi specifici del client
    ''' Da sostituire:
    ''' {dw:nomefile}
    ''' che va interpretato richiedendo al server il file chiamato nomefile
    ''' {testfile:pathrelativa}
    ''' che deve interpretare la directory del contratto escludendo il comando se non esiste.
    ''' </summary>
    ''' <returns>In errore di parse ritorna false, se tutto ok torna True</returns>
    Public Function Compila() As Boolean
        ' This guard keeps downloads and copies to one run per step. After a failed run Compiled
        ' stays False, so a later call retries, keeping any tags already replaced in Opzioni.
        If Compiled Then Return True

        Dim o As String = Me.Opzioni
        ' Tags hold letters, digits, colons and spaces only, so "{dw:a.txt}" is not matched and
        ' stays in Opzioni as written. A "{contratto}" inside Opzioni is matched and removed as
        ' unknown, because fixed tokens are only replaced in SrcAdd and DstAdd.
        Dim Pattern As New Regex("\{([A-z]+\d*\:*( [A-z]+\d*)*)+\}")
        Dim TheMatches As MatchCollection = Pattern.Matches(o)
        Dim Tag As String

        If TheMatches Is Nothing Then
            Compiled = True
            Return True
        End If

        For Each m As Match In TheMatches
            Tag = m.Value
            If Tag.StartsWith("{dw:") Then
                If Not SureDownData(Tag) Then
                    Return False
                End If
                Continue For
            End If
            If Tag.StartsWith("{fs:") Then
                If Not SureFsData(Tag) Then Return False
                Continue For
            End If
            If Tag.StartsWith("{testfile:") Then
                ' Each test tag overwrites DaSaltare, so with several tags the last one decides.
                DaSaltare = VerificaFs(Tag, "file")
            ElseIf Tag.StartsWith("{testdir:") Then
                DaSaltare = VerificaFs(Tag, "dir")
            Else
                '' tag inesistente, lo elimino dalle opzioni.
                Opzioni = Opzioni.Replace(Tag, "")
            End If

        Next

        ' infine sostituisco in ogni caso gli elementi fissi
        If SrcAdd.Length > 0 Then SrcAdd = ReplaceFixedTokens(SrcAdd)
        If DstAdd.Length > 0 Then DstAdd = ReplaceFixedTokens(DstAdd)

        Compiled = True
        Return True
    End Function

    Private Function ReplaceFixedTokens(srcData As String) As String
        srcData = srcData.Replace("{contratto}", Job.ParentCmd.IDcontratto)
        srcData = srcData.Replace("{idaggiornamento}", Job.IDaggio.ToString)
        srcData = srcData.Replace("{idrivenditore}", IDsuper.ToString)
        Return srcData
    End Function

    Private Function SureDownData(Tag As String) As Boolean
        Dim nomeFile As String = ExtractToken(Tag)
        If nomeFile.Length = 0 Then
            Motivo = "Parse livello 2 fallito:" & Tag
            Return False
        End If

        '' comando 204 
        ' Pass cmd=7, t=<token>, [c=id_contratto], <id aggiornamento>, <id del passo>
        Dim TheData As String = Job.Http.HttpGet("t=" & Job.ParentCmd.IDtoken & "&c=7&i=" & Job.IDaggio.ToString & "&pp=" & IDpasso.ToString & "&tag=" & IDriga & "." & nomeFile)
        ' The request sends t=token, c=7, i=IDaggio, pp=IDpasso and tag="<IDriga>.<name>", for
        ' example tag=12.cfg. On a failed call HttpGet returns "", which fails this check with an
        ' empty text after "->".
        If Not TheData.StartsWith("001:") Then
            Motivo = "Errore leggendo la risorsa collegata:" & nomeFile & "->" & TheData
            Return False
        End If

        ' This check must come before the length check: "001:0" is only 5 characters. No file is
        ' written, but the tag still points to ./repo/<name>.
        If TheData.StartsWith("001:0") Then
            Dim msg = "WARNING: risorsa dichiarata ma vuota. Eliminare per aumentare le prestazioni:" & nomeFile & " " & IDriga
            Log.Write(msg, "", Log.TipoErrore.Info)
            ' Non accade niente il comando viene eseguito.
            Opzioni = Opzioni.Replace(Tag, "./repo/" & nomeFile)
            Return True
        End If

        If TheData.Length < 6 Then
            Motivo = "Risposta dal server non interpretabile:" & TheData
            Return False
        End If

        ' The expected layout is "001:N;data", with ";" at index 5 and data from index 6. For
        ' example, "001:1;abc" writes "abc".
        If TheData.Substring(5, 1) <> ";" Then
            Motivo = "Risposta dal server non interpretabile:" & TheData
            Return False
        End If
        ' scrivo il file
        Dim fullFname As String = System.IO.Path.Combine(g.LocalRsyncRepo, nomeFile)
        ' The name must resolve inside the repo folder. "..\x" or an absolute path is rejected.
        If Not StaNellaCartella(g.LocalRsyncRepo, fullFname) Then
            Motivo = "Nome della risorsa non valido:" & nomeFile
            Return False
        End If
        Try
            ' WriteAllText replaces any existing file with the same name.
            System.IO.File.WriteAllText(fullFname, PulisciBigData(TheData.Substring(6)))

        Catch ex As Exception
            Motivo = "Errore scrivendo localmente la risorsa:" & ex.Message
            Return False
        End Try

        Opzioni = Opzioni.Replace(Tag, "./repo/" & nomeFile)
        Return True

    End Function


    ''' <summary>
    ''' Blank lines are dropped, spaces are trimmed at both ends, and every kept line ends with
    ''' CRLF. Example: "a \r\n\r\n b" becomes "a\r\nb\r\n". Lines separated only by LF stay joined.
    ''' </summary>
    Private Function PulisciBigData(strData As String) As String
        '' Il formato del comando di ritorno casca a capo sui crlf che 
        ' sono da considerarsi vuoti, vanno cleanati prima di scrivere il file.

        Dim mystr As New Text.StringBuilder
        Dim t1 As String
        Dim linee() As String = Split(strData, vbCrLf)
        For Each ln In linee
            t1 = ln.Trim(vbCr, " ", vbLf)
            If t1.Length > 0 Then
                mystr.Append(t1)
                mystr.Append(vbCrLf)
            End If
        Next
        Return mystr.ToString

    End Function
    Private Function SureFsData(Tag As String) As Boolean
        Dim nomefile As String = ExtractToken(Tag)
        If nomefile.Length = 0 Then
            Motivo = "Parse livello 2 fallito:" & Tag
            Return False
        End If

        Dim sf As String = System.IO.Path.Combine(g.repo_path, nomefile)
        Dim tf As String = System.IO.Path.Combine(g.LocalRsyncRepo, nomefile)

        If Not StaNellaCartella(g.repo_path, sf) OrElse Not StaNellaCartella(g.LocalRsyncRepo, tf) Then
            Motivo = "Nome della risorsa non valido:" & nomefile
            Return False
        End If

        If Not System.IO.File.Exists(sf) Then
            Motivo = "Verificare la path del repository speciale locale. manca il file " & sf & " richiesto nella copia"
            Return False
        End If

        Try
            ' The copy of an earlier run is overwritten.
            System.IO.File.Copy(sf, tf, True)
        Catch ex As Exception
            Motivo = "Errore scrivendo localmente la risorsa:" & ex.Message
            Return False
        End Try

        Opzioni = Opzioni.Replace(Tag, "./repo/" & nomefile)
        Return True
    End Function

    Private Function VerificaFs(Tag As String, tipo As String) As Boolean
        ' questo comando non popola le opzioni, pertanto le deve svuotare
        ' successivamente.
        Opzioni = Opzioni.Replace(Tag, "")

        '' se il flag testfile: è messo a True indica che è un comando da saltare.
        ' questo bit viene letto dall'esecutore dei comandi. Dopo aver compilato correttamente 
        ' dovremo controllare se vanno eseguiti o meno.
        ' in questo modo il bit viene reimpostato ad ogni lettura
        Dim nomefile As String = ExtractToken(Tag)
        ' The tag is already removed from Opzioni at this point, so a malformed test tag is
        ' dropped and DaSaltare becomes False.
        If nomefile.Length = 0 Then
            Motivo = "Parse livello 2 fallito:" & Tag
            Return False
        End If
        Try
            Dim pf As String = System.IO.Path.Combine(Job.ParentCmd.BuildDestinazioneAggiornamenti(Job, ""), nomefile)
            ' True means the path is missing, so the step is marked to be skipped.
            If tipo = "dir" Then Return Not System.IO.Directory.Exists(pf)
            Return Not System.IO.File.Exists(pf)
        Catch ex As Exception
            ' se ho in un qualche modo un errore, il comando lo considero come da non eseguire.
            Dim msg = "Errore interno verificando l'esistenza di file/dir il passo viene saltato:" & ex.Message
            Log.Write(msg, "", Log.TipoErrore.Info)
            Return True
        End Try

    End Function


    ''' <summary>
    ''' The base gets a trailing separator before the prefix test, so with base "C:\repo" the path
    ''' "C:\repo2\x" is rejected. An empty base means the current directory. Any path error gives
    ''' False.
    ''' </summary>
    Private Shared Function StaNellaCartella(cartella As String, percorso As String) As Boolean
        Try
            Dim baseDir As String = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(cartella), ".", cartella))
            baseDir = baseDir.TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
            Dim pieno As String = System.IO.Path.GetFullPath(percorso)
            Return pieno.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function ExtractToken(Tok As String) As String

        ' The token is the text between the first ":" and the first "}". "{dw:a}" gives "a", and
        ' "{dw:}" gives "", which callers treat as a parse failure.
        Dim Sc As Integer = Tok.IndexOf(":")
        Dim Ec As Integer = Tok.IndexOf("}")
        If Sc > 0 And Ec > Sc Then
            Return Tok.Substring(Sc + 1, Ec - Sc - 1)
        End If
        Return ""
    End Function

End Class
