Imports System.IO
Imports System.Windows.Forms
''' <summary>
''' Exchanges data with another process through files beside the executable: commands are read from
''' the .in file, replies go to the .out file, and status changes are appended to the .sts file.
''' Every public method returns at once while the instance is disabled.
''' </summary>
Public Class clsSaggio

    ''' <summary>
    ''' Command codes; the values skip 9 and use separate ranges for 101–102 and 200.
    ''' </summary>
    Public Enum cmd
        getConfig = 1
        getJobs = 2
        doSetup = 3
        doBackup = 4
        doRestore = 5
        sendHttpGet = 6
        doRestart = 7
        getToken = 8
        doEnd = 10
        doUpload = 11
        doReloadConfig = 12
        setpBkpLoad = 101
        setpBkpSave = 102
        startAppAgg = 200
    End Enum

    ''' <summary>
    ''' Status codes are written as numeric text by WriteSTS; values from 1000 up are error codes.
    ''' </summary>
    Public Enum sts
        'OFFLINE  stato iniziale all'avvio delle applicazioni,
        offline = 0
        init = 1
        online = 2
        cycleON = 10
        cycleFREE = 11
        cycleBUSY = 12
        stopped = 70
        updateWinSync = 80
        bkpBegin = 101
        bkpEnd = 102
        setpBkpBegin = 110
        setpBkpEnd = 120
        ripristinoEnd = 130
        aggBegin = 201
        aggEnd = 202
        applicaAggBegin = 210
        applicaAggEnd = 220
        popDoc = 501


        ErrGen = 1000
        ErrSetup = 1001
        ErrInit = 1002
        ErrUpdWinsync = 1003
        ErrPluginMancante = 1004
        ErrRipristino = 1005
        ErrRsyncNotFound = 1006
        ErrPluginApplica = 1100
        ErrPluginSetpBkp = 1200

    End Enum

    ''' <summary>
    ''' SEP splits the first .in line into message id and command, e.g. "42$4" gives id "42" and
    ''' command "4".
    ''' </summary>
    Public Const SEP As String = "$"
    Public Const SEP2 As String = "|"

    Public Sub WriteSTS(ByRef sSts As String)
        If Not _enabled Then Exit Sub

        Try

            ' A status equal to the last one written by this instance adds no line to the file.
            If _status = sSts Then Exit Sub

            _status = sSts

            Dim FileSTS As String = Application.StartupPath() + "\" + Application.ProductName + ".sts"
            IO.File.AppendAllText(FileSTS, sSts & vbNewLine)

        Catch ex As Exception
            End
        End Try

    End Sub

    Public Sub ReadIN(ByRef strIN As String, ByRef strIDmess As String, ByRef INLines As List(Of String))
        If Not _enabled Then Exit Sub

        Try

            Dim sIN As String = Application.StartupPath() + "\" + Application.ProductName + ".in"
            Dim INL() As String = IO.File.ReadAllLines(sIN)
            ' The file is deleted right after reading, so each command is consumed once; a missing
            ' file throws and leaves strIN empty.
            System.IO.File.Delete(sIN)
            If INL.Length < 1 Then Exit Sub

            Dim ris As String = INL(0)
            Dim args() As String = ris.Split(SEP)
            ' A first line without SEP leaves both outputs unchanged; fields after the second are
            ' ignored.
            If args.Length < 2 Then Exit Sub
            strIDmess = args(0)
            strIN = args(1)

            ' Lines after the first are appended to the caller's list rather than replacing it.
            For n As Integer = 1 To INL.Length - 1
                INLines.Add(INL(n))
            Next

        Catch ex As Exception
            ' strIDmess keeps whatever value it had before the failure.
            strIN = ""
        End Try

    End Sub

    Public Sub WriteOUT(ByRef strl() As String)
        If Not _enabled Then Exit Sub

        Try
            Dim FileOUT As String = Application.StartupPath() + "\" + Application.ProductName + ".out"
            ' WriteAllLines overwrites, so only the latest reply remains.
            IO.File.WriteAllLines(FileOUT, strl)
        Catch ex As Exception
            End
        End Try

    End Sub

    Private _status As String
    ''' <summary>
    ''' Stays off unless the constructor reads setting "saggio" in section "defaults" as 1.
    ''' </summary>
    Private _enabled As Boolean = False
    Public Property Enabled As Boolean
        Get
            Return _enabled
        End Get
        Set(ByVal value As Boolean)
            _enabled = value
        End Set
    End Property

    Public Sub New()
        ' Removes .out and .in left by an earlier run; File.Delete does not throw when the file is
        ' absent.
        System.IO.File.Delete(Application.StartupPath() + "\" + Application.ProductName + ".out")
        System.IO.File.Delete(Application.StartupPath() + "\" + Application.ProductName + ".in")

        _enabled = CvType.SafeInt(g.OptSet.GetSettings("defaults", "saggio", ""), 0) = 1

        ' WriteSTS receives "1", the numeric text of sts.init, not its name.
        Dim sSts As String = CStr(sts.init)
        WriteSTS(sSts)
    End Sub

    REM 1 getConfig
    REM 2 getJobs
    REM 3 doSetup
    REM 4 doBackup
    REM 5 doRestore


End Class
