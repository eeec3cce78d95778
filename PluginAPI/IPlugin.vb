Namespace PluginAPI
    ''' <summary>
    ''' The contract of a WinSync plug-in: ListPlugins creates "&lt;assembly name&gt;.Plugin" and
    ''' shows ActionName in the menu; Aggiorna returns 0 when done, above 0 on failure.
    ''' </summary>
    Public Interface IPlugin
        ReadOnly Property Firma As Integer
        ReadOnly Property Name As String
        ReadOnly Property ActionName As String
        Function Aggiorna() As Integer
    End Interface
End Namespace
