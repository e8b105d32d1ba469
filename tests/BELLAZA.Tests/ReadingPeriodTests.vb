Public Class ReadingPeriodTests
    ''' <summary>
    ''' Shows the dialog, sets its From date and clicks the named button once the timer's tick is over,
    ''' so that the message box it may show is closed by the next tick.
    ''' </summary>
    Private Shared Function Answer(dlg As dlgSelectreadingPeriod, daysBack As Integer, buttonName As String, closer As MessageBoxCloser) As DialogResult
        Dim answered As Boolean = False
        closer.OtherForm = Sub(frm)
                               If frm IsNot dlg OrElse Not frm.Visible OrElse answered Then Return
                               answered = True
                               CType(frm.Controls.Find("dtpFrom", True).Single(), DateTimePicker).Value = DateTime.Today.AddDays(-daysBack)
                               frm.BeginInvoke(New Action(AddressOf CType(frm.Controls.Find(buttonName, True).Single(), Button).PerformClick))
                           End Sub
        Return dlg.ShowDialog()
    End Function

    <Fact>
    Public Sub DialogGivesTheSelectedPeriod()
        Using closer As New MessageBoxCloser(), dlg As New dlgSelectreadingPeriod()
            Assert.Null(dlg.GetSelectedPeriod())

            Assert.Equal(DialogResult.OK, Answer(dlg, 30, "buttOK", closer))
            For Each picker As DateTimePicker In dlg.Controls.OfType(Of GroupBox).Single().Controls.OfType(Of DateTimePicker)()
                Assert.Equal(DateTime.Today, picker.MaxDate)
            Next

            Dim period As CReadingPeriod = dlg.GetSelectedPeriod()
            Assert.Equal(DateTime.Today.AddDays(-30), period.FromDate)
            Assert.Equal(DateTime.Today, period.ToDate)
            Assert.Equal(30, period.NumOfDays)
            Assert.Empty(closer.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub MoreThanAYearShowsTheErrorMessage()
        Using closer As New MessageBoxCloser(), dlg As New dlgSelectreadingPeriod()
            Assert.Equal(DialogResult.Cancel, Answer(dlg, 366, "buttCancel", closer))

            Assert.Equal(366, dlg.GetSelectedPeriod().NumOfDays)
            Assert.Contains("Impossibile selezionare un periodo maggiore di un anno!", closer.Texts.Single())
        End Using
        Assert.Equal(1, New CReadingPeriod(New Date(2024, 1, 1), New Date(2024, 1, 2, 12, 0, 0)).NumOfDays)
    End Sub
End Class
