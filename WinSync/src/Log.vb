''' <summary>
''' Writes log, trace and HTML-dump files into the LocalLog folder. Each file name carries the
''' current date, so a new file starts every day. Every method swallows its own exceptions, so
''' logging can never stop the caller. Only WriteHTMLdata reports its failure, and it does so
''' through Write.
''' </summary>
Public Class Log
    Public Enum TipoErrore
        Info = 0
        Warn = 1
        Erro = 2
    End Enum
    Public Shared Sub Write(ByRef strErrore As String, Optional Modulo As String = "", Optional MessageType As TipoErrore = TipoErrore.Info)
        Try

            ' A line looks like "ddMMyy HHmmss(Erro) [Net] text  -  " followed by a line break,
            ' and the enum prints by name. Write("x", "Net", TipoErrore.Erro) is one case; an
            ' empty Modulo drops the bracketed part.
            IO.File.AppendAllText(IO.Path.Combine(LocalLog, String.Format("log{0:ddMMyy}.txt", Date.Now)),
                String.Format("{0:ddMMyy HHmmss}({3}) {1} {2}  -  {4}", Date.Now, IIf(Modulo.Length > 0, "[" & Modulo & "]", ""), strErrore, MessageType, vbCrLf))

        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub TraceOut(ByRef strData As String, Optional Start As Boolean = False)
        Try
            Dim FileName As String = IO.Path.Combine(LocalLog, String.Format("out{0:ddMMyy}.txt", Date.Now))

            ' With Start set, a "----- HHmmss -----" marker line goes in before the data, which
            ' separates runs within the same daily file.
            If Start Then
                IO.File.AppendAllText(FileName, String.Format("----- {0:HHmmss} ----- ", Date.Now) & vbCrLf)
            End If

            IO.File.AppendAllText(FileName, strData & vbCrLf)

        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub TraceErrOut(ByRef strData As String, Optional Start As Boolean = False)
        Try
            Dim FileName As String = IO.Path.Combine(LocalLog, String.Format("err{0:ddMMyy}.txt", Date.Now))

            If Start Then
                IO.File.AppendAllText(FileName, String.Format("----- {0:HHmmss} ----- ", Date.Now) & vbCrLf)
            End If

            IO.File.AppendAllText(FileName, strData & vbCrLf)

        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub WriteHTMLdata(dataHtml As String)
        Try
            IO.File.WriteAllText(IO.Path.Combine(LocalLog, String.Format("htmlresp{0:ddMMyyHHmmss}.html", Date.Now)), dataHtml)
        Catch ex As Exception
            ' The HTML file name is stamped to the second, so two dumps in the same second go to
            ' the same file.
            Write(ex.Message, "[WriteHTMLdata]", TipoErrore.Erro)
        End Try

    End Sub

End Class
