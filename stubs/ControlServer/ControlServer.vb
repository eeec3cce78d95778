' Stand-in for the control server (svcinfosync.php) that WinSync and its plug-ins call
' (../shared/PROTOCOL.md). Start: mono ControlServer.exe <port> <data file>; it listens on
' http://127.0.0.1:<port>/ only and answers every path as the handle, except /dwn/winsyncfull.zip,
' statoagg.php and statoback.php.
'
' The data file is text, one "name=value" a line (other lines are ignored); a name may repeat. It is
' read at every call, and what clients post is written back into it, so a test reads it to see
' what the server was told.
'   contratto=<id>            pin=<pin>            version=<server version, 1.0.1.11 by default>
'   rsync=<rsync server given at registration>     key=<private key, "\n" for a line break>
'   block=<block status of c=80, 0 by default>     zip=<file served as /dwn/winsyncfull.zip>
'   config=<a 201:/202: line of c=1, verbatim>
'   job=200:<Numero>;<IDaggio>;<Descrizione>;<Versione>;<VersioneOnLine>;<RelBetaOnLine>;<TipoJob>;
'       <Firma>;<Modulo>;<CronTab>;<UpToDate>;<LastExitCode>;<Applicato>;<MetaLicense>;
'       <ServicePath>;<RepoVers>;<UploadRsyncParams>;<IsNewReadme>   (a job of c=1; LastExitCode is
'       replaced by the last reported exit code of its IDaggio)
'   steps.<IDaggio>=203:0;...  custom steps of an update, asked as t=&c=6&i=<IDaggio> ("001:" if none)
'   resource.<IDaggio>.<pp>.<tag>=<text of c=7, "\n" for a line break; empty: declared but empty>
'   plugin.<fi>=;<excludes>;<includes>   plug-in setup of c=10 ("205:1" when absent)
' Kept (written by the server, may also be given):
'   pc=<idpc>;<name>          registered pcs (c=0 adds one; login needs contratto and a listed pc)
'   path=<id>;<path>;<tipo>;<nummod>;<numsec>;<cron>;<status>   backup paths (c=701/702); each is
'       also a backup job in c=1 (IDaggio id, TipoJob tipo, Modulo where the backup keeps it for
'       the restore: the path without drive, under bkpLocale/ for the local kinds 1 and 4;
'       CronTab cron, ServicePath path)
'   list.<e|i>.<id>=<line>    exclude/include lists (c=703/704/705)
'   clientinfo.<idpc>=<m1>;<m2>;<m3>;<m4>;<m5>;<m6>   (c=80)
'   report=<r>;<i>;<e>;<b>    end of a job (c=51);  out.<r>.<i>=<line>  its rsync output (c=50)
' statoagg.php lists the reports of update jobs (r, the job's TipoJob, 200 or more), statoback.php
' the others.
Imports System.IO
Imports System.Net
Imports System.Text

