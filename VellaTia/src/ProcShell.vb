' Runs a command line through a hidden cmd.exe by typing into its redirected standard input:
' change to the home folder, switch to its drive, run the command, then exit. ExecuteGetString
' blocks and returns all of standard output at once. ExecuteWithEvents streams each line as it
' arrives through MessageOut while collecting it. Both clear the capture buffers on each run and
' store the shell's exit code, which ReturnCode and RsyncError then report.
Imports System.Text
Imports System.IO
Public Class ProcShell
    Public Event MessageOut(ByVal strMessage As Object)
    Private _Comando As String
    Private _home As String
    ''' <summary>
    ''' Filled by either Execute method and emptied at the start of each run, so they only ever hold
    ''' the latest run's text.
    ''' </summary>
    Private _CapOut As New StringBuilder
    Private _CapErr As New StringBuilder
    ''' <summary>
    ''' Set only when a run completes without an exception; until then it holds the previous run's
    ''' code, or 0.
    ''' </summary>
    Private retCode As Integer
    ''' <summary>
    ''' Affects only whether ExecuteWithEvents keeps stdout lines in _CapOut; MessageOut is raised
    ''' for every line either way.
    ''' </summary>
    Private _TraceOut As Boolean = True

    ''' <summary>
    ''' Exit codes 0 and 24 both count as success: 24 gives False, 23 gives True.
    ''' </summary>
    ReadOnly Property RsyncError As Boolean
        Get
            Return retCode <> 0 And retCode <> 24
        End Get
    End Property

    ReadOnly Property ReturnCode As Integer
        Get
            Return retCode
        End Get
    End Property


    Property TraceOut() As Boolean
        Get
            Return _TraceOut
        End Get
        Set(ByVal value As Boolean)
            _TraceOut = value
        End Set
    End Property

    Property home() As String
        Get
            Return _home
        End Get
        Set(ByVal value As String)
            _home = value
        End Set
    End Property
    ReadOnly Property stdErrorResult() As String
        Get
            Return _CapErr.ToString()
        End Get
    End Property

    ReadOnly Property stdOutputBuffer() As String
        Get
            Return _CapOut.ToString()
        End Get
    End Property

    Property Comando() As String
        Get
            Return _Comando
        End Get

        Set(ByVal value As String)
            _Comando = value
        End Set
    End Property


    Sub New(ByVal cmd As String)
        _Comando = cmd
        ' The command runs from this folder unless home is changed before calling an Execute
        ' method.
        _home = IO.Path.Combine(Application.StartupPath, "rsync")
    End Sub
    Public Function ExecuteGetString() As String
        Dim p As New Process()

        ' 6 start process
        p.StartInfo.FileName = "cmd.exe"


        p.StartInfo.UseShellExecute = False
        p.StartInfo.CreateNoWindow = True
        p.StartInfo.RedirectStandardInput = True
        p.StartInfo.RedirectStandardOutput = True
        p.StartInfo.RedirectStandardError = True
        p.Start()
        Dim stdin As StreamWriter = p.StandardInput
        stdin.AutoFlush = True
        Dim stdout As StreamReader = p.StandardOutput
        Dim stdErr As StreamReader = p.StandardError
        stdin.Write("cd " & _home & Environment.NewLine)
        ' cd does not change the active drive in cmd, so home's drive letter is sent next, e.g.
        ' "D:" for "D:\App\rsync". This makes home current.
        If _home.Substring(1, 1) = Path.VolumeSeparatorChar Then
            stdin.Write(_home.Substring(0, 2) & Environment.NewLine)
        End If
        stdin.Write(_Comando & Environment.NewLine)
        ' Without exit, cmd would keep waiting for input and ReadToEnd would never reach the end
        ' of stdout.
        stdin.Write("exit" & Environment.NewLine)
        ' Clearing happens before any read starts, so no output from this run is lost.
        _CapOut.Length = 0
        _CapErr.Length = 0
        ' stderr is read meanwhile, so a command that fills it cannot block while stdout is read.
        Dim errLetto = stdErr.ReadToEndAsync()
        _CapOut.Append(stdout.ReadToEnd())
        _CapErr.Append(errLetto.Result)
        ' Ends a shell that is still alive after its output stream closed.
        If Not p.HasExited Then
            p.Kill() 'terminate the process.
        End If
        retCode = p.ExitCode
        stdin.Close()
        stdout.Close()
        stdErr.Close()
        p.Close()
        Return _CapOut.ToString
    End Function
    ''' <summary>
    ''' Lines arrive on thread-pool threads, so MessageOut handlers run off the caller's thread.
    ''' </summary>
    Public Function ExecuteWithEvents() As Integer
        Try
            Dim p As New Process()


            ' 6 start process
            p.StartInfo.FileName = "cmd.exe"
            p.StartInfo.UseShellExecute = False
            p.StartInfo.CreateNoWindow = True
            p.StartInfo.RedirectStandardInput = True
            p.StartInfo.RedirectStandardOutput = True
            p.StartInfo.RedirectStandardError = True
            ' Cleared before Start so the handlers, which may fire at once, write into empty
            ' buffers.
            _CapOut.Length = 0
            _CapErr.Length = 0
            AddHandler p.OutputDataReceived, AddressOf OutputReceived
            AddHandler p.ErrorDataReceived, AddressOf ErrorReceived

            p.Start()
            ' Asynchronous reads can begin only after Start and must be running before the wait
            ' below.
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()


            Dim stdin As StreamWriter = p.StandardInput
            stdin.AutoFlush = True

            stdin.Write("cd " & _home & Environment.NewLine)
            If _home.Substring(1, 1) = Path.VolumeSeparatorChar Then
                stdin.Write(_home.Substring(0, 2) & Environment.NewLine)
            End If
            stdin.Write(_Comando & Environment.NewLine)
            stdin.Write("exit" & Environment.NewLine)
            ' Closing stdin tells cmd no more input follows.
            stdin.Close()
            ' Waits with no timeout; once the asynchronous readers are attached, it also waits
            ' until both streams are drained.
            p.WaitForExit()

            retCode = p.ExitCode
            p.Close()
            RemoveHandler p.OutputDataReceived, AddressOf OutputReceived
            RemoveHandler p.ErrorDataReceived, AddressOf ErrorReceived

            Return retCode
        Catch ex As Exception
            ' On an exception the function returns 0 and ReturnCode keeps its previous value; the
            ' message is left in stdErrorResult.
            _CapErr.AppendLine(ex.Message)
        End Try
    End Function



    Private Sub ErrorReceived(obj As Object, outLine As System.Diagnostics.DataReceivedEventArgs)
        ' A Nothing line marks the end of that stream.
        If outLine.Data Is Nothing Then Return
        Dim txt = outLine.Data.Trim
        RaiseEvent MessageOut(txt)
        _CapErr.AppendLine(txt)
    End Sub

    Private Sub OutputReceived(ByVal obj As Object, ByVal outLine As System.Diagnostics.DataReceivedEventArgs)
        If outLine.Data Is Nothing Then Return
        Dim txt = outLine.Data.Trim
        RaiseEvent MessageOut(txt)
        ' Error lines are always kept, but output lines are kept only when TraceOut is True.
        If _TraceOut Then _CapOut.AppendLine(txt)
    End Sub

End Class
