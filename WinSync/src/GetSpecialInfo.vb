' Gathers machine-specific strings: the physical address of an active network adapter, two values
' from a per-user registry key, the serial number of the volume the program starts from, and the
' OS version text. The shared methods are independent of each other, and most report failure as an
' empty string rather than throwing.
Imports System.Net.NetworkInformation
Imports System.Text

Public Class GetSpecialInfo

    Public Shared Function GetMacAddress() As String
        Dim nics As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
        ' Adapters are checked in the order GetAllNetworkInterfaces returns them, and the first
        ' one that is Up wins; ToString gives its hex digits with no separators.
        For Each Nic In nics
            If Nic.OperationalStatus = OperationalStatus.Up Then
                Return Nic.GetPhysicalAddress.ToString
            End If
        Next
        Return String.Empty
    End Function

    Public Shared Function GetRivenditoreWeldenia() As String
        Try
            Dim rnl As Microsoft.Win32.RegistryKey
            ' A missing key makes OpenSubKey return Nothing, so GetValue throws and the Catch
            ' turns that into an empty string; opening for writing also ends there if the key
            ' cannot be written.
            rnl = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Weldenia srl", True)
            Dim ris = rnl.GetValue("Rivenditore", "")
            rnl.Close()
            Return ris
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    Public Shared Function GetCertificazioneWeldenia() As String
        Try
            Dim rnl As Microsoft.Win32.RegistryKey
            rnl = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Weldenia srl", True)
            Dim ris = rnl.GetValue("Certificazione", "")
            rnl.Close()
            Return ris
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function


    Private Declare Function GetVolumeInformation Lib "kernel32" Alias "GetVolumeInformationA" _
    (ByVal lpRootPathName As String,
    ByVal lpVolumeNameBuffer As String,
    ByVal nVolumeNameSize As Integer,
    ByRef lpVolumeSerialNumber As Integer,
    ByRef lpMaximumComponentLength As Integer,
    ByRef lpFileSystemFlags As Integer,
    ByVal lpFileSystemNameBuffer As String,
    ByVal nFileSystemNameSize As Integer) _
    As Integer


    Public Shared Function GetHdPartitionSN() As String
        Dim AppPath As String = Application.StartupPath
        ' Only a drive-letter start path such as C:\App passes; a UNC path returns an empty string
        ' here.
        If AppPath.Substring(1, 1) <> ":" Then Return String.Empty

        Dim DriveSn As Integer
        Dim RootPath As String
        Dim NameBuffer As String = Space(1024)
        Dim VolumeSerialNumber As Integer
        Dim MaxFilenameLen As Integer
        Dim VolNameBuff As String = Space(1024)
        Dim NameSize As Integer
        RootPath = AppPath.Substring(0, 2) & "\"

        ' Only the serial number is read back, and a zero return means the call failed; the serial
        ' is a signed Integer, so one with the high bit set prints as a negative number.
        DriveSn = GetVolumeInformation(RootPath, _
                                        NameBuffer, _
                                        Len(NameBuffer), _
                                        VolumeSerialNumber, _
                                        MaxFilenameLen, _
                                        NameSize, _
                                        VolNameBuff, _
                                        Len(VolNameBuff))

        If DriveSn = 0 Then Return String.Empty
        Return VolumeSerialNumber.ToString
    End Function


    Public Shared Function GetOSstamp() As String
        Return Environment.OSVersion.ToString
    End Function

End Class
