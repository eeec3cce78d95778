Imports System.Windows.Forms

''' <summary>
''' Exposes the backup-path setup dialog through the PluginAPI.IPlugin contract, with fixed
''' identifying values.
''' </summary>
Public Class Plugin
    Implements PluginAPI.IPlugin

    ''' <summary>
    ''' Constant 200, returned on every call.
    ''' </summary>
    Public ReadOnly Property Firma As Integer Implements PluginAPI.IPlugin.Firma
        Get
            Return 200
        End Get
    End Property

    Public ReadOnly Property Name As String Implements PluginAPI.IPlugin.Name
        Get
            Return "SetupBackup"
        End Get
    End Property

    Public ReadOnly Property ActionName As String Implements PluginAPI.IPlugin.ActionName
        Get
            Return "Imposta i percorsi per il backup on-line"
        End Get
    End Property

    ''' <summary>
    ''' Opens a new SetupBackup dialog modally, so the call blocks until it closes, then returns 0
    ''' whatever the dialog result was.
    ''' </summary>
    Public Function Aggiorna() As Integer Implements PluginAPI.IPlugin.Aggiorna
        Dim Bkm As New SetupBackup()
        Bkm.ShowDialog()
        Return 0
    End Function

End Class
