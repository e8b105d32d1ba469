Imports System.Windows.Forms

Public Class dlgSelectreadingPeriod

    Private m_ReadingPeriod As CReadingPeriod

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Caps both pickers at today, replacing the maxima set in the designer.
        dtpFrom.MaxDate = DateTime.Today
        dtpTo.MaxDate = DateTime.Today

        dtpFrom.Value = DateTime.Today
        dtpTo.Value = DateTime.Today

    End Sub
    Private Sub buttOK_Click(ByVal sender As System.Object, _
  ByVal e As System.EventArgs) Handles buttOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub buttCancel_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles buttCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Nothing until the form has closed.
    ''' </summary>
    Public Function GetSelectedPeriod() As CReadingPeriod
        Return m_ReadingPeriod
    End Function

    ''' <summary>
    ''' The period is built on every close, Cancel included, so callers should check DialogResult
    ''' before using GetSelectedPeriod. OK on more than 365 days shows the error and keeps the
    ''' dialog open.
    ''' </summary>
    Private Sub dlgSelectreadingPeriod_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        m_ReadingPeriod = New CReadingPeriod(Me.dtpFrom.Value, Me.dtpTo.Value)
        If (m_ReadingPeriod.NumOfDays > 365) Then
            MessageBox.Show("Impossibile selezionare un periodo maggiore di un anno!", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then e.Cancel = True
        End If
    End Sub

End Class
