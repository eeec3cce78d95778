''' <summary>
''' A browser form that can be kept inside one address prefix and closed by a marker in a URL. It
''' restores its size and position from user settings on load and saves them on close.
''' </summary>
Public Class miniBrw
    Private _FixUrl As String

    Public Property FixUrl As String
        Set(value As String)
            _FixUrl = value
        End Set
        Get
            Return _FixUrl
        End Get
    End Property

    Private Sub WebBrowser_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs) Handles WebBrowser.Navigating
        ' An empty FixUrl turns off both the close marker and the navigation limit.
        If _FixUrl.Length() > 0 Then
            '------------------------------------
            ' Primo esempio:
            ' permettiamo di navigare fuori.
            '    Close chiude il browser
            '------------------------------------
            If e.Url.AbsoluteUri.IndexOf("?pragma=chiudi") >= 0 Then
                Me.Close()
            End If

            '------------------------------------
            ' Blocco navigazione fuori URL
            '------------------------------------
            If e.Url.AbsoluteUri.IndexOf(_FixUrl) < 0 Then
                e.Cancel = True
            End If
        End If
    End Sub
    Private Sub miniBrw_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        SaveFormSize(Me)
    End Sub
    ''' <summary>
    ''' Bounds are saved only in the Normal state. When Maximized, only the state is written and the
    ''' earlier bounds stay. When Minimized, nothing is saved.
    ''' </summary>
    Sub SaveFormSize(ByVal frmAny As Form)
        If frmAny.WindowState.ToString = "Normal" Then
            SaveSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Top", frmAny.Top.ToString)
            SaveSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Left", frmAny.Left.ToString)
            SaveSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Height", frmAny.Height.ToString)
            SaveSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Width", frmAny.Width.ToString)
            ' 0 and 2 are the numeric values of FormWindowState.Normal and Maximized.
            SaveSetting(Application.ProductName, "FormPositions", frmAny.Name & "_WindowState", 0)
        End If
        If frmAny.WindowState.ToString = "Maximized" Then
            SaveSetting(Application.ProductName, "FormPositions", frmAny.Name & "_WindowState", 2)
        End If
    End Sub
    ''' <summary>
    ''' When no setting exists, the form's current value is the default, so a first run leaves the
    ''' form unchanged. The stored strings are converted implicitly to integers.
    ''' </summary>
    Sub GetFormSize(ByVal frmAny As Form)
        frmAny.Top = GetSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Top", frmAny.Top.ToString)
        frmAny.Left = GetSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Left", frmAny.Left.ToString)
        frmAny.Height = GetSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Height", frmAny.Height.ToString)
        frmAny.Width = GetSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Width", frmAny.Width.ToString)
        frmAny.WindowState = GetSetting(Application.ProductName, "FormPositions", frmAny.Name & "_WindowState", 0)
    End Sub

    Private Sub miniBrw_Load(sender As Object, e As EventArgs) Handles Me.Load
        GetFormSize(Me)

    End Sub
End Class
