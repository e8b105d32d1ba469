''' <summary>
''' The caller's part: opens the trace window, traces a message and an MRFI frame, asks for a
''' reading period and traces it, then runs until the trace window is closed.
''' </summary>
Module Program
    Sub Main()
        g_CTraceLog.OpenFormTraceLog(Nothing)
        g_CTraceLog.TraceLogMessage(Now, "EXAMPLE", "Trace window opened", Color.Black, False, Color.White, 0)
        g_CTraceLog.TraceMRFIframe(New Byte() {&H1, 12, &H34, &H12, &H78, &H56, &H2, &H7, &H10, &HA0, &HA1, &HA2})

        Using dlg As New dlgSelectreadingPeriod()
            If dlg.ShowDialog() = DialogResult.OK Then
                Dim period As CReadingPeriod = dlg.GetSelectedPeriod()
                g_CTraceLog.TraceLogMessage(Now, "PERIOD", "From " & period.FromDate.ToShortDateString() & " to " & period.ToDate.ToShortDateString() & ": " & period.NumOfDays & " days", Color.Navy, False, Color.White, 0)
            Else
                g_CTraceLog.TraceLogMessage(Now, "PERIOD", "Reading period cancelled", Color.DarkRed, False, Color.White, 0)
            End If
        End Using

        Application.Run(g_CTraceLog.m_ofrmTrace)
    End Sub
End Module
