''' <summary>
''' Turns a server reply of records separated by "|" into a list of steps. Each record starting
''' "203:0" becomes a clsPassi and is kept only if it parsed. A malformed step or any "998:" record
''' sets both error flags and Motivo, which keeps only the last error. Other records are ignored,
''' and HaPassiCustom is true once at least one step was kept.
''' </summary>
Public Class clsListaPassi
    Private ListaPassi As New List(Of clsPassi)

    Public Incompleto As Boolean
    Public Motivo As String

    Private Padre As JobSync

    Public DatiConErrori As Boolean

    Public Sub New(Dati As String, oPadre As JobSync)
        Padre = oPadre
        Dim lt As String() = Dati.Split("|")
        DatiConErrori = False
        Motivo = ""
        Incompleto = False
        ListaPassi.Clear()
        For Each riga In lt
            If riga.StartsWith("203:0") Then
                Dim p As New clsPassi(riga, Padre)
                If p.ComandoOk Then
                    ListaPassi.Add(p)
                Else
                    DatiConErrori = True
                    Incompleto = True
                    Motivo = p.Motivo & " " & riga
                End If
            ElseIf riga.StartsWith("998:") Then
                DatiConErrori = True
                Incompleto = True
                Motivo = riga
            End If
        Next

    End Sub

    Public Function GetListaPassi() As List(Of clsPassi)
        Return ListaPassi
    End Function

    Public Function HaPassiCustom() As Boolean
        Return ListaPassi.Count > 0
    End Function

End Class
