''' <summary>
''' One job of the server's configuration ("200:" line): update, backup or upload, run with rsync.
''' </summary>
Public Class JobSync
    Public Enum updAggExe
        NonInEsecuzione = 0
        DaRipetere = 1
        ForzaEsecuzione = 2
        InEsecuzione = 3
        BloccatoInitOk = 4
        BloccatoErrPar = 5
    End Enum

    Public ParentCmd As clsCommPrc
    Public Http As clsHttpHelper
    Public Numero As Integer
    Public IDaggio As Integer
    Public Descrizione As String = ""
    Public Versione As String = ""
    Public VersioneOnLine As String = ""
    Public RelBetaOnLine As Integer
    Public TipoJob As Integer
    Public Firma As Integer
    Public Modulo As String = ""
    Public CronTab As String = ""
    Public Applicato As Integer
    Public MetaLicense As String = ""
    Public ServicePath As String = ""
    Public RepoVers As String = ""
    Public UploadRsyncParams As String = ""
    Public LastExitCode As Integer
    Public FlagPopupEmesso As Integer
    Public IsNewReadme As Boolean
    Public UpToDate As updAggExe = updAggExe.NonInEsecuzione

    Public Shared ProcessRunning As Integer = 0
    Public Event Completed()

    Public Sub New(linea As String, ParentCmd As clsCommPrc)
        Me.ParentCmd = ParentCmd
    End Sub

    Public ReadOnly Property Scaduto As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub StartPooledThread()
    End Sub

    Public Sub Kill()
    End Sub

    Public Shared Function GetTicksElapsed() As Long
        Return 0
    End Function

    Public Shared Sub PrepareToRun()
    End Sub

    Public Function GetNumeroModifiche() As Integer
        Return 0
    End Function

    Public Function GetElencoFilesModificati(Relativi As Boolean) As String
        Return ""
    End Function

    Public Sub ClearModificheOnLine()
    End Sub
End Class
