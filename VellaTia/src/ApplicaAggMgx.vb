''' <summary>
''' A form that applies a product update to an installation folder and reports progress while it
''' runs. On load it initialises g, fills its labels from package keys, and warns or disables menu
''' items according to flagupd and initrepo. Clicking OK disables the button and finds the target
''' folder, first through a registry check and then by asking the user. It then builds an
''' AggiornaMgx for that folder and calls EseguiAggiornamento. The AggiornaMgx events update the
''' labels, the progress bar and retCode. The form refuses to close while the OK button is disabled.
''' </summary>
Public NotInheritable Class ApplicaAggMgx
    ''' <summary>
    ''' Set from outside the form and passed unchanged to each new AggiornaMgx.
    ''' </summary>
    Public Firma As Integer
    ''' <summary>
    ''' Exit code of the last update run, handed back to WinSync by the plug-in; 1 while no update
    ''' was applied.
    ''' </summary>
    Public retCode As Integer = 1

    ''' <summary>
    ''' Filled by DeterminaDestinazione. When the run starts, it names a folder that contains
    ''' inst\config.srv.
    ''' </summary>
    Private BelrinorPath As String
    ''' <summary>
    ''' Declared WithEvents so the handlers in the region below receive this instance's events. The
    ''' field is reassigned on every run, so only the newest instance is handled.
    ''' </summary>
    Private WithEvents Agg As AggiornaMgx

    Private Sub ApplicaAggMgx_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The OK button is disabled only for the length of StartInstallBelrinor, so its state
        ' serves as the busy flag here.
        If Not OKButton.Enabled Then
            e.Cancel = True
            MsgBox("Impossibile chiudere ora: aggiornamento in corso...", MsgBoxStyle.Critical, "ATTENZIONE")
        End If
    End Sub

    Private Sub ApplicaAggMgx_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Must run before the GetPackageKey calls below.
        g.InitAll()

        Me.LabelProductName.Text = "BelriNor"
        Me.LabelVersion.Text = g.GetPackageKey("vatt")
        Me.LabelCopyright.Text = "Weldenia S.r.l."
        Me.LabelCompanyName.Text = "Weldenia S.r.l."
        Me.TextBoxDescription.Text = InfoApplica()
        Me.lblInfo.Text = ""
        ' SafeInt falls back to 0 for a missing or non-numeric key, so only values of 2 or more
        ' show the warning. For example, "1" leaves the label empty.
        If CvType.SafeInt(g.GetPackageKey("flagupd"), 0) > 1 Then
            Me.lblInfo.Text = "ATTENZIONE: questo aggiornamento è già stato applicato."
        End If
        Me.PrimaInstallazioneToolStripMenuItem.Enabled = True
        ' Same threshold as above: initrepo of 2 or more disables the first-install menu item.
        If CvType.SafeInt(g.GetPackageKey("initrepo"), 0) > 1 Then
            Me.PrimaInstallazioneToolStripMenuItem.Enabled = False
        End If

        ' Turns off the WinForms cross-thread check, so event handlers may set control properties
        ' without Invoke.
        Control.CheckForIllegalCrossThreadCalls = False
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' Disabling before the run and re-enabling after it is what FormClosing checks.
        OKButton.Enabled = False
        StartInstallBelrinor()
        OKButton.Enabled = True
    End Sub

    Private Function InfoApplica() As String
        Return "Prima di procedere all'applicazione dell'aggiornamento, che renderà disponibile a tutti gli utenti la nuova versione del prodotto, accertarsi che nessuna stazione di lavoro fra quelle della propria organizzazione sia al lavoro su Belrinor."
    End Function
    Private Function InfoEndApplica() As String
        Return "L'applicazione dell'aggiornamento è concluso."
    End Function

    Private Sub StartInstallBelrinor()
        lblInfo.BackColor = Color.White
        lblInfo.ForeColor = Color.Black
        lblFile.Text = ""
        ' On failure the run stops before any AggiornaMgx is created, and the description text is
        ' left as it was.
        If Not DeterminaDestinazione() Then
            lblInfo.Text = "Impossibile aggiornare senza conoscere la directory di destinazione."
            Exit Sub
        End If
        Me.TextBoxDescription.Text = "Esecuzione aggiornamento..."
        Me.Agg = New AggiornaMgx(Me.Firma, Me.BelrinorPath)
        Me.Agg.EseguiAggiornamento()
        Me.lblFile.Text = ""
    End Sub

    Private Function DeterminaDestinazione() As Boolean
        Dim Found As Boolean = False
        Dim Fatto As Boolean = False
        Dim Ok As Boolean = False
        Try
            If Test4ApoKeys() Then
                Me.BelrinorPath = g.GetBelrinorDir()
            Else
                Me.BelrinorPath = ""
            End If

            ' Repeats until the path holds inst\config.srv or the user cancels the folder browser.
            ' For example, a registry path lacking that file reopens the browser with the
            ' "Destinazione errata" prompt; Cancel ends the loop with Found False.
            Do Until Fatto
                If Me.BelrinorPath.Length > 0 Then
                    If IO.File.Exists(IO.Path.Combine(Me.BelrinorPath, "inst\config.srv")) Then
                        Found = True
                        Fatto = True
                        Exit Do
                    Else
                        Me.DirInstBrowser.Description = "Destinazione errata, indicare una destinazione valida!"
                    End If
                Else
                    Me.DirInstBrowser.Description = "Destinazione dell'installazione di Belrinor:"
                End If
                Me.DirInstBrowser.SelectedPath = Me.BelrinorPath
                If Me.DirInstBrowser.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                    Found = False
                    Fatto = True
                Else
                    Me.BelrinorPath = Me.DirInstBrowser.SelectedPath
                End If
            Loop

            Ok = Found
        Catch excp As Exception
            ' Any exception, including one from GetBelrinorDir, is shown and treated as no
            ' destination.
            MsgBox(excp.Message, MsgBoxStyle.Critical, "ERRORE")
            Ok = False
        End Try
        Return Ok
    End Function

    ''' <summary>
    ''' True only when HKLM\SOFTWARE\Weldenia srl\Belrinor exists. The keys are only read, and an
    ''' access failure is caught and reported as False.
    ''' </summary>
    Private Function Test4ApoKeys() As Boolean
        Dim Res As Boolean
        Dim reg As Microsoft.Win32.RegistryKey
        Try
            Dim reg2 As Microsoft.Win32.RegistryKey
            Dim reg3 As Microsoft.Win32.RegistryKey

            ' Opened read-only. OpenSubKey returns Nothing for an absent key, which ends the test
            ' with False.
            reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", False)
            If reg Is Nothing Then
                Res = False
                Exit Try
            End If
            reg2 = reg.OpenSubKey("Weldenia srl")
            If reg2 Is Nothing Then
                reg.Close()
                Res = False
                Exit Try
            End If
            reg3 = reg2.OpenSubKey("Belrinor")
            If reg3 Is Nothing Then
                reg2.Close()
                reg.Close()
                Res = False
                Exit Try
            End If
            ' Keys are closed innermost first, after all three have been found.
            reg3.Close()
            reg2.Close()
            reg.Close()
            Res = True

        Catch excp As Exception
            Res = False
        End Try
        Return Res
    End Function

    Private Sub ImpostazioniGeneraliToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImpostazioniGeneraliToolStripMenuItem.Click
        Dim setup As New PlugSetup
        With setup
            .ShowDialog()
            ' Disposed explicitly because a form shown with ShowDialog is not disposed when it
            ' closes.
            .Dispose()
        End With
        setup = Nothing
    End Sub

#Region "EVENTI CLASSE AggiornaMgx"

    Private Sub Agg_EndAggiornamento(ByVal ExitCode As Integer) Handles Agg.EndAggiornamento
        ' Any exit code is stored for the caller. 0 colours the label green, and any other value
        ' colours it red.
        retCode = ExitCode
        If ExitCode <> 0 Then
            lblInfo.BackColor = Color.Red
            lblInfo.ForeColor = Color.Yellow
        Else
            lblInfo.BackColor = Color.Green
            lblInfo.ForeColor = Color.Yellow
        End If
        pb1.Value = pb1.Minimum
        TextBoxDescription.Text = InfoEndApplica()
        ' Lets pending paint messages run so the final colours and text appear at once.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Tipo is not used; only the description text is shown.
    ''' </summary>
    Private Sub Agg_PassoEseguito(ByVal Tipo As AggiornaMgx.TipoInfo, ByVal Descrizione As String) Handles Agg.PassoEseguito
        lblInfo.Text = Descrizione
        lblInfo.Refresh()
        Application.DoEvents()
    End Sub

    Private Sub VisualizzaLeNovitàDiQuestaVersioneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VisualizzaLeNovitàDiQuestaVersioneToolStripMenuItem.Click
        Try
            ' The link is built from the aguid package key. Errors from building it or from
            ' Process.Start are shown instead of propagating.
            Dim Link As String = g.BuildRedirectHandle("&gid=" & g.GetPackageKey("aguid"))
            System.Diagnostics.Process.Start(Link)

        Catch excp As Exception
            MsgBox("Impossibile avviare la visualizzazione:" & excp.Message, MsgBoxStyle.Critical, "ERRORE")
        End Try
    End Sub

    Private Sub Agg_RsyncOutputData(ByVal Msg As String) Handles Agg.RsyncOutputData
        ' The bar is an activity indicator, not a percentage. With Minimum 0 and Maximum 100, the
        ' value goes from 99 to 100 and is reset to 0, so the next increment never exceeds
        ' Maximum.
        pb1.Value += 1
        If pb1.Value >= pb1.Maximum Then
            pb1.Value = pb1.Minimum
        End If
        pb1.Refresh()
        lblFile.Text = Msg
        lblFile.Refresh()
    End Sub

#End Region

    Private Sub PrimaInstallazioneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrimaInstallazioneToolStripMenuItem.Click
        ' Opened as a modal dialog. It is reachable only when initrepo was below 2 at load.
        Dim frm As New frmInst1
        With frm
            .ShowDialog()
        End With
        frm = Nothing
    End Sub
End Class
