Imports System.Net

''' <summary>
''' Each call builds its own WebClient and clears ErrorMessage first, so LastErrorString describes
''' only the most recent call. An empty string from a call means either failure or an empty reply;
''' LastErrorString tells them apart.
''' </summary>
Public Class clsHttpHelper
    Public Const DEBUG_FLAG As String = "?XDEBUG_SESSION_START=netbeans-xdebug"
    Private HttpHandle As String
    Private ErrorMessage As String
    Private ImInit As Boolean = False
    Private UseProxy As Boolean = False
    Private _proxyUrl As String
    Private _proxyPort As Integer = 0
    Private _proxyUsr As String
    Private _proxyPwd As String
    Private _DebugHttp As Boolean = False

    ''' <summary>
    ''' An empty url or a zero port switches the proxy off and returns True. The stored proxy values
    ''' are only set, and later used by SetupProxy, when both url and port are given.
    ''' </summary>
    Public Function InitProxy(url As String, port As Integer, usr As String, pwd As String) As Boolean
        UseProxy = False
        If url.Length = 0 Then Return True
        If port = 0 Then Return True
        UseProxy = True
        _proxyUrl = url
        _proxyPort = port
        _proxyUsr = usr
        _proxyPwd = pwd
        Return True
    End Function

    ''' <summary>
    ''' GetSettings creates any missing ProxySettings entry with an empty default, so the first call
    ''' writes these keys to the settings file. A port that is not a number becomes 0, which
    ''' disables the proxy. The password is kept encrypted in the file.
    ''' </summary>
    Public Function InitProxy() As Boolean
        InitProxy(g.OptSet.GetSettings("ProxySettings", "ProxyUrl", ""),
               CvType.SafeInt(g.OptSet.GetSettings("ProxySettings", "ProxyPort", ""), 0),
               g.OptSet.GetSettings("ProxySettings", "ProxyUser", ""),
               g.DecryptString(g.OptSet.GetSettings("ProxySettings", "ProxyPwd", "")))
        Return True
    End Function

    ReadOnly Property LastErrorString() As String
        Get
            Return ErrorMessage
        End Get
    End Property

    ReadOnly Property getHttpHandle As String
        Get
            If _DebugHttp Then
                ' se il file di debug è già idonteficabile dall'url lo lascio invariato
                Return IIf(HttpHandle.IndexOf(DEBUG_FLAG) >= 0, HttpHandle, HttpHandle & DEBUG_FLAG)
            Else
                Return HttpHandle
            End If
        End Get
    End Property

    Public Property DebugHttp As Boolean
        Get
            Return _DebugHttp
        End Get
        Set(value As Boolean)
            _DebugHttp = value
        End Set
    End Property

    ''' <summary>
    ''' Il costruttore viene chiamato senza parametri e si prevede di dover settare l'url
    ''' successivamente.
    ''' </summary>
    Public Sub New()
        ErrorMessage = ""
        InitProxy()
    End Sub

    ''' <summary>
    ''' Il costruttore viene chiamato settando direttamente l'url in modo da avere
    ''' l'oggetto inizializzato e pronto per le chiamate
    ''' </summary>
    Public Sub New(httpUrl As String)
        ErrorMessage = ""
        InitProxy()
        HttpHandle = httpUrl
    End Sub

    ''' <summary>
    ''' Esegue una http post con passaggio di parametri codificati
    ''' nella collezione di nameValue passata
    ''' </summary>
    ''' <param name="nvc">Collezione di name/value da postare</param>
    ''' <returns>La risposta della post in caso di successo altrimenti una stringa vuota</returns>
    Public Function HttpPost(nvc As System.Collections.Specialized.NameValueCollection) As String

        Try
            ErrorMessage = ""
            Dim client As New WebClient()
            SetupProxy(client)
            Dim bytes As Byte() = client.UploadValues(getHttpHandle, "POST", nvc)
            ' The reply is decoded with the system default ANSI code page, not UTF-8.
            Return System.Text.Encoding.Default.GetString(bytes)
        Catch ex As Exception
            ErrorMessage = ex.Message
            Return ""
        End Try

    End Function


    ''' <summary>
    ''' Esegue una http post con un valore
    ''' </summary>
    ''' <param name="Parametri">la querystring da mettere nell'url</param>
    ''' <param name="PostData">il payload da inviare con la post</param>
    Public Function HttpPost(Parametri As String, PostData As String) As String

        Try
            ErrorMessage = ""

            Dim client As New WebClient()
            SetupProxy(client)
            ' Parametri may start with "?" or not: "a=1" and "?a=1" both give url & "?a=1", or
            ' url & "&a=1" when the url already holds a query, as in debug mode.
            Dim url As String = getHttpHandle & IIf(getHttpHandle.IndexOf("?") < 0, "?", "&") & Parametri.TrimStart("?"c)
            Return client.UploadString(url, "POST", PostData)

        Catch ex As Exception
            ErrorMessage = ex.Message
            Return ""
        End Try
    End Function

    Public Function HttpGet(UrlPart2 As String) As String

        Try
            Dim Url As String
            Dim client As New WebClient()
            ErrorMessage = ""
            SetupProxy(client)
            Url = getHttpHandle & IIf(getHttpHandle.IndexOf("?") < 0, "?", "&") & UrlPart2
            If g.debug_level > 1 Then Log.TraceOut("-HTTPGET: " & Url, True)
            Dim bytes As Byte() = client.DownloadData(Url)
            ' Decoded as UTF-8, which reads plain ASCII replies unchanged and keeps accented text.
            Dim result As String = System.Text.Encoding.UTF8.GetString(bytes)
            If g.debug_level > 1 Then Log.TraceOut("-ritorno: " & result, False)
            Return result
        Catch ex As Exception
            ' Only UrlPart2 is added to the message, not the full url.
            ErrorMessage = ex.Message & " ( " & UrlPart2 & ")"
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Credentials are attached only when a user name is set. The password is ignored without one.
    ''' </summary>
    Private Sub SetupProxy(ByRef wc As System.Net.WebClient)
        If Not UseProxy Then Exit Sub
        Dim mioProxy As New WebProxy(Me._proxyUrl, Me._proxyPort)
        If _proxyUsr.Length > 0 Then
            Dim n As New NetworkCredential(_proxyUsr, _proxyPwd)
            mioProxy.Credentials = n
        End If
        wc.Proxy = mioProxy
    End Sub

End Class
