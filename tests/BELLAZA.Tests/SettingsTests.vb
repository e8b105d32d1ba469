Imports Microsoft.Win32

Public Class SettingsTests
    <Fact>
    Public Sub SetValueThenGetValueUnderTheManufacturerKey()
        ' Removes the stored value whose name has a trailing blank, so GetValue for CurrentSession
        ' reads Nothing. False stops DeleteValue from throwing when the value is already absent.
        Registry.CurrentUser.CreateSubKey("Software\TorlaTra_DeviceTools\").DeleteValue("CurrentSession ", False)
        Assert.Null(CRegistry.GetValue(CRegistry.ERegistry.CurrentSession))

        ' Strings and integers are stored as given under the enum member's name, as the direct
        ' registry read below confirms.
        CRegistry.SetValue(CRegistry.ERegistry.COMM_PortName, "COM3")
        CRegistry.SetValue(CRegistry.ERegistry.COMM_BaudRate, 9600)

        Assert.Equal("COM3", CRegistry.GetValue(CRegistry.ERegistry.COMM_PortName))
        Assert.Equal(9600, CRegistry.GetValue(CRegistry.ERegistry.COMM_BaudRate))
        Assert.Equal("COM3", Registry.CurrentUser.OpenSubKey("Software\TorlaTra_DeviceTools\").GetValue("COMM_PortName"))
    End Sub

    <Fact>
    Public Sub CheckWriteAllowedeShowsEachStepAndTracesTheFailure()
        ' Panel logging must be on for the failure to be queued in m_aMessageLog, and Finally
        ' turns it off again. The log is cleared under its SyncRoot so its first entry is the one
        ' this call traces.
        CLogManager.m_LogOnPannel = True
        Try
            SyncLock CLogManager.m_aMessageLog.SyncRoot
                CLogManager.m_aMessageLog.Clear()
            End SyncLock
            Using closer As New MessageBoxCloser()
                ' Each step is shown in a message box. The failure ends in an internal-error box
                ' and an entry on the EXCEPTION channel.
                CRegistry.CheckWriteAllowede()
                Assert.Contains("Test step1", closer.Texts(0))
                Assert.Contains("[Internal Error]", closer.Texts.Last())
            End Using
            Dim traced As CLogManager.t_MESSAGE = CLogManager.m_aMessageLog(0)
            Assert.Equal("EXCEPTION", traced.strComPort)
        Finally
            CLogManager.m_LogOnPannel = False
        End Try
    End Sub
End Class
