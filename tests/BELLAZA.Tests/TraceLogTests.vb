Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The constructor opens the shared trace window and Dispose closes it, so every fact starts with a
''' fresh window.
''' </summary>
Public Class TraceLogTests
    Implements IDisposable

    Private ReadOnly m_Window As frmTraceLog

    Public Sub New()
        ' The tests expect the first click on the order button to make ConologicSort True. Opening
        ' the window therefore leaves it False even though it is set True here.
        g_CTraceLog.ConologicSort = True
        Assert.True(g_CTraceLog.OpenFormTraceLog(Nothing))
        m_Window = g_CTraceLog.m_ofrmTrace
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        g_CTraceLog.CloseFormTraceLog(Nothing)
    End Sub

    Private ReadOnly Property LogBox As RichTextBox
        Get
            ' Single throws unless the window holds exactly one RichTextBox.
            Return m_Window.Controls.OfType(Of RichTextBox).Single()
        End Get
    End Property

    Private Function Button(name As String) As ToolStripItem
        Return m_Window.Controls.OfType(Of ToolStrip).Single().Items(name)
    End Function

    ''' <summary>Pumps messages until the window shows the text, for at most five seconds.</summary>
    Private Function WaitForLog(text As String) As String
        ' At most 100 rounds of 50 ms, about five seconds. waitTime processes messages, so queued
        ' log lines can reach the box. The text is returned even when the wait runs out, so the
        ' assertion shows what was there.
        For i As Integer = 1 To 100
            If LogBox.Text.Contains(text) Then Exit For
            CUtils.waitTime(50)
        Next
        Return LogBox.Text
    End Function

    Private Function LogLines() As String()
        ' Splitting on both CR and LF while dropping empties keeps a CRLF pair from producing
        ' blank lines.
        Return LogBox.Text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub TracedMessageAppearsInTheWindowInItsColours()
        g_CTraceLog.TraceLogMessage(Now, "COM1", "hello device", Color.Red, True, Color.Yellow, 0)

        Dim text As String = WaitForLog("hello device")

        ' A traced line shows the time with milliseconds, then APPLICATION, the port and USER
        ' padded in brackets, then the message. Only the text colour is checked, not the
        ' background.
        Assert.Matches("\[ [^\]]+,\d{3}\]\[ APPLICATION +\]\[ COM1 +\]\[ USER +\]\[ hello device\]", text)
        LogBox.Select(LogBox.Text.IndexOf("hello device"), 5)
        Assert.Equal(Color.Red.ToArgb(), LogBox.SelectionColor.ToArgb())
    End Sub

    <Fact>
    Public Sub ClosingTheWindowTurnsPanelAndLowLevelLoggingOff()
        ' Opening the window turns both flags on. Turning panel logging off empties the box and
        ' disables low-level logging within the wait. The TextChanged handler shows that the
        ' clearing ran on the test's thread.
        Assert.True(CLogManager.m_LogOnPannel)
        Assert.True(CLogManager.g_LowLevelEnableLog)
        LogBox.Text = "shown before"
        Dim clearedOn As New List(Of Integer)
        AddHandler LogBox.TextChanged, Sub() clearedOn.Add(Threading.Thread.CurrentThread.ManagedThreadId)
        CLogManager.m_LogOnPannel = False
        CUtils.waitTime(300)
        Assert.Equal("", LogBox.Text)
        Assert.False(CLogManager.g_LowLevelEnableLog)
        Assert.All(clearedOn, Sub(id) Assert.Equal(Threading.Thread.CurrentThread.ManagedThreadId, id))

        Assert.True(g_CTraceLog.CloseFormTraceLog(Nothing))
        Assert.False(CLogManager.m_LogOnPannel)
        Assert.False(CLogManager.g_LowLevelEnableLog)
        ' With the window closed, a new trace adds nothing to m_aMessageLog.
        Dim queued As Integer = CLogManager.m_aMessageLog.Count
        g_CTraceLog.TraceLogMessage(Now, "COM1", "not shown", Color.Black, False, Color.White, 0)
        Assert.Equal(queued, CLogManager.m_aMessageLog.Count)

        Assert.True(g_CTraceLog.OpenFormTraceLog(Nothing))
        ' Closing the form itself, instead of calling CloseFormTraceLog, also turns both flags
        ' off.
        g_CTraceLog.m_ofrmTrace.Close()
        Assert.False(CLogManager.m_LogOnPannel)
        Assert.False(CLogManager.g_LowLevelEnableLog)
    End Sub

    <Fact>
    Public Sub MrfiFrameGivesAHeaderAndDataLinesInBothOrders()
        ' Bytes 0 to 48, so each byte equals its index and every expected hex digit can be traced.
        Dim frame(48) As Byte
        For i As Integer = 0 To frame.Length - 1
            frame(i) = CByte(i)
        Next
        Button("tsbCronologicalOrederLog").PerformClick()
        Assert.True(g_CTraceLog.ConologicSort)

        g_CTraceLog.TraceMRFIframe(frame)
        WaitForLog("32 = (08 bytes)")
        Dim lines As String() = LogLines()
        Assert.Equal(3, lines.Length)
        Assert.Contains("[ MRFI HDR]", lines(0))
        ' The header uses the first nine bytes, with Src and Dest read least significant byte
        ' first: bytes 2,3 give 0x0302. The remaining 40 bytes go into a 32-byte data line at
        ' offset 00 and an 8-byte one at offset 32.
        Assert.Contains("RF_FRAME: NA= 00 Len= 1 Src = 0x0302 Dest = 0x0504 - MRFI: (Mode = 0x06 SeqCntr = 0x07 Type = 0x08", lines(0))
        Assert.Contains("00 = (32 bytes) 09 0A", lines(1))
        Assert.Contains("32 = (08 bytes) 29 2A 2B 2C 2D 2E 2F 30 ]", lines(2))

        Button("tsbCronologicalOrederLog").PerformClick()
        Assert.False(g_CTraceLog.ConologicSort)
        Button("NewToolStripButton").PerformClick()
        g_CTraceLog.TraceMRFIframe(frame)
        WaitForLog("MRFI HDR")
        ' In the other order the header still comes first, but the line with offset 32 is now
        ' second, so the data lines are written last-first.
        Assert.Equal({"MRFI HDR", "MRFI DAT", "MRFI DAT"}, LogLines().Select(Function(l) Regex.Match(l, "\]\[ (MRFI ...)").Groups(1).Value))
        Assert.Contains("32 = ", LogLines()(1))
    End Sub

    <Fact>
    Public Sub ExceptionIsShownAndTraced()
        Using closer As New MessageBoxCloser()
            Try
                Throw New InvalidOperationException("device lost")
            Catch ex As Exception
                ' The default call shows an internal-error box and traces. The call with False
                ' only traces, so there is one box but two log entries.
                g_CTraceLog.TraceException(ex)
                g_CTraceLog.TraceException(ex, False)
            End Try
            Assert.Contains("[Internal Error]", closer.Texts.Single())
            Assert.Contains("Exception: device lost", closer.Texts.Single())
        End Using

        WaitForLog("Exception: device lost")
        ' The channel column shows EXCEPTIO, cut to eight characters.
        Assert.Equal(2, Regex.Matches(LogBox.Text, "\[ EXCEPTIO\]\[ USER +\]\[ Exception: device lost").Count)
    End Sub

    <Fact>
    Public Sub ButtonsClearSaveAndSwitchTheTrace()
        g_CTraceLog.TraceLogMessage(Now, "COM1", "first", Color.Black, False, Color.White, 0)
        WaitForLog("first")
        g_CTraceLog.TraceLogMessage(Now, "COM1", "queued", Color.Black, False, Color.White, 0)
        ' "queued" has only been traced, not shown. The New button clears both the box and
        ' m_aMessageLog, so it never appears.
        Button("NewToolStripButton").PerformClick()
        CUtils.waitTime(300)
        Assert.Equal("", LogBox.Text)
        Assert.Equal(0, CLogManager.m_aMessageLog.Count)

        g_CTraceLog.TraceLogMessage(Now, "COM1", "saved line", Color.Black, False, Color.White, 0)
        WaitForLog("saved line")
        Dim filename As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".rtf")
        Using closer As New MessageBoxCloser()
            Dim answer As String = ""
            ' Answers the Save As dialog by typing the name into its editable combo box. It then
            ' clicks Save, or Cancel when the answer is empty.
            closer.OtherForm = Sub(frm)
                                   If frm.Text <> "Save As" OrElse Not frm.Visible Then Return
                                   frm.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = answer
                                   frm.Controls.OfType(Of Button)().First(Function(b) b.Text = If(answer = "", "Cancel", "Save")).PerformClick()
                               End Sub
            ' A cancelled save returns False with a "Filename is invalid" message. A later cancel
            ' leaves the saved RTF file as it was.
            Assert.False(m_Window.SaveLstLogFile())
            Assert.Contains("Filename is invalid", closer.Texts.Single())

            answer = filename
            Button("SaveToolStripButton").PerformClick()
            Assert.Contains("success!", closer.Texts.Last())
            Assert.StartsWith("{\rtf", File.ReadAllText(filename))
            Assert.Contains("saved line", File.ReadAllText(filename))

            answer = ""
            Assert.False(m_Window.SaveLstLogFile())
            Assert.Contains("Filename is invalid", closer.Texts.Last())
            Assert.Contains("saved line", File.ReadAllText(filename))
        End Using

        Dim lowLevel As ToolStripItem = Button("tsbShowLowLevelTrace")
        ' The button text names what the next click will do, and each click toggles low-level
        ' logging.
        Assert.Equal("Hide Low Level Trace", lowLevel.Text)
        lowLevel.PerformClick()
        Assert.Equal("Show Low Level Trace", lowLevel.Text)
        Assert.False(CLogManager.g_LowLevelEnableLog)
        lowLevel.PerformClick()
        Assert.Equal("Hide Low Level Trace", lowLevel.Text)
        Assert.True(CLogManager.g_LowLevelEnableLog)

        Dim order As ToolStripItem = Button("tsbCronologicalOrederLog")
        Assert.Equal("Last First", order.Text)
        order.PerformClick()
        Assert.Equal("Last End", order.Text)
        Assert.True(g_CTraceLog.ConologicSort)
    End Sub

    <Fact>
    Public Sub DebugModeAppendsTracesToTheLogFile()
        ' A unique temporary name keeps earlier runs from adding lines to the file.
        Dim filename As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".log")
        g_CTraceLog.SetLogFilename = filename
        g_CTraceLog.LogOnFile = True
        Try
            g_MODE_DEBUG = True
            ' In debug mode a line of date, time with three-digit milliseconds (7 becomes 007),
            ' port and message is appended to the file. APPLICATION and USER are left out.
            g_CTraceLog.TraceLogMessage(New Date(2024, 3, 5, 10, 20, 30, 7), "COM1", "first", Color.Black, False, Color.White, 0)
            g_CTraceLog.TraceLogMessage(New Date(2024, 3, 5, 10, 20, 31, 250), "COM2", "second", Color.Black, False, Color.White, 0)
            g_MODE_DEBUG = False
            ' Outside debug mode nothing is written. A locked file and a missing folder only lose
            ' their lines, and the folder is not created.
            g_CTraceLog.TraceLogMessage(Now, "COM1", "not in debug mode", Color.Black, False, Color.White, 0)
            g_MODE_DEBUG = True
            Using New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.None)
                g_CTraceLog.TraceLogMessage(Now, "COM1", "file locked", Color.Black, False, Color.White, 0)
            End Using
            g_CTraceLog.SetLogFilename = Path.Combine(filename & ".missing", "x.log")
            g_CTraceLog.TraceLogMessage(Now, "COM1", "no folder", Color.Black, False, Color.White, 0)
        Finally
            g_MODE_DEBUG = False
            g_CTraceLog.LogOnFile = False
        End Try

        Assert.Equal({"[ 2024/03/05 10.20.30.007][ COM1][ first]", "[ 2024/03/05 10.20.31.250][ COM2][ second]"}, File.ReadAllLines(filename))
        Assert.False(Directory.Exists(filename & ".missing"))
        ' Across the locked file and the missing folder, exactly one exception line reaches the
        ' window.
        Assert.Single(Regex.Matches(WaitForLog("EXCEPTIO"), "\[ EXCEPTIO\]"))
    End Sub
End Class
