' Runs a command through a hidden cmd.exe whose standard input is scripted line by line: switch
' drive, cd into the home folder, for rsync set its environment variables, run the command, then
' exit. Standard output and error are read asynchronously by the two handlers, which trim each
' line, append it to the capture buffers and forward it to optional caller-supplied delegates.
' ExecuteGetString can start cmd.exe under another account and returns captured output.
' ExecuteWithEvents always runs as the current user and returns the exit code. Both block until
' cmd.exe exits and store its exit code for RsyncError and ReturnCode.
Imports System.Text
Imports System.Diagnostics
Imports System.IO

''' <summary>
''' Classe di gestione invocazione del prompt
''' </summary>
''' <remarks></remarks>
Public Class ProcShell
    Private myProcess As Process
    Private _Comando As String
    Private _home As String
    ''' <summary>
    ''' Both capture buffers are cleared at the start of each Execute call and appended to from the
    ''' reader threads while the process runs.
    ''' </summary>
    Private _CapOut As New StringBuilder()
    Private _CapErr As New StringBuilder()
    ''' <summary>
    ''' Never reset between runs, so only the first line received over the object's whole lifetime
    ''' is reported to the delegates as the first event.
    ''' </summary>
    Private flgFirstErr As Boolean = True
    Private flgFirstOut As Boolean = True
    Private retCode As Integer = 0
    Private isRsync As Boolean = False

    Private CntActivity As Integer = 0

    Property logDebug As Boolean = False
    Property useRunAs As Boolean = False
    ''' <summary>
    ''' Exit code 24 is treated as success here, so callers checking RsyncError accept both 0 and
    ''' 24.
    ''' </summary>
    Public ReadOnly Property RsyncError As Boolean
        Get
            Return retCode <> 0 And retCode <> 24   'Compreso anche il warning che serve solo al debug
        End Get
    End Property
    Public ReadOnly Property ReturnCode As Integer
        Get
            Return retCode
        End Get
    End Property
    Private _TraceOutFlag As Boolean = True
    Public Property TraceOut As Boolean
        Get
            Return _TraceOutFlag
        End Get
        Set(value As Boolean)
            _TraceOutFlag = value
        End Set
    End Property

    Public Property home() As String
        Get
            Return _home
        End Get
        Set(value As String)
            _home = value
        End Set
    End Property
    Public ReadOnly Property stdErrorResult() As String
        Get
            Return _CapErr.ToString
        End Get
    End Property
    Public ReadOnly Property stdOutputBuffer() As String
        Get
            Return _CapOut.ToString
        End Get
    End Property
    Public Property Comando() As String
        Get
            Return _Comando
        End Get
        Set(value As String)
            _Comando = value
        End Set
    End Property
    Public ReadOnly Property IsRunning() As Boolean
        Get
            If myProcess Is Nothing Then Return False
            Return Not myProcess.HasExited
        End Get
    End Property
    Private FlagIsRsync As Boolean = False
    ''' <summary>
    ''' Detection is a plain substring test on the command text, e.g. a command containing
    ''' "C:\app\rsync\rsync.exe -av ..." counts as rsync. It also updates FlagIsRsync.
    ''' </summary>
    Public Function IsItRsync() As Boolean
        FlagIsRsync = _Comando.IndexOf("\rsync.exe") >= 0
        Return FlagIsRsync
    End Function
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Defaults the working folder to the "rsync" subfolder of the application's startup directory.
    ''' The parameterless constructor leaves _home Nothing, and both Execute methods then fail
    ''' inside their Try.
    ''' </summary>
    Public Sub New(cmd As String)
        _Comando = cmd
        _home = IO.Path.Combine(Application.StartupPath, "rsync")
    End Sub
    ''' <summary>
    ''' Returns 0 when the process is killed and also when it had already exited (retVal keeps its
    ''' default). Returns -1 when any step throws, including when no process was ever started.
    ''' </summary>
    Public Function Kill() As Integer
        Dim retVal As Integer
        Try
            If Not myProcess.HasExited Then
                myProcess.Kill()
                myProcess.Close()
                retVal = 0
            End If
        Catch ex As Exception
            retVal = -1
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Returns the captured standard output, which stays empty when TraceOut is False. On an
    ''' exception the message is appended to that output and returned instead, and retCode keeps the
    ''' value from the previous run.
    ''' </summary>
    Public Function ExecuteGetString() As String
        Try
            myProcess = New Process()
            CntActivity = 0
            myProcess.StartInfo.FileName = "cmd.exe"
            myProcess.StartInfo.UseShellExecute = False
            myProcess.StartInfo.CreateNoWindow = True
            myProcess.StartInfo.RedirectStandardInput = True
            myProcess.StartInfo.RedirectStandardOutput = True
            myProcess.StartInfo.RedirectStandardError = True
            ' Runs as another user only when useRunAs is set and both CommandUser and
            ' CommandPassword are non-empty. The stored password is decrypted here.
            If useRunAs And CommandUser.Length > 0 And CommandPassword.Length > 0 Then
                Dim cr As New cTripleDES
                Dim pwd As String = cr.Decrypt(CommandPassword())
                Dim usr() As String = CommandUser.Split("\"c)
                Dim Domain As String
                Dim UserName As String
                If usr.Length < 2 Then
                    Domain = Nothing
                    UserName = usr(0)
                Else
                    Domain = usr(0)
                    UserName = usr(1)
                End If
                myProcess.StartInfo.UserName = UserName
                myProcess.StartInfo.Password = ConvertToSecureString(pwd)
                myProcess.StartInfo.Domain = Domain
                myProcess.StartInfo.LoadUserProfile = True
            End If
            ' Reset before starting so that output from an earlier run on the same instance is not
            ' returned again.
            _CapOut.Length = 0
            _CapErr.Length = 0
            AddHandler myProcess.OutputDataReceived, AddressOf OutputReceived
            AddHandler myProcess.ErrorDataReceived, AddressOf ErrorReceived
            'start!
            myProcess.Start()
            ' Asynchronous reading must begin before input is written, otherwise cmd.exe can block
            ' on full output pipes while this side waits for it to exit.
            myProcess.BeginOutputReadLine()
            myProcess.BeginErrorReadLine()
            Dim inputStream As StreamWriter = myProcess.StandardInput
            'flush buffers every time
            inputStream.AutoFlush = True
            If useRunAs Then inputStream.Write("REM useRunAs=" & useRunAs & Environment.NewLine)
            'We're in!
            If useRunAs And CommandUser.Length > 0 And CommandPassword.Length > 0 Then
                Dim cr As New cTripleDES
                Dim pwd As String = cr.Decrypt(CommandPassword())
                If logDebug Then inputStream.Write("REM CommandUser= " & CommandUser & " - Password= *****" & Environment.NewLine)
            End If
            ' When _home starts with a drive letter such as "D:\tools\rsync", writing "D:" makes
            ' cmd.exe switch drive, because cd alone does not change the current drive.
            If _home.Substring(1, 1) = Path.VolumeSeparatorChar Then
                inputStream.Write(_home.Substring(0, 2) & Environment.NewLine)
            End If
            inputStream.Write("cd " & _home & Environment.NewLine)
            ' SETLOCAL confines these variables to this cmd.exe session. HOME points rsync and its
            ' ssh at the folder returned by mMisc.GetSshHome.
            If IsItRsync() Then
                inputStream.Write("SETLOCAL" & Environment.NewLine)
                inputStream.Write("SET CWRSYNCHOME=" & _home & Environment.NewLine)
                inputStream.Write("SET HOME=" & mMisc.GetSshHome() & Environment.NewLine)
                inputStream.Write("SET CYGWIN=nontsec" & Environment.NewLine)
            End If
            inputStream.Write(_Comando & Environment.NewLine)
            ' The explicit exit plus closing stdin lets cmd.exe terminate, so WaitForExit below
            ' returns.
            inputStream.Write("exit" & Environment.NewLine)
            inputStream.Close()
            ' After the process exits, retCode takes cmd.exe's exit code, and RsyncError and
            ' ReturnCode are read from it.
            myProcess.WaitForExit()
            retCode = myProcess.ExitCode
            myProcess.Close()
            RemoveHandler myProcess.OutputDataReceived, AddressOf OutputReceived
            RemoveHandler myProcess.ErrorDataReceived, AddressOf ErrorReceived
            Return _CapOut.ToString
        Catch ex As Exception
            _CapOut.Append(ex.Message)
            Return _CapOut.ToString
        End Try

    End Function
    ''' <summary>
    ''' Make password secure 
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ConvertToSecureString(str As String)
        ' Copies the characters one at a time into a SecureString, the type
        ' ProcessStartInfo.Password expects. The function is declared without a return type, so it
        ' returns Object.
        Dim sstr As New Security.SecureString
        For Each c As Char In str.ToCharArray
            sstr.AppendChar(c)
        Next
        Return sstr
    End Function
    ''' <summary>
    ''' Esegue il comando per il tramite degli handlers OutputReceived ed ErrorReceived
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExecuteWithEvents() As Integer
        ' Same script as ExecuteGetString but without the run-as setup. Output reaches the caller
        ' through the capture buffers and the TraceOutEvent and TraceErrEvent delegates.
        Try
            myProcess = New Process()
            CntActivity = 0
            myProcess.StartInfo.FileName = "cmd.exe"
            myProcess.StartInfo.UseShellExecute = False
            myProcess.StartInfo.CreateNoWindow = True
            myProcess.StartInfo.RedirectStandardInput = True
            myProcess.StartInfo.RedirectStandardOutput = True
            myProcess.StartInfo.RedirectStandardError = True
            _CapOut.Length = 0
            _CapErr.Length = 0
            AddHandler myProcess.OutputDataReceived, AddressOf OutputReceived
            AddHandler myProcess.ErrorDataReceived, AddressOf ErrorReceived
            'start!
            myProcess.Start()
            myProcess.BeginOutputReadLine()
            myProcess.BeginErrorReadLine()

            Dim inputStream As StreamWriter = myProcess.StandardInput

            'flush buffers every time
            inputStream.AutoFlush = True

            'We're in!
            inputStream.Write("cd " & _home & Environment.NewLine)
            ' Here cd runs before the drive switch. cd on another drive only sets that drive's
            ' current folder, and the following "D:" line then moves into it, so the end state
            ' matches ExecuteGetString.
            If _home.Substring(1, 1) = Path.VolumeSeparatorChar Then
                inputStream.Write(_home.Substring(0, 2) & Environment.NewLine)
            End If
            If IsItRsync() Then
                inputStream.Write("SETLOCAL" & Environment.NewLine)
                inputStream.Write("SET CWRSYNCHOME=" & _home & Environment.NewLine)
                inputStream.Write("SET HOME=" & mMisc.GetSshHome() & Environment.NewLine)
                inputStream.Write("SET CYGWIN=nontsec" & Environment.NewLine)
            End If
            inputStream.Write(_Comando & Environment.NewLine)

            inputStream.Write("exit" & Environment.NewLine)
            inputStream.Close()

            myProcess.WaitForExit()
            retCode = myProcess.ExitCode
            myProcess.Close()
            RemoveHandler myProcess.OutputDataReceived, AddressOf OutputReceived
            RemoveHandler myProcess.ErrorDataReceived, AddressOf ErrorReceived
            Return retCode
        Catch ex As Exception
            ' Failures to start or drive the process are reported as exit code 99, with the
            ' message added to the error buffer.
            _CapErr.AppendLine(ex.Message)
            retCode = 99
            Return retCode
        End Try
    End Function
    ''' <summary>
    ''' Runs on a reader thread. Data is Nothing once the stream closes, and that end-of-stream call
    ''' still increments CntActivity.
    ''' </summary>
    Private Sub ErrorReceived(obj As Object, outLine As DataReceivedEventArgs)
        CntActivity += 1
        If outLine.Data Is Nothing Then Return
        Dim str = outLine.Data.Trim
        _CapErr.AppendLine(str)
        If TraceErrEvent IsNot Nothing Then TraceErrEvent.Invoke(str, flgFirstErr)
        flgFirstErr = False
    End Sub
    ''' <summary>
    ''' TraceOut controls only whether the line is kept in _CapOut. The TraceOutEvent delegate is
    ''' invoked either way.
    ''' </summary>
    Private Sub OutputReceived(obj As Object, outLine As DataReceivedEventArgs)
        CntActivity += 1
        If outLine.Data Is Nothing Then Return
        Dim str = outLine.Data.Trim

        If _TraceOutFlag Then _CapOut.AppendLine(str)
        If TraceOutEvent IsNot Nothing Then TraceOutEvent.Invoke(str, flgFirstOut)
        flgFirstOut = False

    End Sub

    ''' <summary>
    ''' Public delegate fields the caller assigns before running. When left Nothing, lines are only
    ''' captured.
    ''' </summary>
    Public TraceOutEvent As TraceOutput
    Public TraceErrEvent As TraceError

    Delegate Sub TraceError(str As String, FirstEvent As Boolean)
    Delegate Sub TraceOutput(str As String, FirstEvent As Boolean)
End Class
