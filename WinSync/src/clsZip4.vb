' Backs up a folder tree as one 7z archive per directory, each holding only that directory's own
' files, placed under Root2Backup at the same relative path. When GlobalPassw is set, each archive
' is then encrypted with openssl. 7za and openssl run from the rsync subfolder through ProcShell,
' with their output forwarded to Log. A failing step stops the walk and leaves its exit code in
' LastExitCode.
Imports System.IO

Public Class clsZip4
    Private p As ProcShell
    Public Root2Backup As String
    ''' <summary>
    ''' Holds the external tool's exit code after a failed command, or 5012 when running the command
    ''' itself threw.
    ''' </summary>
    Public LastExitCode As Integer = 0
    ''' <summary>
    ''' An empty string disables encryption; any other value is used as the openssl password.
    ''' </summary>
    Public GlobalPassw As String = ""

    Private Function ZipInstalled() As Boolean
        Try
            If Not File.Exists(Path.Combine(Application.StartupPath, "Ionic.Zip.Reduced.dll")) Then Return False
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Example: with Root2Backup "E:\bak", "C:\data\docs" is zipped to "E:\bak\data\docs\docs.7z",
    ''' then each subfolder is processed recursively. The first failure returns False and skips the
    ''' remaining folders.
    ''' </summary>
    Public Function CompattaPath(strStart As String) As Boolean
        Try
            Dim str_Dir As String
            Dim pathWithoutDrive As String = GetPathWithoutDrive(strStart)
            Dim zPath As String = IO.Path.Combine(Root2Backup, pathWithoutDrive.TrimStart("/"c))
            Dim BaseDir As String = IO.Path.GetFileNameWithoutExtension(strStart)
            Dim strZipFile As String = IO.Path.Combine(zPath, BaseDir & ".7z")

            '#1
            If ZipDirectoryFiles(strStart, strZipFile) = False Then Return False
            '#2
            For Each str_Dir In Directory.GetDirectories(strStart)
                If Not CompattaPath(str_Dir) Then Return False
            Next
            Return True
        Catch aa As ApplicationException
            Return False
        End Try
    End Function
    ''' <summary>
    ''' "C:\data" gives "data" and "\\srv\share" gives "srv\share". Any other path is returned
    ''' unchanged. Input must be at least three characters long, or Substring throws.
    ''' </summary>
    Private Function GetPathWithoutDrive(pth As String) As String
        If (pth.Substring(1, 2) = ":\") Then
            Return pth.Substring(3)
        ElseIf pth.Substring(0, 2) = "\\" Then
            Return pth.Substring(2)
        Else : Return pth
        End If
    End Function
    Public Function ZipDirectoryFiles(ByVal strPath2Zip As String, ByVal strZipFile As String) As Boolean
        Try
            Dim arg2 As String = " " & Chr(34) & IO.Path.Combine(strPath2Zip, "*") & Chr(34) & " "
            Dim arg1 = Chr(34) & IO.Path.Combine(Application.StartupPath, "rsync\7za.exe") & Chr(34) & " a "
            Dim arg3 As String = " " & Chr(34) & strZipFile & Chr(34) & " "
            ' The -xr!*\* switch excludes entries inside subfolders, so each archive holds only
            ' this folder's own files, and CompattaPath handles the subfolders.
            Dim arg4 As String = " -uq0p0 -y -xr!*\* -t7z "
            Dim flg As Boolean = EsegueCmdExternal(arg1 & arg4 & arg3 & arg2)
            ' Encryption runs only after a successful zip, and the result is True only when both
            ' steps succeed.
            If GlobalPassw.Length > 0 And flg Then
                Dim flgCont As Boolean = EsegueOpenSSLExternal(strZipFile)
                flg = flg And flgCont
            End If
            Return flg
        Catch ex As Exception
            Log.Write(ex.Message, "ZipDirectoryFiles", Log.TipoErrore.Erro)
            Return False
        End Try
    End Function
    Private Function EsegueOpenSSLExternal(strZipFile As String) As Boolean
        If GlobalPassw.Length > 0 Then
            Dim arg1 = Chr(34) & Path.Combine(Application.StartupPath, "rsync\openssl.exe") & Chr(34) & " enc -a -aes128 "
            Dim arg2 = "-in " & Chr(34) & strZipFile & Chr(34) & " "
            Dim arg3 = "-out " & Chr(34) & strZipFile & ".enc" & Chr(34) & " "
            ' -a writes base64 and -nosalt makes the same password and input always give the same
            ' output. The password reaches openssl through the environment that cmd.exe inherits,
            ' not the command line. The plain archive is deleted only when openssl succeeds.
            Environment.SetEnvironmentVariable("WINSYNC_ZIPPASSW", GlobalPassw)
            Dim arg4 = "-pass env:WINSYNC_ZIPPASSW -nosalt"
            Dim flg As Boolean = EsegueCmdExternal(arg1 & arg2 & arg3 & arg4)
            If flg Then File.Delete(strZipFile)
            Return flg
        End If
        Return False
    End Function

    ''' <summary>
    ''' The process runs with useRunAs set, so it uses the configured command account when one
    ''' exists. Success means exit code 0 or 24, as defined by ProcShell.RsyncError.
    ''' </summary>
    Private Function EsegueCmdExternal(comando_ As String) As Boolean
        Dim FUNZ As String = "EsegueCmdExternal"
        Try
            p = New ProcShell(comando_)
            p.TraceErrEvent = New ProcShell.TraceError(AddressOf OutStringErr)
            p.TraceOutEvent = New ProcShell.TraceOutput(AddressOf OutStringTxt)
            p.logDebug = debug_level() > 1
            p.useRunAs = True
            If debug_level() > 1 Then Log.TraceOut("*Esecuzione:" & p.Comando, True)
            ' The lowered output is used only for debug tracing below.
            Dim csrResult As String = p.ExecuteGetString.ToLower
            If Not p.RsyncError() Then
                If debug_level() > 1 Then Log.TraceOut("*Risposta  ok", True)
                Return True
            End If
            If debug_level() > 1 Then Log.TraceOut("*Risposta  :" & csrResult, True)
            If debug_level() > 1 Then Log.TraceOut("*exit code :" & p.ReturnCode, False)
            If p.RsyncError Then
                LastExitCode = p.ReturnCode
            Else
                LastExitCode = 9002
            End If
            p = Nothing
            Return False
        Catch ex As Exception
            LastExitCode = 5012
            Log.Write("Error:" & ex.Message, FUNZ, Log.TipoErrore.Info)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Receive output from ProcShell - use default init routine
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OutStringTxt(str As String, First As Boolean)
        Log.TraceOut(str, First)
    End Sub
    ''' <summary>
    ''' Receive output from ProcShell - use default init routine
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OutStringErr(str As String, First As Boolean)
        Log.TraceErrOut(str, First)
    End Sub

End Class
