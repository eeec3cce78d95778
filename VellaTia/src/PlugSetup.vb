Imports PluginAPI
Imports System.Text


Public Class PlugSetup
    ' Oggetto che gestisce le impostazioni delle procedure "intelligenti" del plugin
    Private iniData As clsIni
    Private BelrinorPath As String

    Private Sub PlugSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BelrinorPath = g.GetBelrinorDir()
        ' An empty BelrinorPath means the install folder is unknown. Exclusion editing is locked
        ' until btnPathBelrinor sets it.
        If BelrinorPath.Length = 0 Then
            EnableAdds(False)
        End If

        ' Inizializza se non esiste il file di configurazione
        iniData = New clsIni(g.NomeFileConfig)
        With iniData
            txtDirRep.Text = .GetSettings("plug100", "repository", "")
            ' A missing key reads as "1", so backup is on by default. Any value above zero counts
            ' as enabled.
            chkBackup.Checked = CvType.SafeInt(.GetSettings("plug100", "backup1", "1"), 0) > 0
            LoadIntoList(.GetSettings("plug100", "exclude", ""))
            txtRepoSrc.Text = .GetSettings("plug100", "sorgente", "")
        End With
    End Sub

    Private Sub LoadIntoList(ByVal data As String)
        ' Carica la string passata dallo split in lista
        lstExclude.Items.Clear()
        ' Skips the empty piece left by the trailing ";" that GetExcludes writes. For example,
        ' "a/;b/;" loads two items.
        For Each item As String In data.Split(New Char() {";"c})
            If item.Length > 0 Then lstExclude.Items.Add(item)
        Next
    End Sub


    Private Sub btnDirRep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDirRep.Click
        With DirBrw
            .Description = "Specificare dove archiviare i backup"
            ' Opens the dialog at the current value.
            .SelectedPath = txtDirRep.Text
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtDirRep.Text = .SelectedPath
            End If
        End With
    End Sub


    Private Sub btnPex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPex.Click
        ClearErrors()
        With DirBrw
            .SelectedPath = BelrinorPath
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Controlla che sia nell'ambito di belrinor
                If BelrinorPath.Length > 0 AndAlso Not (.SelectedPath & IO.Path.DirectorySeparatorChar).ToLower.StartsWith(BelrinorPath.TrimEnd(IO.Path.DirectorySeparatorChar).ToLower & IO.Path.DirectorySeparatorChar) Then
                    ErrDataEntry.SetError(btnPex, "E' possibile escludere le sole sottocartelle di Belrinor!")
                    Exit Sub
                End If
                Dim dirmagix As String = BelrinorRsync(.SelectedPath)
                If dirmagix.Length > 0 Then lstExclude.Items.Add(dirmagix)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Turns a chosen folder into a path relative to BelrinorPath, with "/" separators and a
    ''' trailing "/". For example, with BelrinorPath "C:\Belrinor", "C:\Belrinor\dati\arch" gives
    ''' "dati/arch/". The install folder itself gives "", which callers do not add.
    ''' </summary>
    Private Function BelrinorRsync(ByVal strPath As String) As String
        Dim tmp As String
        ' Cerca il path di belrinor e ritorna quello in stile rsync (separatore /)
        If strPath.ToLower.StartsWith(BelrinorPath.ToLower) Then
            tmp = strPath.Substring(BelrinorPath.Length).Replace("\", "/")
        Else
            tmp = strPath.Replace("\", "/")
        End If
        ' Se resta qualcosa? O direttamente la stringa vuota
        If tmp.Length > 2 AndAlso tmp.Substring(1, 2) = ":/" Then
            If tmp.Length > 3 Then
                tmp = tmp.Substring(3)
            Else
                tmp = String.Empty
            End If
        End If
        If tmp.StartsWith("/") Then
            If tmp.Length > 1 Then
                tmp = tmp.Substring(1)
            Else
                tmp = String.Empty
            End If
        End If
        ' The trailing "/" makes every non-empty entry end the same way, for example "dati/".
        If tmp.Length > 0 And Not tmp.EndsWith("/") Then tmp &= "/"
        Return tmp
    End Function

    Private Sub btnMex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMex.Click
        ClearErrors()
        If lstExclude.SelectedItems.Count > 0 Then
            ' Only the first selected item is removed.
            lstExclude.Items.Remove(lstExclude.SelectedItems(0))
        Else
            ErrDataEntry.SetError(btnMex, "Prima selezionare un elemento da cancellare.")
        End If
    End Sub

    Private Sub EnableAdds(ByVal Modo As Boolean)
        btnPathBelrinor.Visible = Not Modo
        btnMex.Enabled = Modo
        btnPex.Enabled = Modo
        lstExclude.Enabled = Modo
    End Sub

    Private Sub btnPathBelrinor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPathBelrinor.Click
        ' Asks again until the chosen folder contains "inst\config.srv". Cancelling leaves the
        ' loop with the last chosen value.
        Do While Not (BelrinorPath.Length > 0 AndAlso System.IO.File.Exists(IO.Path.Combine(BelrinorPath, "inst\config.srv")))
            With DirBrw
                If BelrinorPath.Length > 0 Then
                    .Description = "Destinazione errata, indicare una destinazione valida!"
                Else
                    .Description = "Destinazione dell'installazione di Belrinor:"
                End If
                .SelectedPath = BelrinorPath
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    BelrinorPath = .SelectedPath
                Else
                    Exit Do
                End If
            End With
        Loop
        EnableAdds(BelrinorPath.Length > 0)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ClearErrors()
        ' Effettua gli ultimi controlli, per la consistenza dei dati e per l'uso di questo programma
        If chkBackup.Checked Then
            ' Se backup occorre scegliere path
            If txtDirRep.Text.Length = 0 Then
                ErrDataEntry.SetError(chkBackup, "Se si desidera il backup, occorre specificarne la destinazione!")
                Exit Sub
            Else
                ' Controlla che il backup non coincida con il repository sorgente (startswith)
                If txtRepoSrc.Text.Length > 0 AndAlso (txtRepoSrc.Text.ToLower.StartsWith(txtDirRep.Text.ToLower) _
                    Or txtDirRep.Text.ToLower.StartsWith(txtRepoSrc.Text.ToLower)) Then
                    ErrDataEntry.SetError(chkBackup, "Il repository sorgente e quello di backup non possono " & _
                                          "coincidere o usare relative sottocartelle.")
                    Exit Sub
                End If

            End If
        End If

        ' P.P. Controlla lo stato della directory per l'installazione della procedura
        If BelrinorPath.Trim.Length > 0 Then
            ' Il backup, se in Belrinor deve essere escluso!
            If txtDirRep.Text.ToLower.StartsWith(BelrinorPath.ToLower) AndAlso Not InEsclusione(BelrinorRsync(txtDirRep.Text)) Then
                ' A backup folder inside the install folder is accepted only if that exact path,
                ' in the relative form the list holds, is among the exclusions.
                ErrDataEntry.SetError(btnDirRep, "E' possibile specificare una destinazione per backup " & _
                                      "nell'ambito di Belrinor, solo se esclusa dalla copia.")
                Exit Sub
            End If
            ' Controlla che si installi qualcosa
            If InEsclusione(BelrinorPath) Then
                ' Excluding the whole install folder would leave nothing to update.
                ErrDataEntry.SetError(btnMex, "Escludendo l'intera cartella di Belrinor, non verrebbe aggiornato nulla!")
                Exit Sub
            End If
        Else
            ' La directory Belrinor(c) dovrà pur essere spacificata
            btnPathBelrinor.Visible = True
            ErrDataEntry.SetError(btnPathBelrinor, "Specificare la directory valida per Belrinor(c)")
            Exit Sub
        End If
        ' P.p. repository sorgente non è nell'ambito di Belrinor
        If txtRepoSrc.Text.Length > 0 Then
            ' The source and the install folder must not contain each other, checked in both
            ' directions.
            If txtRepoSrc.Text.ToLower.StartsWith(BelrinorPath.ToLower) _
                                Or BelrinorPath.ToLower.StartsWith(txtRepoSrc.Text.ToLower) Then
                ErrDataEntry.SetError(btnRepoSrc, "Il repository sorgente non può insistere in quello di Belrinor(c).")
                Exit Sub
            End If
        Else
            ErrDataEntry.SetError(btnRepoSrc, "Il repository sorgente è obbligatorio.")
            Exit Sub
        End If

        With iniData
            ' Both checks above have already passed, so modo is always "6" here.
            Dim modo As String = IIf(BelrinorPath.Length > 0 And txtRepoSrc.Text.Length > 0, "6", "0")
            .WriteSettings("plug100", "checked", modo)
            .WriteSettings("plug100", "repository", txtDirRep.Text)
            .WriteSettings("plug100", "backup1", IIf(chkBackup.Checked = True, "1", "0"))
            .WriteSettings("plug100", "exclude", GetExcludes)
            .WriteSettings("plug100", "sorgente", txtRepoSrc.Text)
        End With
        ' Every failed check exits before any write, so settings are saved whole or not at all.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each non-empty entry is followed by ";", so ["a/", "b/"] gives "a/;b/;". An empty list gives
    ''' "".
    ''' </summary>
    Private Function GetExcludes() As String
        ' Restituisce una stringa di esclusioni
        Dim sb As New StringBuilder
        For Each item As Object In lstExclude.Items
            If CvType.SafeString(item, "").Length > 0 Then
                sb.Append(CvType.SafeString(item, ""))
                sb.Append(";")
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Matches whole entries only, ignoring case. It is not a prefix test, so a subfolder of an
    ''' excluded entry does not count.
    ''' </summary>
    Private Function InEsclusione(ByVal dirtest As String) As Boolean
        ' Verifica se la directory passata è inserita nelle esatte esclusioni
        For Each item As Object In lstExclude.Items
            If CvType.SafeString(item, "").Length > 0 AndAlso _
                            CvType.SafeString(item, "").ToLower = dirtest.ToLower Then Return True
        Next
        Return False
    End Function

    Private Sub ClearErrors()
        ' Toglie messaggi d'ufficio
        ErrDataEntry.SetError(btnPex, "")
        ErrDataEntry.SetError(btnMex, "")
        ErrDataEntry.SetError(chkBackup, "")
        ErrDataEntry.SetError(btnRepoSrc, "")
        ErrDataEntry.SetError(btnDirRep, "")
        ErrDataEntry.SetError(btnPathBelrinor, "")
    End Sub

    Private Sub btnRepoSrc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRepoSrc.Click
        With DirBrw
            .Description = "Specificare dove trovare gli aggiornamenti"
            .SelectedPath = txtRepoSrc.Text
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtRepoSrc.Text = .SelectedPath
            End If
        End With
    End Sub
End Class
