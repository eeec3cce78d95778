''' <summary>
''' Keeps the JobSync objects built from protocol lines that start with "200:", passing each one the
''' clsCommPrc given to the constructor; the parameterless constructor leaves it Nothing. Lines with
''' any other prefix are ignored. Each job's Completed event runs EndQueue, which calls the shared
''' JobSync.PrepareToRun. Going past 15 jobs only logs an Info message, and the job is still kept.
''' GetListJob returns the live list itself, so callers that change it change this collection.
''' </summary>
Public Class ListJobSync
    Const MAX_JOB = 15
    Private lstJob As New List(Of JobSync)
    Private ParentCmd As clsCommPrc

    Public Sub New(cmd As clsCommPrc)
        ParentCmd = cmd
    End Sub
    Public Sub New()
        lstJob.Clear()
    End Sub
    ''' <summary>
    ''' Arriva una linea di comando di questo tipo:
    ''' 200:Numero;IDaggio;Descrizione;Versione;VersioneOnLine;RelBetaOnLine;TipoJob;Firma;Modulo;CronTab;UpToDate;LastExitCode;Applicato;MetaLicense;ServicePath;RepoVers;UploadRsyncParams;IsNewReadme
    ''' </summary>
    ''' <param name="linea"></param>
    ''' <remarks></remarks>
    Public Sub Add(linea As String)
        If linea.StartsWith("200:") Then
            Dim j As New JobSync(linea, ParentCmd)
            AddHandler j.Completed, AddressOf EndQueue
            lstJob.Add(j)
            If lstJob.Count > MAX_JOB Then Log.Write(
                "ATTENZIONE:raggiunto il numero massimo di job. (" + MAX_JOB.ToString + ")", "ListJobSync.Add", Log.TipoErrore.Info)
        End If
    End Sub
    Function GetListJob() As List(Of JobSync)
        Return lstJob
    End Function
    Sub Clear()
        lstJob.Clear()
    End Sub
    Function Count() As Integer
        Return lstJob.Count
    End Function
    Function ProcessCount() As Integer
        Return JobSync.ProcessRunning
    End Function
    Private Sub EndQueue()
        JobSync.PrepareToRun()
    End Sub

#Region "Handler Event"
    Public Event SetupServerSync(url As String, remRepo As String, locRepo As String)
#End Region

End Class
