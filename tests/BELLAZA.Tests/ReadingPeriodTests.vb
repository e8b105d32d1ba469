''' <summary>
''' Drives dlgSelectreadingPeriod through a MessageBoxCloser. Answer installs an OtherForm handler
''' that, on a timer tick while the dialog is visible, sets dtpFrom the given number of days back.
''' It then queues a click on the named button with BeginInvoke, and ShowDialog's result is
''' returned. The clicking flag stops later ticks from answering again before the queued click has
''' run. answered walks through the answers, so a refused first choice can be followed by a second
''' one. The tests then read the period, the pickers' MaxDate and the over-a-year message.
''' </summary>
Public Class ReadingPeriodTests
    ''' <summary>
    ''' Shows the dialog and gives it each answer in turn: sets its From date and clicks the named
    ''' button once the timer's tick is over, so that the message box it may show is closed by the
    ''' next tick.
    ''' </summary>
    Private Shared Function Answer(dlg As dlgSelectreadingPeriod, closer As MessageBoxCloser, ParamArray answers As (DaysBack As Integer, ButtonName As String)()) As DialogResult
        Dim answered As Integer = 0
        Dim clicking As Boolean = False
        closer.OtherForm = Sub(frm)
                               If frm IsNot dlg OrElse Not frm.Visible OrElse clicking OrElse answered = answers.Length Then Return
                               clicking = True
                               CType(frm.Controls.Find("dtpFrom", True).Single(), DateTimePicker).Value = DateTime.Today.AddDays(-answers(answered).DaysBack)
                               Dim button As Button = CType(frm.Controls.Find(answers(answered).ButtonName, True).Single(), Button)
                               answered += 1
                               ' Queuing the click lets the tick handler return first. A message
                               ' box the click opens is then closed by the closer on a later tick
                               ' instead of blocking inside this one.
                               frm.BeginInvoke(New Action(Sub()
                                                              button.PerformClick()
                                                              clicking = False
                                                          End Sub))
                           End Sub
        Return dlg.ShowDialog()
    End Function

    <Fact>
    Public Sub DialogGivesTheSelectedPeriod()
        Using closer As New MessageBoxCloser(), dlg As New dlgSelectreadingPeriod()
            ' No period exists before the dialog has been answered.
            Assert.Null(dlg.GetSelectedPeriod())

            Assert.Equal(DialogResult.OK, Answer(dlg, closer, (30, "buttOK")))
            For Each picker As DateTimePicker In dlg.Controls.OfType(Of GroupBox).Single().Controls.OfType(Of DateTimePicker)()
                Assert.Equal(DateTime.Today, picker.MaxDate)
            Next

            Dim period As CReadingPeriod = dlg.GetSelectedPeriod()
            Assert.Equal(DateTime.Today.AddDays(-30), period.FromDate)
            Assert.Equal(DateTime.Today, period.ToDate)
            ' Today and the day thirty days earlier give a count of 30, not 31.
            Assert.Equal(30, period.NumOfDays)
            Assert.Empty(closer.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub MoreThanAYearShowsTheErrorMessage()
        Using closer As New MessageBoxCloser(), dlg As New dlgSelectreadingPeriod()
            ' Cancel after choosing 366 days still leaves that period readable, and the
            ' over-a-year message appears once.
            Assert.Equal(DialogResult.Cancel, Answer(dlg, closer, (366, "buttCancel")))

            Assert.Equal(366, dlg.GetSelectedPeriod().NumOfDays)
            Assert.Contains("Impossibile selezionare un periodo maggiore di un anno!", closer.Texts.Single())
        End Using
        Using closer As New MessageBoxCloser(), dlg As New dlgSelectreadingPeriod()
            ' OK on 366 days is refused with the message and the dialog stays open. The second
            ' answer, 30 days, closes it with OK.
            Assert.Equal(DialogResult.OK, Answer(dlg, closer, (366, "buttOK"), (30, "buttOK")))

            Assert.Equal(30, dlg.GetSelectedPeriod().NumOfDays)
            Assert.Contains("Impossibile selezionare un periodo maggiore di un anno!", closer.Texts.Single())
        End Using
        ' Only whole days count: a day and twelve hours gives 1.
        Assert.Equal(1, New CReadingPeriod(New Date(2024, 1, 1), New Date(2024, 1, 2, 12, 0, 0)).NumOfDays)
    End Sub
End Class
