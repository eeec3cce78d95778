Imports PluginAPI
Imports Microsoft.Win32

Public Class Plugin
    Implements PluginAPI.IPlugin


    ''' <summary>
    ''' SyncModule.Firma (100), the number used in package file and table names.
    ''' </summary>
    Public ReadOnly Property Firma() As Integer Implements PluginAPI.IPlugin.Firma
        Get
            Return SyncModule.Firma
        End Get
    End Property

    ' Name of the plugin
    Public ReadOnly Property Name() As String Implements PluginAPI.IPlugin.Name
        Get
            Return "TalteLioByTorterio"
        End Get
    End Property

    ' Action name of the plugin displayed in the left bar
    Public ReadOnly Property ActionName() As String Implements PluginAPI.IPlugin.ActionName
        Get
            Return "Applica aggiornamento Belrinor"
        End Get
    End Property

    ''' <summary>
    ''' Blocks on the modal form and returns the code it leaves in retCode.
    ''' </summary>
    Public Function Aggiorna() As Integer Implements PluginAPI.IPlugin.Aggiorna
        Using f As New VellaTia.ApplicaAggMgx
            f.Firma = Firma
            f.ShowDialog()
            Return f.retCode
        End Using
    End Function

End Class
