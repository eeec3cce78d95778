Public Class Explorer

    ''' <summary>
    ''' Placeholder child that makes a folder show an expand marker before its contents are read.
    ''' BeforeExpand replaces it, BeforeCollapse puts it back, and the scan skips any path
    ''' containing it.
    ''' </summary>
    Private Const NodoPROVVISORIO As String = "*DUMMY*"
    Public InitDir As String = "c:\windows"
    Public DoNotReportRoot As Boolean = True
    Public UseSlash As Boolean = True
    Public RootSelectedStopScan As Boolean = True
    Public AppendSlashAtDirectoryEnd As Boolean = True 'Appende la "/" o la "\" a fine carico verso il mondo esterno delle directory (giusto per avere impostato la scan). Non influente al funzionamento interno

    Private tvAttuale As TreeNode
    Private LoadingListView As Boolean

    Private ModifyCheck As Boolean

    Private Sub Explorer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        tvAttuale = Nothing
        Dim tvRoot As New TreeNode()
        tvRoot.Text = InitDir
        tvRoot.Name = InitDir.ToLower()
        tvRoot.Nodes.Add(NodoPROVVISORIO)
        TreeView.Nodes.Add(tvRoot)
    End Sub

#Region "Gestione Struttura Come Oggetto"

    Public Event AddOrDeletePath(StrPath As String, ToAdd As Boolean)
    Public Event CloseUP()
    Public Event ReportInfo()
    Public Event RootSelected()
    Public Event SelectedCallback(StrPath As String)

    Public Sub SendSelectedByCallback(Optional Nodi As TreeNodeCollection = Nothing)
        Dim tvNodo As TreeNode
        If Nodi Is Nothing Then
            Nodi = TreeView.Nodes
            ToolStripStatusLabel.Text = "Preparazione"
            'Lanvio "Selected" di tutto il primo livello (Dovrebbe essere solo 1 nodo)
            If RootSelectedStopScan AndAlso Nodi.Count > 0 AndAlso Nodi.Item(0).Checked Then
                RaiseEvent SelectedCallback(FormatPath(Nodi.Item(0).FullPath))
                Exit Sub
            End If
        End If
        For Each tvNodo In Nodi
            If tvNodo.FullPath.IndexOf(NodoPROVVISORIO) < 0 Then
                If tvNodo.Checked Then
                    ' A Tag holds a Hashtable of per-file check states. When present, the ticked
                    ' files are reported one by one instead of the folder.
                    If tvNodo.Tag Is Nothing Then
                        RaiseEvent SelectedCallback(FormatPath(tvNodo.FullPath))
                    Else
                        'La directory per cui memorizzo valori nella ListView, al momento del caricamento dei file del "on_beforeExpand", ripristina automaticamente il namento dei file
                        'Cmq eseguo la scan dell'Hashtable della Listview per eventuali files che senza espandere la directory sono catturabili
                        Scan4ListView(tvNodo.Tag)
                    End If
                Else
                    ' An unticked folder can still hold files ticked one at a time.
                    If Not tvNodo.Tag Is Nothing Then
                        Scan4ListView(tvNodo.Tag)
                    End If
                End If
                If tvNodo.Nodes.Count > 0 Then SendSelectedByCallback(tvNodo.Nodes)
            End If
        Next
        ToolStripStatusLabel.Text = ""
    End Sub

    Private Sub Scan4ListView(hk As Hashtable)
        Dim hkRowEnum As IDictionaryEnumerator = hk.GetEnumerator()
        While hkRowEnum.MoveNext()
            Dim DictEntr As DictionaryEntry = hkRowEnum.Current
            ' Only entries set to True are reported. Files unticked by hand are skipped.
            If DictEntr.Value Then RaiseEvent SelectedCallback(FormatPath(CStr(DictEntr.Key), True))
        End While
    End Sub

    Private Function FormatPath(p As String, Optional isFile As Boolean = False) As String
        'Elaboro la stringa del Path espandendo o nascondendo la directory iniziale
        'e sostituendo il tipo di backslash utilizzata nella nomenclatura (solo se trovate sole backslash o sole slash)
        Dim Result As String
        Dim aggiuntaFineDirectory As String = ""
        If AppendSlashAtDirectoryEnd And Not isFile Then
            If UseSlash Then aggiuntaFineDirectory = "/" Else aggiuntaFineDirectory = "\"
        End If
        ' Prefix test ignores case. With InitDir "c:\windows", "c:\windows\system32\drivers"
        ' becomes "system32\drivers", then "system32/drivers/" with UseSlash and the end slash on.
        ' The +1 also drops the separator. The root itself becomes "/".
        If DoNotReportRoot AndAlso p.ToLower.StartsWith(InitDir.ToLower) Then
            If p.Length > InitDir.Length Then
                p = p.Substring(InitDir.Length + 1)
            Else
                ' The end slash added below makes it "/".
                p = ""
            End If
        End If
        If UseSlash Then
            ' Every backslash is replaced, even in a path that mixes both kinds.
            Result = p.Replace("\", "/") & aggiuntaFineDirectory
        Else
            Result = p & aggiuntaFineDirectory
        End If
        Return Result
    End Function

#End Region

#Region "Gestione Testo Come Oggetto ( ; VIRGOLA; )"

    Public Function GetSelected2String(Optional Nodi As TreeNodeCollection = Nothing) As String

        Dim strBuild As New Text.StringBuilder

        ToolStripStatusLabel.Text = "Preparazione"


        If Nodi Is Nothing Then Nodi = TreeView.Nodes 'Inizializzazione

        For Each tvNodo As TreeNode In Nodi
            If tvNodo.Text = NodoPROVVISORIO Then Continue For
            ' A ";" follows every ticked node.
            If tvNodo.Checked Then strBuild.Append(tvNodo.FullPath & ";")
            If tvNodo.Nodes.Count > 0 Then strBuild.Append(GetSelected2String(tvNodo.Nodes))
        Next

        ToolStripStatusLabel.Text = ""
        Return strBuild.ToString
    End Function

#End Region

#Region "Gestione riempimenti TreeView"

    Private Sub LoadTree(Optional ByVal dd As String = "", Optional NoRecurse As Boolean = False, Optional ByRef tvRoot As TreeNode = Nothing)
        ToolStripStatusLabel.Text = "Caricamento struttura..."
        If dd.Length = 0 Then dd = InitDir
        If tvRoot Is Nothing Then tvRoot = TreeView.Nodes.Add(IO.Path.GetFileName(dd))
        Dim strDD As String
        Dim tvChild As TreeNode
        For Each d In IO.Directory.GetDirectories(dd)
            strDD = IO.Path.GetFileName(d)
            tvChild = tvRoot.Nodes.Add(strDD)
            ' NoRecurse is True on the recursive call, so at most two levels below dd are read.
            If (IO.Directory.GetDirectories(d).Count > 0) And Not NoRecurse Then
                LoadTree(d, True, tvChild)
            End If
        Next
        ToolStripStatusLabel.Text = ""
    End Sub

    Private Sub LoadListView()
        ToolStripStatusLabel.Text = "Caricamento files..."
        Try
            If tvAttuale Is Nothing Then Exit Sub
            ' Stops ItemChecked from recording check states set while the list is filled.
            LoadingListView = True
            ListView.Items.Clear()
            Dim lvi As ListViewItem
            For Each f In IO.Directory.GetFiles(tvAttuale.FullPath)
                lvi = ListView.Items.Add(IO.Path.GetFileName(f))
                lvi.Checked = tvAttuale.Checked
                Dim tavola As Hashtable = tvAttuale.Tag
                If Not tavola Is Nothing Then
                    Dim nome_file As String = tvAttuale.FullPath & "\" & lvi.Text
                    ' The folder's state is the default, and a stored per-file entry overrides it.
                    If tavola.ContainsKey(nome_file) Then lvi.Checked = tavola.Item(nome_file)
                End If
            Next
            ToolStripStatusLabel.Text = ""
        Catch ex As Exception
            ToolStripStatusLabel.Text = ex.Message
        End Try
        LoadingListView = False
    End Sub

    Private Sub TreeView_BeforeCollapse(sender As Object, e As TreeViewCancelEventArgs) Handles TreeView.BeforeCollapse
        'Su Collapse c'e' gia` se stesso .. Deve essere riaddizionato il DUMMY
        e.Node.Nodes.Clear()
        e.Node.Nodes.Add(NodoPROVVISORIO)
    End Sub

    Private Sub TreeView_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles TreeView.BeforeExpand
        'State default deve essere in uncheck !
        e.Node.Nodes.Clear()
        Dim dInfo As New IO.DirectoryInfo(e.Node.FullPath)
        ToolStripStatusLabel.Text = "Caricamento struttura..."

        Try
            For Each Sub_dInfo As IO.DirectoryInfo In dInfo.GetDirectories
                Dim tvChild As New TreeNode
                tvChild.Text = Sub_dInfo.Name
                tvChild.Name = Sub_dInfo.FullName.ToLower         'Solo per il search !
                ' New children take the parent's check state.
                tvChild.Checked = e.Node.Checked 'Deve essere Eredità del padre 
                tvChild.Nodes.Add(NodoPROVVISORIO)
                e.Node.Nodes.Add(tvChild)
            Next
            ToolStripStatusLabel.Text = ""
        Catch ex As Exception
            ' A folder that cannot be read shows no subfolders, and the reason stays in the status bar.
            ToolStripStatusLabel.Text = ex.Message
        End Try
    End Sub

    Private Sub TreeView_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TreeView.NodeMouseClick
        TreeView.SelectedNode = e.Node
        tvAttuale = e.Node
        LoadListView()
    End Sub

    Private Sub TreeView_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TreeView.AfterCheck
        ' Setting a child's Checked below re-enters this handler, so a change runs down through
        ' every loaded level.
        If ModifyCheck Then Exit Sub
        If e.Node.FullPath.ToLower = InitDir.ToLower Then RaiseEvent RootSelected()
        RaiseEvent AddOrDeletePath(e.Node.FullPath, e.Node.Checked)
        ' Ticking or unticking a folder discards its per-file choices. Image 0 is a plain folder
        ' and image 2 is a folder with its own file table.
        e.Node.Tag = Nothing 'Il Check valore reset del contenuto !
        e.Node.ImageIndex = 0 'Contenuto non inserito nel back end
        'Check ricorsivo dei Child
        For Each tvCh As TreeNode In e.Node.Nodes
            tvCh.Checked = e.Node.Checked
            tvCh.Tag = Nothing
            tvCh.ImageIndex = 0
            RaiseEvent AddOrDeletePath(tvCh.FullPath, tvCh.Checked)
        Next
    End Sub

    Private Sub ToolStripDropDownButton1_Click(sender As Object, e As EventArgs) Handles ToolStripDropDownButton1.Click
        RaiseEvent ReportInfo()
    End Sub

    Private Sub ListView_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles ListView.ItemChecked
        If LoadingListView OrElse ModifyCheck Then Exit Sub
        ModifyCheck = True
        ' This key, folder full path plus "\" plus file name, must match the lookup in
        ' LoadListView.
        Dim nome_file As String = tvAttuale.FullPath & "\" & e.Item.Text
        Dim tav As Hashtable
        If tvAttuale.Tag Is Nothing Then
            tav = New Hashtable
            ' The new table starts from every listed file as shown, so a ticked folder keeps
            ' reporting the files that stay ticked.
            For Each lvi As ListViewItem In ListView.Items
                tav(tvAttuale.FullPath & "\" & lvi.Text) = lvi.Checked
            Next
        Else
            tav = tvAttuale.Tag
        End If
        If Not tav.ContainsKey(nome_file) Then
            tav.Add(nome_file, e.Item.Checked)
        Else
            tav.Item(nome_file) = e.Item.Checked
        End If
        If tvAttuale.Tag Is Nothing Then
            tvAttuale.Tag = tav
            tvAttuale.ImageIndex = 2
        End If
        ModifyCheck = False
    End Sub

#End Region

End Class
