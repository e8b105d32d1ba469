' Collects trace messages for a trace window and, optionally, a text log file. TraceLogMessage is
' the single entry point. When panel logging is on, it appends a t_MESSAGE to the shared
' m_aMessageLog under its SyncRoot. When file logging is on, it appends a formatted line through
' SaveTraceOnFile under m_OnFileWriteLock. OpenFormTraceLog and CloseFormTraceLog switch panel
' logging together with the window, and TraceMRFIframe and TraceException format their input and
' pass it to TraceLogMessage.
Imports System.IO
Public Class CLogManager
    Public m_ofrmTrace As frmTraceLog

    ''' <summary>
    ''' Shared by every instance and filled under SyncRoot in TraceLogMessage, so any other code
    ''' reading or removing entries needs the same lock.
    ''' </summary>
    Public Shared m_aMessageLog As New ArrayList

    Public Shared g_LowLevelEnableLog As Boolean = True 'True da abilitare
    ''' <summary>
    ''' Shared, so the LogOnFile property of any instance switches file logging for all of them.
    ''' </summary>
    Public Shared m_LogOnFile As Boolean = False 'true per test
    ''' <summary>
    ''' OpenFormTraceLog and CloseFormTraceLog set this and copy it into g_LowLevelEnableLog;
    ''' TraceLogMessage queues only while it is True.
    ''' </summary>
    Public Shared m_LogOnPannel As Boolean = False 'True da abilitare

    Private m_Caller As Form
    ''' <summary>
    ''' Read only by TraceMRFIframe, to order its header and data lines.
    ''' </summary>
    Private m_boCronologicLog As Boolean = True


    Private m_LogFilename As String = ""    ' name of logfile
    Private m_EnableLogging As Boolean = False
    Private m_OnFileWriteLock As New Object
    Private m_boTracingFileError As Boolean = False

    Public Enum e_MESSAGE_LEVEL
        LOW_LEVEL = 1
        APPLICATION = 2
        CRITICAL = 3
        WARNING = 4
    End Enum
    Public Enum e_MESSAGE_TYPE
        RX = 0
        TX = 1
        USER = 2
        UNEXPECTED = 3
        RX_MBUS = 4
    End Enum

    Public Structure t_MESSAGE
        Dim daTimestamp As DateTime
        Dim eLevel As e_MESSAGE_LEVEL
        Dim eType As e_MESSAGE_TYPE
        Dim strComPort As String
        Dim strMessage As String
        Dim eForeColor As Color
        Dim eBackColor As Color
        Dim boIsTMTCPacket As Boolean
        Dim au8Payload() As Byte
        Dim ImageIndex As Integer
    End Structure


    Public Sub New()
        m_Caller = Nothing
    End Sub
    Public Sub New(ByRef Caller As Form)
        m_Caller = Caller
    End Sub
    Public Property EnableLogging() As Boolean
        Set(ByVal Value As Boolean)
            m_EnableLogging = Value
        End Set
        Get
            Return m_EnableLogging
        End Get

    End Property
    Public Property ConologicSort() As Boolean
        Set(ByVal Value As Boolean)
            m_boCronologicLog = Value
        End Set
        Get
            Return m_boCronologicLog
        End Get
    End Property

    Public Property SetLogFilename() As String

        Set(ByVal Value As String)
            m_LogFilename = Value
        End Set
        Get
            Return m_LogFilename
        End Get
    End Property
    Public Property LogOnFile() As Boolean

        Set(ByVal Value As Boolean)
            m_LogOnFile = Value
        End Set
        Get
            Return m_LogOnFile
        End Get
    End Property
    ''' <summary>
    ''' Panel logging is switched on before the window is shown, so messages traced while it loads
    ''' are already queued. A new frmTraceLog is made when none is held or the held one has no
    ''' window handle. The MDI parent is set only for an MDI container caller. A failure is shown
    ''' and returns False.
    ''' </summary>
    Public Function OpenFormTraceLog(ByVal caller As Form) As Boolean
        Try
            m_Caller = caller
            m_LogOnPannel = True
            g_LowLevelEnableLog = m_LogOnPannel

            If IsNothing(m_ofrmTrace) Then
                m_ofrmTrace = New frmTraceLog()
            End If

            If m_ofrmTrace.IsHandleCreated = False Then
                m_ofrmTrace = New frmTraceLog()
            End If
            If IsNothing(m_Caller) = False AndAlso m_Caller.IsMdiContainer Then
                m_ofrmTrace.MdiParent = m_Caller
            End If
            m_ofrmTrace.Show()

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Panel queueing is switched off first, so later messages reach only the file, and Close is
    ''' skipped when no window was ever made.
    ''' </summary>
    Public Function CloseFormTraceLog(ByVal caller As Form) As Boolean
        Try

            m_LogOnPannel = False
            g_LowLevelEnableLog = m_LogOnPannel
            If IsNothing(m_ofrmTrace) = False Then
                m_ofrmTrace.Close()
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The panel entry always gets level APPLICATION, type USER and the time from Now. The file
    ''' line uses the TimeStamp argument instead.
    ''' </summary>
    Public Sub TraceLogMessage(ByVal TimeStamp As DateTime, ByVal strTag As String, ByVal message As String, ByVal fontColor As Color, ByVal fontBold As Boolean, ByVal backColor As Color, ByVal ImageIndex As Integer, Optional ByVal boIsTMTCPacket As Boolean = False, Optional ByVal au8Payload() As Byte = Nothing)
        If (m_LogOnPannel) Then
            Dim msg As t_MESSAGE = Nothing
            SyncLock m_aMessageLog.SyncRoot
                msg.strComPort = strTag
                msg.strMessage = message

                msg.eLevel = e_MESSAGE_LEVEL.APPLICATION
                msg.eType = e_MESSAGE_TYPE.USER
                msg.daTimestamp = Now
                msg.eForeColor = fontColor
                msg.eBackColor = backColor
                msg.ImageIndex = ImageIndex
                msg.au8Payload = au8Payload
                msg.boIsTMTCPacket = boIsTMTCPacket

                m_aMessageLog.Add(msg)
            End SyncLock
        End If
        SyncLock Me.m_OnFileWriteLock
            If m_LogOnFile Then
                SaveTraceOnFile(TimeStamp, strTag, message, boIsTMTCPacket, au8Payload)
            End If
        End SyncLock

    End Sub

    Private Sub SaveTraceOnFile(ByVal TimeStamp As DateTime, ByVal Tag As String, ByVal message As String, Optional ByVal boIsTMTCPacket As Boolean = False, Optional ByVal au8Payload() As Byte = Nothing)

        Try
            ' An empty filename or a missing directory returns without writing, and no folder is
            ' created.
            If m_LogFilename = "" Then Return
            Dim dir As DirectoryInfo = New FileInfo(m_LogFilename).Directory
            If dir Is Nothing OrElse dir.Exists = False Then Return

            If m_LogFilename <> "" Then

                ' Lines are written only while g_MODE_DEBUG is True, even when LogOnFile is on.
                If g_MODE_DEBUG = True Then

                    Using sw As StreamWriter = File.AppendText(m_LogFilename)


                        ' Milliseconds are padded to three digits, so 7 ms gives .007. The time
                        ' uses dots, as in 14.05.09.
                        Dim line As String = "[ " & TimeStamp.ToString("yyyy/MM/dd HH.mm.ss") & "." & TimeStamp.Millisecond.ToString("000") & "][ " & Tag & "]" & "[ " & message & "]"
                        sw.WriteLine(line)

                        sw.Close()
                    End Using
                End If
            End If

        Catch ex As Exception
            ' TraceException calls back into TraceLogMessage while m_OnFileWriteLock is still
            ' held. This works because SyncLock is reentrant on the same thread. The file's
            ' failure is traced once: when the file fails again inside that trace, it is not.
            If m_boTracingFileError Then Return
            m_boTracingFileError = True
            TraceException(ex, False)
            m_boTracingFileError = False
        End Try
    End Sub
    ''' <summary>
    ''' The frame needs at least 9 bytes, since bytes 0 to 8 are read directly and a shorter array
    ''' throws IndexOutOfRangeException. Bytes 9 to the end go to CUtils.ByteArrayToHexStrings with
    ''' ByteInterval 32.
    ''' </summary>
    Public Function TraceMRFIframe(ByVal MRFIframe() As Byte) As Boolean
        Dim logDecodeString As String = ""
        Dim messaggeDetails As String
        Dim strSrc As String
        Dim strDest As String
        Dim sba_frame() As String = Nothing
        Dim ByteInterval As Integer = 32
        ' NA is shown in hex but Len in decimal, so a byte 0x1A shows as NA= 1A or as Len= 26.
        logDecodeString = "RF_FRAME: NA= " & MRFIframe(0).ToString("X2") & " Len= " & MRFIframe(1).ToString
        strSrc = " Src = 0x" & CUtils.ConvertBytesToUint16(MRFIframe(3), MRFIframe(2)).ToString("X4")
        strDest = " Dest = 0x" & CUtils.ConvertBytesToUint16(MRFIframe(5), MRFIframe(4)).ToString("X4")
        logDecodeString &= strSrc & strDest

        '--traccia i dettagli MRFI frame
        messaggeDetails = " - MRFI: (Mode = 0x" & MRFIframe(6).ToString("X2")
        messaggeDetails &= " SeqCntr = 0x" & MRFIframe(7).ToString("X2")
        messaggeDetails &= " Type = 0x" & MRFIframe(8).ToString("X2")
        messaggeDetails &= " NwkPktCntr = 0x" & MRFIframe(7).ToString("X2")
        messaggeDetails &= " DevInfo = 0x" & MRFIframe(7).ToString("X2") & ")"

        '--traccia i dati dentro al pacchetto dopo l'header di 9bytes
        sba_frame = CUtils.ByteArrayToHexStrings(MRFIframe, 9, MRFIframe.Length - 1, ByteInterval, False)
        ' When False, the data lines come first and the header last; otherwise the header leads.
        If (m_boCronologicLog = False) Then
            If Not IsNothing(sba_frame) Then
                For i As Integer = 0 To sba_frame.Length - 1
                    ' Each label is the payload offset i times 32. The third line shows 64, and
                    ' from the fifth line on the label has three digits, as in 128.
                    Me.TraceLogMessage(Now, "MRFI DATA", (i * ByteInterval).ToString("00") & " = " & sba_frame(i), Color.Black, True, Color.Lime, 1)
                Next
            End If
            Me.TraceLogMessage(Now, "MRFI HDR", logDecodeString & messaggeDetails, Color.Black, True, Color.LimeGreen, 1)
        Else
            Me.TraceLogMessage(Now, "MRFI HDR", logDecodeString & messaggeDetails, Color.Black, True, Color.LimeGreen, 1)
            If Not IsNothing(sba_frame) Then
                For i As Integer = 0 To sba_frame.Length - 1
                    Me.TraceLogMessage(Now, "MRFI DATA", (i * ByteInterval).ToString("00") & " = " & sba_frame(i), Color.Black, True, Color.Lime, 1)
                Next
            End If
        End If
    End Function
    ''' <summary>
    ''' Shows the built text in a message box only when msgbox is True, then traces it under
    ''' EXCEPTION; SaveTraceOnFile passes False so a file error opens no dialog.
    ''' </summary>
    Public Sub TraceException(ByVal ex As Exception, Optional ByVal msgbox As Boolean = True)
        Dim module_name As String = ""
        Dim str As String
        str = "Exception: " & ex.Message & " Module: " & module_name & ". Method: " & ex.TargetSite.Name & "Stack Trace: " & ex.StackTrace
        If msgbox Then
            MessageBox.Show(str, "[Internal Error] " & module_name)
        End If
        TraceLogMessage(Now, "EXCEPTION", str, Color.Blue, False, Color.Red, 0)
    End Sub
End Class