Module ControlServer
    Private DataFile As String
    Private Tokens As New HashSet(Of String)

    Sub Main(args() As String)
        DataFile = args(1)
        Dim ls As New HttpListener
        ls.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        ls.Start()
        Console.WriteLine("ControlServer listening on http://127.0.0.1:" & args(0) & "/")
        Do
            Dim ctx As HttpListenerContext = ls.GetContext()
            Try
                Serve(ctx)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
                ctx.Response.StatusCode = 500
            End Try
            ctx.Response.Close()
        Loop
    End Sub

    Private Sub Serve(ctx As HttpListenerContext)
        Dim q = ctx.Request.QueryString
        Dim percorso As String = ctx.Request.Url.AbsolutePath
        Dim righe As New List(Of String)(File.ReadAllLines(DataFile))
        Dim body As String = New StreamReader(ctx.Request.InputStream).ReadToEnd()
        Console.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.Url.PathAndQuery)
        If percorso.EndsWith("/dwn/winsyncfull.zip") Then
            Dim b() As Byte = File.ReadAllBytes(Valore(righe, "zip"))
            ctx.Response.ContentType = "application/zip"
            ctx.Response.OutputStream.Write(b, 0, b.Length)
            Return
        End If
        If percorso.EndsWith("statoagg.php") Or percorso.EndsWith("statoback.php") Then
            Invia(ctx, Pagina(righe, percorso.EndsWith("statoagg.php")), "text/html")
        ElseIf (q("c") = "900" Or q("c") = "901") And Tokens.Contains(q("t")) Then
            ctx.Response.Redirect(ctx.Request.Url.GetLeftPart(UriPartial.Authority) & If(q("c") = "900" And q("r") = "2", "/statoback.php", "/statoagg.php") & ctx.Request.Url.Query)
        Else
            Dim ris As String = Rispondi(righe, q, body)
            Console.WriteLine("  -> " & Left(ris, 200))
            Invia(ctx, ris, "text/plain")
        End If
    End Sub

    Private Function Rispondi(righe As List(Of String), q As Specialized.NameValueCollection, body As String) As String
        Dim c As String = q("c")
        If c = "0" Then
            If q("id") <> Valore(righe, "contratto") Or q("pin") <> Valore(righe, "pin") Then Return "998:contratto o pin errato"
            Dim idpc As Integer = 1
            For Each p In Valori(righe, "pc")
                idpc = Math.Max(idpc, Val(p.Split(";"c)(0)) + 1)
            Next
            righe.Add("pc=" & idpc & ";" & q("npc"))
            Scrivi(righe)
            Return "001:;" & idpc & ";" & Valore(righe, "rsync") & ";" & Valore(righe, "key").Replace("\n", vbLf)
        End If
        If c Is Nothing And q("id") IsNot Nothing Then
            If q("id") <> Valore(righe, "contratto") Or Not Valori(righe, "pc").Exists(Function(p) p.Split(";"c)(0) = q("pc")) Then Return "998:pc non registrato"
            Dim token As String = Guid.NewGuid().ToString("N")
            Tokens.Add(token)
            Return "500:" & token & ";" & Valore(righe, "version", "1.0.1.11") & ";" & q("id")
        End If
        If Not Tokens.Contains(q("t")) Then Return "998:token sconosciuto"
        Dim ir As String = q("ir")
        Select Case c
            Case "9"
                Tokens.Remove(q("t"))
                Return "001:"
            Case "80"
                Sostituisci(righe, "clientinfo." & q("pc"), {String.Join(";", q("m1"), q("m2"), q("m3"), q("m4"), q("m5"), q("m6"))})
                Return "001:;" & Valore(righe, "block", "0")
            Case "1"
                Dim ris As New List(Of String)(Valori(righe, "config"))
                Dim lavori As New List(Of String)(Valori(righe, "job"))
                Dim n As Integer = lavori.Count
                For Each p In Valori(righe, "path")
                    Dim f() As String = p.Split(";"c)
                    Dim modulo As String = f(1).Substring(f(1).IndexOf(":") + 1)
                    If f(2) = "1" Or f(2) = "4" Then modulo = "bkpLocale/" & modulo.TrimStart("/"c, "\"c)
                    n += 1
                    lavori.Add("200:" & String.Join(";", n, f(0), f(1), "", "", 0, f(2), 0, modulo, f(5), 0, 0, 0, "", f(1), "", "", 0))
                Next
                For Each j In lavori
                    Dim f() As String = j.Split(";"c)
                    Dim esiti = Valori(righe, "report").FindAll(Function(r) r.Split(";"c)(1) = f(1))
                    If esiti.Count > 0 And f.Length > 11 Then f(11) = esiti(esiti.Count - 1).Split(";"c)(2)
                    ris.Add(String.Join(";", f))
                Next
                Return String.Join("|", ris)
            Case "50"
                If q("b") = "1" Then Sostituisci(righe, "out." & q("r") & "." & q("i"), {})
                righe.AddRange(Array.ConvertAll(body.Replace(vbCr, "").TrimEnd(ChrW(10)).Split(ChrW(10)), Function(l) "out." & q("r") & "." & q("i") & "=" & l))
                Scrivi(righe)
                Return "001:"
            Case "51"
                righe.Add("report=" & String.Join(";", q("r"), q("i"), q("e"), q("b")))
                Scrivi(righe)
                Return "001:"
            Case "6"
                Dim passi = Valori(righe, "steps." & q("i"))
                Return If(passi.Count = 0, "001:", String.Join("|", passi))
            Case "7"
                Dim nome As String = "resource." & q("i") & "." & q("pp") & "." & q("tag")
                If Not righe.Exists(Function(r) r.StartsWith(nome & "=")) Then Return "998:risorsa sconosciuta " & nome
                Dim testo As String = Valore(righe, nome)
                Return If(testo.Length = 0, "001:0", "001:1;" & testo.Replace("\n", vbCrLf))
            Case "10"
                Dim cfg As String = Valore(righe, "plugin." & q("fi"), Nothing)
                Return If(cfg Is Nothing, "205:1", "205:" & cfg)
            Case "701"
                Dim ris As New List(Of String)
                For Each p In Valori(righe, "path")
                    Dim f() As String = p.Split(";"c)
                    ris.Add(String.Join(";", ris.Count + 1, f(2), f(1), "", f(5), f(0), f(3), f(4), f(6)))
                Next
                Return If(ris.Count = 0, "001:", "200:" & String.Join("|", ris))
            Case "702"
                Dim f() As String = body.Split(";"c)
                Dim id As Integer = Val(f(0))
                If id = 0 Then
                    For Each p In Valori(righe, "path")
                        id = Math.Max(id, Val(p.Split(";"c)(0)))
                    Next
                    id += 1
                End If
                righe.RemoveAll(Function(r) r.StartsWith("path=" & id & ";"))
                righe.Add("path=" & String.Join(";", id, f(1), f(2), f(3), f(4), f(5), f(6)))
                Scrivi(righe)
                Return "001:;" & id
            Case "703"
                Sostituisci(righe, "list." & q("ie") & "." & ir, Array.FindAll(body.Replace(vbCr, "").Split(ChrW(10)), Function(l) l.Length > 0))
                Return "001:"
            Case "704"
                Return "001:" & String.Join(vbLf, Valori(righe, "list." & q("ie") & "." & ir))
            Case "705"
                Dim h As Long = 0
                For Each ch As Char In String.Join(vbLf, Valori(righe, "list.e." & ir)) & "|" & String.Join(vbLf, Valori(righe, "list.i." & ir))
                    h = (h * 31 + AscW(ch)) Mod 1000000007
                Next
                Return "001:" & h & ";"
        End Select
        Return "998:comando sconosciuto " & c
    End Function

    Private Function Pagina(righe As List(Of String), aggiornamenti As Boolean) As String
        Dim sb As New StringBuilder("<html><body><h3>" & If(aggiornamenti, "Stato degli aggiornamenti", "Stato dei backup") & "</h3><table><tr><th>id</th><th>esito</th><th>blocchi</th></tr>")
        For Each rep In Valori(righe, "report")
            Dim f() As String = rep.Split(";"c)
            If (Val(f(0)) >= 200) = aggiornamenti Then sb.Append("<tr><td>" & f(1) & "</td><td>" & f(2) & "</td><td>" & f(3) & "</td></tr>")
        Next
        Return sb.Append("</table></body></html>").ToString
    End Function

    Private Sub Invia(ctx As HttpListenerContext, testo As String, tipo As String)
        Dim b() As Byte = Encoding.UTF8.GetBytes(testo)
        ctx.Response.ContentType = tipo
        ctx.Response.OutputStream.Write(b, 0, b.Length)
    End Sub

    Private Function Valori(righe As List(Of String), nome As String) As List(Of String)
        Return righe.FindAll(Function(r) r.StartsWith(nome & "=")).ConvertAll(Function(r) r.Substring(nome.Length + 1))
    End Function

    Private Function Valore(righe As List(Of String), nome As String, Optional predefinito As String = "") As String
        Dim v = Valori(righe, nome)
        Return If(v.Count > 0, v(0), predefinito)
    End Function

    Private Sub Sostituisci(righe As List(Of String), nome As String, valori() As String)
        righe.RemoveAll(Function(r) r.StartsWith(nome & "="))
        righe.AddRange(Array.ConvertAll(valori, Function(v) nome & "=" & v))
        Scrivi(righe)
    End Sub

    Private Sub Scrivi(righe As List(Of String))
        File.WriteAllLines(DataFile, righe)
    End Sub
End Module
