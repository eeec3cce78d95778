' Finds plugin DLLs next to the executable, creates the IPlugin implementation each one exposes,
' and keeps it in a WrapPlug together with its file path. LoadPlugins empties and rebuilds the
' list, and GetPluginByFirma later looks an entry up by the plugin's Firma value. Each wrapper's
' FlagMenu is decided once, at load time, from its Firma and, for low values, from a pack file in
' LocalCache.
Imports PluginAPI
Imports System.IO
Public Class WrapPlug
    Public DLL2Load As String
    Public Plug As IPlugin
    ''' <summary>
    ''' Both read-only properties call through Plug, so they throw if the wrapper was built with the
    ''' empty constructor and Plug was never assigned.
    ''' </summary>
    Public ReadOnly Property PluginDescription As String
        Get
            Return Plug.ActionName()
        End Get
    End Property
    Public ReadOnly Property Firma As Integer
        Get
            Return Plug.Firma
        End Get
    End Property
    Public FlagMenu As Boolean = False

    Public Sub New()
    End Sub

    Sub New(dll As String, plg As IPlugin)
        DLL2Load = dll
        Plug = plg
    End Sub
End Class

Public Class ListPlugins
    Const MAX_PLUGS = 20
    Private lstPlug As New List(Of WrapPlug)

    Public Sub New()
        lstPlug.Clear()
    End Sub

    Sub Add(plug As WrapPlug)
        lstPlug.Add(plug)
    End Sub
    Function GetListPlugins() As List(Of WrapPlug)
        Return lstPlug
    End Function
    Sub Clear()
        lstPlug.Clear()
    End Sub
    Function Count() As Integer
        Return lstPlug.Count
    End Function
    ''' <summary>
    ''' Scans in load order, so when two plugins share a Firma the first one loaded wins. Returns
    ''' Nothing when none match.
    ''' </summary>
    Public Function GetPluginByFirma(idFirma As Integer) As WrapPlug
        For Each Pg As WrapPlug In lstPlug
            If Pg.Firma = idFirma Then
                Return Pg
            End If
        Next
        Return Nothing
    End Function
    Function LoadPlugins() As Boolean
        Dim strNameSpace As String
        Dim tipo As Type
        Dim Plugin As IPlugin
        Dim Asm As System.Reflection.Assembly
        Dim ic As Integer
        Dim DLLFiles() As String
        Dim wPlug As WrapPlug
        Clear()
        ' Returns False only when no file matches the pattern. Because Clear has already run, the
        ' list is then empty. True does not mean any plugin actually loaded.
        DLLFiles = Directory.GetFiles(My.Application.Info.DirectoryPath, "*Plugin.DLL")
        If DLLFiles.Count = 0 Then
            Return False
        End If

        For Each s_Dll As String In DLLFiles
            Try
                Asm = System.Reflection.Assembly.LoadFrom(s_Dll)
                strNameSpace = Asm.GetName().Name
                ' Asm.GetType returns Nothing when the assembly has no type named "<assembly
                ' name>.Plugin". IsAssignableFrom(Nothing) is False, so such DLLs are skipped
                ' without error.
                tipo = Asm.GetType(strNameSpace + ".Plugin")
                If GetType(IPlugin).IsAssignableFrom(tipo) Then
                    Plugin = CType(System.Activator.CreateInstance(tipo), PluginAPI.IPlugin)
                    wPlug = New WrapPlug(s_Dll, Plugin)
                    ' Example: Firma 250 is always flagged; Firma 15 is flagged only when a file
                    ' named "pack15" exists in LocalCache.
                    If wPlug.Firma >= 200 Then
                        wPlug.FlagMenu = True
                    Else
                        wPlug.FlagMenu = ExistFilePack(wPlug.Firma)

                    End If
                    lstPlug.Add(wPlug)
                End If
            Catch x As Exception
            End Try
        Next
        Return True
    End Function

    Private Function ExistFilePack(firma As Integer) As Boolean
        Return File.Exists(Path.Combine(LocalCache, "pack" & firma))
    End Function

End Class
