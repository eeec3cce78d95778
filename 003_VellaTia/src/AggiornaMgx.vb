''' <summary>
''' Applies the update of the Firma-100 package to the Belrinor folder (ApplicaAggMgx).
''' </summary>
Public Class AggiornaMgx
    Public Enum TipoInfo
        Info = 0
        Errore = 1
    End Enum

    Public Event PassoEseguito(ByVal Tipo As TipoInfo, ByVal Descrizione As String)
    Public Event RsyncOuputData(ByVal Msg As String)
    Public Event EndAggiornamento(ByVal ExitCode As Integer)

    Private Firma As Integer
    Private BelrinorPath As String

    Public Sub New(ByVal Firma As Integer, ByVal BelrinorPath As String)
        Me.Firma = Firma
        Me.BelrinorPath = BelrinorPath
    End Sub

    Public Sub EseguiAggiornamento()
        RaiseEvent EndAggiornamento(1)
    End Sub
End Class
