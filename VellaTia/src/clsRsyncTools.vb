' Builds an rsync command line from an executable path, options, include and exclude patterns, a
' source and a destination. It runs the command through ProcShell.ExecuteWithEvents and judges
' success from the exit code and the summary text. Patterns collect in StringBuilders, are written
' to text files before each run, and are passed with --exclude-from and --include-from. Output
' lines are relayed live as RsyncOutputData, and diagnostics go out through DebugMessages. The
' builders persist between runs, so ClearCommand or the Clear methods must be called before
' building an unrelated command.
Imports System.Text

Public Class clsRsyncTools
    ''' <summary>
    ''' Used only when no option was added before building.
    ''' </summary>
    Const Default_Options As String = " -avzin --delete "
    ''' <summary>
    ''' Pattern file paths, recomputed on every build.
    ''' </summary>
    Private ex_file, in_file As String
    Public Enum TipoInfo
        Info
        Warning
        Errore
    End Enum
    Public Enum LivelloDebug
        Nessuno
        Verbose
    End Enum

    Public Event DebugMessages(ByVal tipoMsg As TipoInfo, ByVal strOut As String)
    Public Event RsyncOutputData(ByVal testo As String)

    ''' <summary>
    ''' Set these before EsegueRsync; ClearCommand empties sorgente and destinazione but leaves
    ''' rsync_path.
    ''' </summary>
    Public comando_rsync, rsync_path, sorgente, destinazione As String
    ''' <summary>Exit code of the last run's shell.</summary>
    Public ExitCode As Integer
    Public DebugFlag As LivelloDebug

    ''' <summary>
    ''' Stdout of the last run; it is empty if ProcShell.TraceOut was turned off.
    ''' </summary>
    Private LastResponseInfo As String

    Dim sb_exclude As New StringBuilder
    Dim sb_include As New StringBuilder
    Dim sb_opzioni As New StringBuilder


    Public Sub ClearCommand()
        sb_exclude.Length = 0
        sb_include.Length = 0
        destinazione = ""
        sorgente = ""
        sb_opzioni.Length = 0
    End Sub
    Public Sub add_exclude(ByVal ex As String)
        'Add pattern to the exlude list for rsync; one a line, as WriteExtFile splits them
        If sb_exclude.Length > 0 Then sb_exclude.Append(ControlChars.Cr)
        sb_exclude.Append(ex)
    End Sub

    Public Sub add_include(ByVal ex As String)
        'Add pattern to the include list for rsync; one a line, as WriteExtFile splits them
        If sb_include.Length > 0 Then sb_include.Append(ControlChars.Cr)
        sb_include.Append(ex)
    End Sub
    ''' <summary>
    ''' Options are joined by single spaces: "-a" then "--delete" gives "-a --delete".
    ''' </summary>
    Public Sub add_options(ByVal ex As String)
        'Add option to the option list for rsync
        If sb_opzioni.Length > 0 Then sb_opzioni.Append(" ")
        sb_opzioni.Append(ex)
    End Sub
    Public Sub ClearOptions()
        sb_opzioni.Length = 0
    End Sub

    Public Sub ClearInclude()
        sb_include.Length = 0
    End Sub

    Public Sub ClearExclude()
        sb_exclude.Length = 0
    End Sub

    Sub New()

    End Sub
    Sub New(ByVal comando As String)
        rsync_path = comando
    End Sub
    Sub New(ByVal comando As String, ByVal src As String, ByVal destinaz As String)
        rsync_path = comando
        sorgente = src
        destinazione = destinaz
    End Sub

    ''' <summary>
    ''' The option paths use only the file name under ./repo/, relative to the folder the shell
    ''' changes into.
    ''' </summary>
    Private Function build_command() As String
        ' Crea il file da utilizzare come exclude
        Dim exc As String = ""
        Dim inc As String = ""
        ' The default is stored in sb_opzioni itself, so a later add_options call adds to it
        ' instead of replacing it.
        If sb_opzioni.Length = 0 Then sb_opzioni.Append(Default_Options)
        ex_file = BuildExtFileName("exc")
        ' The old file is deleted even when no patterns follow, so no stale list remains.
        If IO.File.Exists(ex_file) Then IO.File.Delete(ex_file)
        ' A whitespace-only list writes no file and adds no option.
        If sb_exclude.ToString.Trim.Length > 0 Then
            ' On a write failure (-1) the option is left out, and rsync runs without that list.
            If WriteExtFile(ex_file, sb_exclude.ToString()) < 0 Then
                exc = ""
            Else
                exc = "--exclude-from=./repo/" & IO.Path.GetFileName(ex_file)
            End If
        End If
        ' Crea il file da utilizzare come include
        in_file = BuildExtFileName("inc")
        If IO.File.Exists(in_file) Then IO.File.Delete(in_file)
        If sb_include.ToString.Trim.Length > 0 Then
            If WriteExtFile(in_file, sb_include.ToString()) < 0 Then
                inc = ""
            Else
                inc = "--include-from=./repo/" & IO.Path.GetFileName(in_file)
            End If
        End If

        ' Empty parts leave extra spaces. Example: "rsync.exe" with source "C:\Data" and
        ' destination "E:\Bak" ends in "/cygdrive/c/data/" "/cygdrive/e/bak/", each in quotes so
        ' that a folder name may hold spaces.
        Return rsync_path & " " & sb_opzioni.ToString() & " " & exc & " " & inc & " " & Chr(34) & ExpandDriveCw(sorgente, "c") & Chr(34) & " " & Chr(34) & ExpandDriveCw(destinazione, "c") & Chr(34)

    End Function
    ''' <summary>
    ''' Returns True only if stdout holds all three rsync summary phrases and RsyncError is False.
    ''' </summary>
    Public Function EsegueRsync() As Boolean
        Try
            comando_rsync = build_command()
            If comando_rsync.Length = 0 Then
                RaiseEvent DebugMessages(TipoInfo.Errore, "Elementi del comando inesistenti")
                Return False
            End If
            Dim myrsync As New ProcShell(comando_rsync)
            If DebugFlag > LivelloDebug.Nessuno Then
                RaiseEvent DebugMessages(TipoInfo.Info, comando_rsync)
            End If
            ' Each line is relayed while rsync runs, not after it ends.
            AddHandler myrsync.MessageOut, AddressOf RiceveRighe
            ExitCode = myrsync.ExecuteWithEvents()
            LastResponseInfo = myrsync.stdOutputBuffer
            If DebugFlag > LivelloDebug.Nessuno Then
                RaiseEvent DebugMessages(TipoInfo.Info, LastResponseInfo)
            End If
            ' Example: exit code 24 with the full summary gives True; exit code 0 without "speedup
            ' is " gives False.
            If (LastResponseInfo.IndexOf("bytes/sec") > 0) And (LastResponseInfo.IndexOf("total size is ") > 0) And (LastResponseInfo.IndexOf("speedup is ") > 0) And (Not myrsync.RsyncError) Then
                If DebugFlag > LivelloDebug.Nessuno Then RaiseEvent DebugMessages(TipoInfo.Info, "Comando eseguito:" & comando_rsync)
                Return True
            End If
            ' Raised whatever DebugFlag is, so callers always see a failed run.
            RaiseEvent DebugMessages(TipoInfo.Errore, "Responso irregolare:" & myrsync.stdErrorResult)
            If DebugFlag > LivelloDebug.Nessuno Then
                RaiseEvent DebugMessages(TipoInfo.Info, LastResponseInfo)
            End If
            Return False
        Catch ex As Exception
            RaiseEvent DebugMessages(TipoInfo.Errore, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Raised on whatever thread ProcShell's handlers run on.
    ''' </summary>
    Private Sub RiceveRighe(ByVal strLinea As String)
        RaiseEvent RsyncOutputData(strLinea)
    End Sub

    ''' <summary>
    ''' "C:\Data\Sub" becomes "/cygdrive/c/data/sub/" and "E:\Bak" becomes "/cygdrive/e/bak/"; the
    ''' whole path is lowercased.
    ''' </summary>
    Public Shared Function ExpandDriveCw(ByVal MyPath As String, Optional drv As String = "c") As String
        ' Espande il drive con la forma /cygdrive/drive/
        If MyPath.Length = 0 Then Return MyPath
        If MyPath.Substring(1, 1) = ":" Then drv = MyPath.Substring(0, 1).ToLower
        If MyPath.ToLower.StartsWith(drv & ":\") Then
            Dim retDir = MyPath.ToLower.Replace(drv & ":\", "/cygdrive/" & drv & "/").Replace("\", "/")
            ' The trailing slash makes rsync copy the folder's contents rather than the folder
            ' itself.
            Return CStr(IIf(retDir.EndsWith("/"), retDir, retDir & "/"))
        End If
        ' Paths without a drive letter only gain a trailing "/", for example "host::mod" becomes
        ' "host::mod/".
        Return CStr(IIf(MyPath.EndsWith("/"), MyPath, MyPath & "/"))
    End Function

    ''' <summary>
    ''' The same prefix and g.Firma give the same name each time, so each build overwrites the
    ''' previous file.
    ''' </summary>
    Private Function BuildExtFileName(prefix As String) As String
        ' Crea un nome di file con estensione .txt
        Return IO.Path.Combine(g.LocalRsyncRepo, prefix & g.Firma.ToString & ".txt")
    End Function

    Private Function WriteExtFile(ByVal path As String, ByVal Content As String) As Integer
        Try
            ' Scinde il contenuto in linee
            Dim lines() As String = Content.Trim().Split(ControlChars.Cr)
            Dim NumLine As Integer = 0
            ' Rimuove il file se esiste
            If IO.File.Exists(path) Then IO.File.Delete(path)
            ' Scrive i dati nel file
            For Each ln As String In lines
                ' Blank or space-only entries are skipped.
                Dim txtLine = ln.Trim(ControlChars.Cr, " ")
                If txtLine.Length > 0 Then
                    ' Each pattern ends with a lone CR.
                    IO.File.AppendAllText(path, txtLine & ControlChars.Cr) ' Scrive nel file
                    NumLine += 1
                End If
            Next
            ' Returns 1 if any line was written and 0 if none was; the Catch returns -1.
            Return IIf(NumLine > 0, 1, 0)
        Catch ex As Exception
            RaiseEvent DebugMessages(TipoInfo.Errore, "creando il file ex/in:" & ex.Message)
            Return -1
        End Try

    End Function

End Class
