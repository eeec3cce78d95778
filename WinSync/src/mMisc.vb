Imports System.IO

Public Class mMisc
    ''' <summary>
    ''' Restituisce l'area dell'Utente , distaccata dalla tsubdir 
    ''' PeerKey (User Documents direcotry) dove è installata la chiave privata
    ''' ed altre chiavi personalizzate del contratto.
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetUserRoot() As String

        'Wed Documents punta a <UserRoot>\Documents
        Dim UserDocFolder As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Dim lastIndexSeparator As Integer
        Try
            lastIndexSeparator = UserDocFolder.LastIndexOf(System.IO.Path.DirectorySeparatorChar)
            Return UserDocFolder.Substring(0, lastIndexSeparator)

        Catch ex As Exception
            Return UserDocFolder
        End Try

    End Function

    Public Shared Function GetSshHome() As String
        ' HOME wins when set. When it is unset, the startup folder's "home" is used, and an empty
        ' HOME falls back to the user root.
        Dim HomeEnvironmentValue = System.Environment.GetEnvironmentVariable("HOME")
        If HomeEnvironmentValue Is Nothing Then
            HomeEnvironmentValue = Path.Combine(Application.StartupPath, "home")
        End If

        If HomeEnvironmentValue.Length = 0 Then
            Return mMisc.GetUserRoot()
        Else
            Return HomeEnvironmentValue
        End If

    End Function

    Public Shared Function HostOnly(Indirizzo As String) As String
        Dim parti = Indirizzo.Split("/")

        ' Se abbiamo anche http:// o https://
        ' mentre a noi serve solo il nome
        If Indirizzo.StartsWith("http://") OrElse Indirizzo.StartsWith("https://") Then
            Return parti(2)
        Else
            Return parti(0)
        End If

    End Function

    Public Shared Sub ClearDir(ByVal sDir As String)
        Dim d As String
        Dim f As String
        'pulisco le sotto-directory
        Try
            For Each d In IO.Directory.GetDirectories(sDir)
                ' Emptying d first lets the non-recursive Directory.Delete succeed. Errors while
                ' removing subfolders are swallowed, but file errors below propagate.
                ClearDir(d)
                IO.Directory.Delete(d)
            Next
        Catch ex As Exception
        End Try
        'pulisco i file nella directory corrente
        For Each f In IO.Directory.GetFiles(sDir, "*.*")
            Dim fi As New FileInfo(f)
            ' The read-only flag is cleared because deleting a read-only file fails. sDir itself
            ' is kept.
            fi.IsReadOnly = False
            fi.Delete()
        Next
    End Sub


End Class
