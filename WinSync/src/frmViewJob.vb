''' <summary>
''' Shows the jobs of a clsCommPrc in a four-column ListView and rebuilds it on every RefreshTime
''' tick. StartViewJob supplies the source. Until it is called, each refresh leaves the list empty.
''' </summary>
Public Class frmViewJob

    Private MyHttpCmd As clsCommPrc

    ''' <summary>
    ''' Keeps the reference so that later timer ticks read the live Jobs collection, then fills the
    ''' list at once.
    ''' </summary>
    Public Sub StartViewJob(cm As clsCommPrc)
        MyHttpCmd = cm
        RefreshListJob()

    End Sub

    ''' <summary>
    ''' ListView.Clear removes both items and columns, so the whole view, headers included, is
    ''' rebuilt each time.
    ''' </summary>
    Private Sub RefreshListJob()
        lstJob.Clear()

        If MyHttpCmd Is Nothing Then
            Exit Sub
        End If

        Dim Counter As Integer
        With lstJob
            Dim lvItem As ListViewItem

            Counter = 0

            .Columns.Clear()

            '--------------------------------
            .Columns.Add(New ColumnHeader)
            .Columns.Add(New ColumnHeader)
            .Columns.Add(New ColumnHeader)
            .Columns.Add(New ColumnHeader)

            .Columns(0).Text = "-- ID --"
            .Columns(1).Text = "-- Attività --"
            .Columns(2).Text = "-- Stato --"
            .Columns(3).Text = "Exit"
            '--------------------------------


            .BeginUpdate()


            ' The first column shows the job's position in the loop, not a job identifier.
            ' Numbering restarts at 1 on every refresh.
            For Each Job As JobSync In MyHttpCmd.Jobs
                Counter += 1
                lvItem = New ListViewItem(Counter.ToString)
                lvItem.SubItems.Add(Job.Descrizione)
                lvItem.SubItems.Add(Job.UpToDate.ToString)
                lvItem.SubItems.Add(Job.LastExitCode)

                ' Odd rows (1, 3, 5…) are Azure and even rows are White, giving striped lines.
                If (Counter Mod 2 <> 0) Then lvItem.BackColor = Color.Azure
                If (Counter Mod 2 = 0) Then lvItem.BackColor = Color.White

                lstJob.Items.Add(lvItem)
            Next

            '---------------------------------
            ' per colonna 'name' utilizziamo 
            ' in auto sizing sull'header (nome della colonna)
            '---------------------------------
            For Each lvColumnHeader As ColumnHeader In .Columns
                ' HeaderSize fits each column to the wider of its header text and its content.
                lvColumnHeader.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
                '---------------------------------------------------------------
                ' AutoResize (in linea con il ColumnHeaderAutoResizeStyle  )
                ' 1) utilizzo le dimensioni del contenuto 
                ' 2) utilizzo le dimensioni dell’header 
                ' 3) utilizzo il contenuto
                '---------------------------------------------------------------
            Next

            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Each tick rebuilds the list from scratch, so job changes appear without further calls.
    ''' </summary>
    Private Sub RefreshTime_Tick(sender As Object, e As EventArgs) Handles RefreshTime.Tick
        RefreshListJob()

    End Sub

    Private Sub frmViewJob_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The timer is started here, after the form exists, so the first ticks never touch an
        ' unbuilt list.
        RefreshTime.Enabled = True

    End Sub
End Class
