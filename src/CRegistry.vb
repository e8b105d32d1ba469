' Stores and reads this tool's settings as named values under one HKEY_CURRENT_USER key. Each
' ERegistry member picks a value name from REGISTRY_VALUES by its ordinal. SetValue and GetValue
' each open the key for one call and close it again. CheckWriteAllowede separately writes and
' reads back a value under HKEY_LOCAL_MACHINE, showing a message box at each step.
Imports Microsoft.Win32
Public Class CRegistry
    Private Const MANUFACTURER_KEY As String = "Software\TorlaTra_DeviceTools\"

    ''' <summary>
    ''' Indexed by ERegistry ordinal, so the order must match the enum. The trailing spaces in
    ''' several names are part of the stored value names.
    ''' </summary>
    Private Shared REGISTRY_VALUES() As String = {
                                             "COMM_PortName", _
                                             "COMM_BaudRate", _
                                             "COMM_Parity", _
                                             "COMM_StopBit", _
                                             "COMM_Handshake ", _
                                             "MemMap_FolderPath ", _
                                             "MemMap_Filname ", _
                                             "Just_ComputeKc_FileXml ", _
                                             "UB_ProductionFilename_FileXml ", _
                                             "Interface_CurrentPort", _
                                             "Interface_CurrentMode ", _
                                             "Interface_Force", _
                                             "CurrentSession "}

    Enum ERegistry
        COMM_PortName
        COMM_BaudRate
        COMM_Parity
        COMM_StopBit
        COMM_Handshake
        MemMap_FolderPath
        MemMap_Filname
        Just_ComputeKc_FileXml
        UB_ProductionFilename_FileXml
        Interface_CurrentPort
        Interface_CurrentMode
        Interface_Force
        CurrentSession
    End Enum

    Public Shared Sub CheckWriteAllowede()
        Try
            MsgBox("Test step1")
            ' OpenSubKey returns Nothing when the key is absent, and writing needs rights to that
            ' hive. Either failure throws at SetValue and is passed to g_CTraceLog.TraceException.
            Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\" & _
"CurrentVersion\explorer\VolumeCaches\" & _
"Temporary files", True)
            MsgBox("Test step2  --setvalue: 00000002")
            key.SetValue("StateFlags37", "00000002")
            MsgBox("Test step3  --getvalue")
            Dim stateFlags As String = key.GetValue("StateFlags37", "aaaaaa").ToString()
            MsgBox("Test step3  --getvalue: " & stateFlags)



        Catch ex As Exception
            g_CTraceLog.TraceException(ex)
        End Try

    End Sub


    Public Shared Sub SetValue(ByVal registry As ERegistry, ByVal value As Object)
        ' CreateSubKey opens the key or creates it, so a first run works. GetValue returns Nothing
        ' for a value never stored.
        Using key As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(MANUFACTURER_KEY)
            key.SetValue(REGISTRY_VALUES(registry), value)
        End Using
    End Sub

    Public Shared Function GetValue(ByVal registry As ERegistry) As Object
        Using key As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(MANUFACTURER_KEY)
            Return key.GetValue(REGISTRY_VALUES(registry))
        End Using
    End Function

End Class
