' Shows the messages queued in CLogManager.m_aMessageLog in a rich text box and drains that shared
' queue from a polling loop. Load and each Activated event start a thread that sleeps 100 ms and
' then calls SetText. SetText runs itself again on the UI thread through Invoke before it pops
' messages under the queue's SyncRoot lock. On closing, the shared CLogManager flags m_LogOnPannel
' and g_LowLevelEnableLog are switched off, and m_bStop ends every polling loop because all of
' them read it. The toolbar switches between newest-first and chronological display and saves the
' log as RTF.
Option Strict Off

Public Class frmTraceLog

  Private m_bStop As Boolean
  Private m_ThManager As Threading.Thread

  Private m_boCronologicLog As Boolean = False

  Private m_caller As Form

  Public Sub New(ByRef caller As Form)
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

    Me.m_caller = caller

    ' Double buffering, with all painting done in WM_PAINT, reduces flicker from the frequent text
    ' updates.
    Me.SetStyle(ControlStyles.DoubleBuffer, True)
    Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

  End Sub

  Sub New()

    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call
    Me.m_caller = Nothing

    Me.SetStyle(ControlStyles.DoubleBuffer, True)
    Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

  End Sub

  Public ReadOnly Property MessageArrayList() As ArrayList
    Get
      Return CLogManager.m_aMessageLog
    End Get
  End Property

  Private Sub SetupTraceLog()
    Try
      rtbTraceLog.ScrollToCaret()
    Catch ex As Exception
      TraceException(ex)
    End Try
  End Sub

  Private Sub TraceException(ByVal ex As Exception)
    Dim strModuleName As String = "frmTraceLog.vb"
    ' The method name comes from the exception's TargetSite, the member that threw.
    MessageBox.Show("Exception: " & ex.Message & " Module: " & strModuleName & ". Method: " & ex.TargetSite.Name, "Internal Error")
  End Sub

  Private Sub frmTraceLog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    Me.m_bStop = False
    ' Each activation starts another polling thread, and all of them stop once m_bStop is set.
    Me.m_ThManager = New System.Threading.Thread(AddressOf Me.ThreadCore)
    Me.m_ThManager.Start()

    ' The button text mirrors the display order, so it is set again from the flag on every
    ' activation.
    If Not m_boCronologicLog Then
      tsbCronologicalOrederLog.Text = "Last First"
    Else
      tsbCronologicalOrederLog.Text = "Last End"
    End If
  End Sub

  Private Sub frmTraceLog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    Try
      Me.m_bStop = True
      CLogManager.m_LogOnPannel = False
      CLogManager.g_LowLevelEnableLog = False
      ' Abort ends only the thread that was started last; earlier threads leave their loop when
      ' they next read m_bStop.
      m_ThManager.Abort()
    Catch ex As Exception
      TraceException(ex)
    End Try
  End Sub

  Private Sub frmTraceLog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Me.SetupTraceLog()
    Me.m_bStop = False
    Me.m_ThManager = New System.Threading.Thread(AddressOf Me.ThreadCore)
    Me.m_ThManager.Start()
  End Sub

  Private Sub ThreadCore()
    ' Polls about ten times a second until m_bStop is set; this loop touches no control directly.
    While True
      If Me.m_bStop Then
        Exit While
      End If
      System.Threading.Thread.Sleep(100)
      Me.SetText()
    End While
  End Sub

  Public Delegate Sub SetTextCallback()
  Private Sub SetText()

    Try
      ' While panel logging is off, every pass turns low-level tracing off and empties the
      ' display, on the UI thread.
      If CLogManager.m_LogOnPannel = False AndAlso Not rtbTraceLog.InvokeRequired Then
        CLogManager.g_LowLevelEnableLog = False
        Me.rtbTraceLog.Clear()
      End If

      ' When called from the polling thread, this branch passes the same call to the UI thread and
      ' waits for it. Any failure of the Invoke is ignored, and the worker returns without reading
      ' the queue.
      If rtbTraceLog.InvokeRequired Then
        Try
          Dim d As New SetTextCallback(AddressOf Me.SetText)
          If Not IsNothing(Me) Then
            Me.Invoke(d, New Object() {})
          Else
            Debugger.Break()
          End If
        Catch ex As Exception
        End Try
        Exit Sub
      End If

      Try
        Dim nCount As Integer
        'Check If there are some trace in the Arraylist
        Dim nCountMessage As Integer
        ' The count is taken once, so messages added during this pass wait for the next pass;
        ' popping from index 0 keeps arrival order.
        nCountMessage = CLogManager.m_aMessageLog.Count
        SyncLock (CLogManager.m_aMessageLog.SyncRoot)
          Dim tMessageTrace As CLogManager.t_MESSAGE
          For nCount = 0 To nCountMessage - 1
            tMessageTrace = CLogManager.m_aMessageLog.Item(0)
            CLogManager.m_aMessageLog.RemoveAt(0) 'Remove Element 0 --> Pop Queue Element
            Dim strTrace As String
            Dim strTimeStamp As String
            Dim strLevel As String
            Dim strPort As String
            Dim strType As String
            Dim strMessage As String
            ' Milliseconds are added with three digits, so 7 ms becomes ',007'.
            strTimeStamp = tMessageTrace.daTimestamp.ToString & "," & tMessageTrace.daTimestamp.Millisecond.ToString("000")
            ' Each field is padded and then cut to a fixed width so columns line up: a 4-character
            ' level gets 16 spaces, and a 25-character one loses its last 5.
            strLevel = tMessageTrace.eLevel.ToString.PadRight(20)
            If strLevel.Length > 20 Then
              strLevel = strLevel.Remove(20, strLevel.Length - 20)
            End If
            strPort = tMessageTrace.strComPort.PadRight(8)
            If strPort.Length > 8 Then
              strPort = strPort.Remove(8, strPort.Length - 8)
            End If
            strType = tMessageTrace.eType.ToString.PadRight(12)
            If strType.Length > 12 Then
              strType = strType.Remove(12, strType.Length - 12)
            End If
            strMessage = tMessageTrace.strMessage
            strTrace = "[ " & strTimeStamp & "][ " & strLevel & "][ " & strPort & "][ " & strType & "][ " & strMessage & "]"
            ' In newest-first mode, inserting at position 0 with the message's colors puts each
            ' new line above the older ones.
            If m_boCronologicLog = False Then
              Me.rtbTraceLog.SelectionStart = 0
              With Me.rtbTraceLog
                .SelectionColor = tMessageTrace.eForeColor
                .SelectionBackColor = tMessageTrace.eBackColor
                If .SelectedText = String.Empty Then
                  .SelectedText = vbNewLine + strTrace
                Else
                  .SelectedText = strTrace + vbNewLine + .SelectedText
                End If
              End With
              ' DoEvents lets the box repaint between the messages of a long batch.
              Application.DoEvents()

              Me.rtbTraceLog.SelectionStart = 0
              rtbTraceLog.ScrollToCaret()
            Else
              rtbTraceLog.SelectionColor = tMessageTrace.eForeColor
              ' Chronological mode appends at the end, one line per message ended by a line feed,
              ' with wrapping off.
              Me.rtbTraceLog.WordWrap = False
              rtbTraceLog.SelectionBackColor = tMessageTrace.eBackColor

              rtbTraceLog.AppendText(strTrace)
              rtbTraceLog.AppendText(Chr(10))

              Application.DoEvents()
              rtbTraceLog.ScrollToCaret()
            End If
          Next nCount
        End SyncLock
      Catch ex As Exception

      End Try
    Catch ex As Exception

    End Try

  End Sub

  Private Sub buttClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    CLogManager.m_LogOnPannel = False
    Me.m_bStop = True
    Me.Close()
  End Sub

  Public Function SaveLstLogFile() As Boolean
    Dim strAppPath As String = Application.ExecutablePath
    Dim strLogFileName As String = ""
    Try
      strAppPath = System.IO.Path.GetDirectoryName(strAppPath)
      Me.SaveFileDialog1.DefaultExt = "*.rtf"
      Me.SaveFileDialog1.Filter = "File Log (*.rtf)|*.rtf|All files (*.*)|*.*"
      ' The default name built here is always replaced by the dialog's result before it is used.
      strLogFileName = System.IO.Path.Combine(strAppPath, "TraceLog_" & Now.ToString & ".rtf")
      ' A cancelled dialog gives a blank name, whatever file an earlier save chose.
      If Me.SaveFileDialog1.ShowDialog() = DialogResult.OK Then
        strLogFileName = Me.SaveFileDialog1.FileName
      Else
        strLogFileName = ""
      End If
      If System.IO.File.Exists(strLogFileName) Then
        System.IO.File.Delete(strLogFileName)
      End If
      If Trim(strLogFileName) = "" Then
        MessageBox.Show("Filename is invalid")
        Return False
      End If
      ' RichNoOleObjs keeps colors and formatting but leaves out embedded OLE objects.
      Me.rtbTraceLog.SaveFile(strLogFileName, RichTextBoxStreamType.RichNoOleObjs)
      MessageBox.Show("Save TracLog file: " & strLogFileName & " ...success!", "CSPROD TraceLog Save Config")
      Return True
    Catch ex As Exception
      MessageBox.Show(ex.Message)
      Return False
    End Try
  End Function

  Private Sub NewToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewToolStripButton.Click
    ' Clearing under the same lock as SetText stops SetText from popping from a queue that is
    ' being emptied.
    SyncLock (CLogManager.m_aMessageLog.SyncRoot)
      CLogManager.m_aMessageLog.Clear()
    End SyncLock
    rtbTraceLog.Clear()
  End Sub

  Private Sub SaveToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripButton.Click
    Me.SaveLstLogFile()
  End Sub

  Private Sub tsbShowLowLevelTrace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbShowLowLevelTrace.Click
    ' The button text names the next action, which is the opposite of the current flag.
    If CLogManager.g_LowLevelEnableLog = True Then
      tsbShowLowLevelTrace.Text = "Show Low Level Trace"
      CLogManager.g_LowLevelEnableLog = False
    Else
      tsbShowLowLevelTrace.Text = "Hide Low Level Trace"
      CLogManager.g_LowLevelEnableLog = True
    End If
  End Sub

  Private Sub tsbCronologicalOrederLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCronologicalOrederLog.Click
    ' The button text holds the state: 'Last End' means chronological order. The choice is also
    ' passed to the global log manager.
    If tsbCronologicalOrederLog.Text = "Last End" Then
      tsbCronologicalOrederLog.Text = "Last First"
      m_boCronologicLog = False
    Else
      tsbCronologicalOrederLog.Text = "Last End"
      m_boCronologicLog = True
    End If
    g_CTraceLog.ConologicSort = m_boCronologicLog
  End Sub
End Class
